/*
 * Request naming a work list by Id and the payables whose relations to it are to be deleted; a
 * null list fails validation.
 */
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;

namespace Orders.Contracts
{
    public class WorkListToDeleteRelations : WorkList
    {
        [Required]
        public long Id { get; set; }

        [Required]
        public ICollection<PayableIdentifier> PayableIdentifiers { get; set; }
    }
}
