/*
 * Base for every order contract, supplying the shared required long Id.
 */
using System.ComponentModel.DataAnnotations;

namespace Orders.Contracts
{
    public abstract class Order
    {
        [Required]
        public long Id { get; set; }
    }
}
