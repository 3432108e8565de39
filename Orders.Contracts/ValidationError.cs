/*
 * Numeric violation code with its message, carried by ResponseBase.
 */
namespace Orders.Contracts
{
    public class ValidationError
    {
        public int ViolationCode { get; set; }
        public string Message { get; set; }
    }
}
