/*
 * Abstract base supplying the required long Id shared by order-payable item contracts.
 */
using System.ComponentModel.DataAnnotations;

namespace Orders.Contracts
{
    public abstract class OrderPayableItem
    {
        [Required]
        public long Id { get; set; }
    }
}
