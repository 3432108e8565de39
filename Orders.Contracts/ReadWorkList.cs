/*
 * Full work-list view: declares its own required Id and URL on top of the inherited name, and
 * lists its payables.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;

namespace Orders.Contracts
{
    public class ReadWorkList : WorkList
    {
        [Required]
        public long Id { get; set; }
        [DataType(DataType.Url)]
        public Uri Url { get; set; }
        
        public ICollection<WorkListPayable> WorkListPayables { get; set; }
    }
}
