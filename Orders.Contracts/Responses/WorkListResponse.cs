/*
 * Response wrapping one ReadWorkList alongside the base success and error fields.
 */
namespace Orders.Contracts.Responses
{
    public class WorkListResponse : ResponseBase
    {
        public ReadWorkList WorkList { get; set; }
    }
}
