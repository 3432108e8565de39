/*
 * Item-level reconcile input: the inherited Id plus a TotalPaid that fails validation when null.
 */
using System.ComponentModel.DataAnnotations;

namespace Orders.Contracts
{
    public class OrderPayableItemToReconcile : OrderPayableItem
    {
        [Required]
        public decimal? TotalPaid { get; set; }
    }
}
