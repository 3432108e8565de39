/*
 * Item-level update input pairing the inherited Id with QtyPrize, Quantity and Amount, none of
 * them annotated.
 */
namespace Orders.Contracts
{
    public class OrderPayableItemToUpdate : OrderPayableItem
    {
        public decimal QtyPrize { get; set; }
        public int Quantity { get; set; }
        public decimal Amount { get; set; }
    }
}
