/*
 * New work list input: name plus optional payable identifiers, with no Id.
 */
using System.Collections.Generic;

namespace Orders.Contracts
{
    public class WorkListToPlace : WorkList
    {
        public ICollection<PayableIdentifier> PayableIdentifiers { get; set; }
    }
}
