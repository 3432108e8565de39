/*
 * Abstract base supplying the required long Id of each order-payable contract.
 */
using System.ComponentModel.DataAnnotations;

namespace Orders.Contracts
{
    public abstract class OrderPayable
    {
        [Required]
        public long Id { get; set; }
    }
}
