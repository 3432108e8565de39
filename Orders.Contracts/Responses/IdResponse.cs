/*
 * Response adding a single long Id to the base status and validation error.
 */
namespace Orders.Contracts.Responses
{
    public class IdResponse : ResponseBase
    {
        public long Id { get; set; }
    }
}
