/*
 * Common response fields: a success flag and a code-plus-message validation error.
 */
namespace Orders.Contracts.Responses
{
    public class ResponseBase
    {
        public ValidationError ValidationError { get; set; }
        public bool IsOk { get; set; }
    }
}
