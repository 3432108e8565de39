/*
 * Order shape carrying only the Id plus external and internal comment texts.
 */
namespace Orders.Contracts
{
    public class OrderHeader : Order
    {
        public string ExternalComment { get; set; }
        public string InternalComment { get; set; }
    }
}
