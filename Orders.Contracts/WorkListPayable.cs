/*
 * A Payable extended with the time it was linked into a work list.
 */
using System;

namespace Orders.Contracts
{
    public class WorkListPayable : Payable
    {
        public DateTime CreatedInWorkListRelation { get; set; }
    }
}
