/*
 * List-view shape of a work list: required Id and user full name, URL, plus the inherited name.
 */
using System;
using System.ComponentModel.DataAnnotations;

namespace Orders.Contracts
{
    public class WorkListSummary : WorkList
    {
        [Required]
        public long Id { get; set; }
        [Required]
        public string UserFullName { get; set; }
        [DataType(DataType.Url)]
        public Uri Url { get; set; }
    }
}
