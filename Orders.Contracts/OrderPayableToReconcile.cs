/*
 * Reconcile input for one payable: source payable id, paid total and optional per-item paid
 * amounts, nested under OrderToReconcile.
 */
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;

namespace Orders.Contracts
{
    public class OrderPayableToReconcile : OrderPayable
    {
        [Required]
        public long SourcePayableId { get; set; }
        [Required]
        public decimal TotalPaid { get; set; }

        public ICollection<OrderPayableItemToReconcile> OrderPayableItemsToReconcile { get; set; }
    }
}
