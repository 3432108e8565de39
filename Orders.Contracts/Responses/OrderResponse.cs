/*
 * Response wrapping one ReadOrder alongside the success flag and validation error.
 */
namespace Orders.Contracts.Responses
{
    public class OrderResponse : ResponseBase
    {
        public ReadOrder Order { get; set; }
    }
}
