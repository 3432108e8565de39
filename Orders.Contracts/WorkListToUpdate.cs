/*
 * Update request for an existing work list by Id, with its name and a payable identifier list that
 * must not be null.
 */
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;

namespace Orders.Contracts
{
    public class WorkListToUpdate : WorkList
    {
        [Required]
        public long Id { get; set; }

        [Required]
        public ICollection<PayableIdentifier> PayableIdentifiers { get; set; }
    }
}
