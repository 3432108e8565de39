/*
 * Read model of one item under a ReadOrderPayable: amount, paid amount, and fee code with its
 * description.
 */
namespace Orders.Contracts
{
    public class ReadOrderPayableItem : OrderPayableItem
    {
        public decimal? TotalPaid { get; set; }
        public decimal Amount { get; set; }

        public long FeeCode { get; set; }
        public string FeeDescription { get; set; }
    }
}
