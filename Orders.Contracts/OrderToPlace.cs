/*
 * Request to place an order covering the listed payable ids, with optional payment method, payee
 * and customer id.
 */
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;

namespace Orders.Contracts
{
    public class OrderToPlace : Order
    {
        public short? PaymentMethodCode { get; set; }
        public string PayeeFrontend { get; set; }
        public long? SantCustomerId { get; set; }

        /// <summary>
        /// Null fails [Required]; an empty list still passes.
        /// </summary>
        [Required]
        public ICollection<long> PayableIds { get; set; }
    }
}
