/*
 * One fee line of a payable: fee code and description, QtyPrize, quantity and amount.
 */
using Newtonsoft.Json;

namespace Orders.Contracts
{
    public class PayableItemSummary
    {
        /// <summary>
        /// Excluded from JSON in both directions, so only code sets it.
        /// </summary>
        [JsonIgnore]
        public long PayableId { get; set; }
        public long FeeCode { get; set; }
        public string FeeDescription { get; set; }
        public decimal? QtyPrize { get; set; }
        public int Quantity { get; set; }
        public decimal Amount { get; set; }
    }
}
