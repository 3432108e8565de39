/*
 * Describes a card fee by card name, type and region: a percentage fee plus a fixed
 * per-transaction fee.
 */
namespace Orders.Contracts
{
    public class TransactionFee
    {
        public string CardName { get; set; }
        public string CardType { get; set; }
        public string Region { get; set; }
        public decimal FeePercent { get; set; }
        public decimal FixedTransFee { get; set; }
    }
}
