/*
 * Response wrapping one OrderPayableToUpdate alongside the base status fields.
 */
namespace Orders.Contracts.Responses
{
    public class OrderPayableResponse : ResponseBase
    {
        public OrderPayableToUpdate OrderPayable { get; set; }
    }
}
