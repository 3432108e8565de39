/*
 * Update input for one order payable, also returned inside OrderPayableResponse; paid state, total
 * and URL are optional.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;

namespace Orders.Contracts
{
    public class OrderPayableToUpdate : OrderPayable
    {
        public short? PaidStateCode { get; set; }
        public decimal? TotalAmount { get; set; }

        [DataType(DataType.Url)]
        public Uri Url { get; set; }

        /// <summary>
        /// Only null fails [Required] here; an empty list passes.
        /// </summary>
        [Required]
        public ICollection<OrderPayableItemToUpdate> OrderPayableItemsToUpdate { get; set; }
    }
}
