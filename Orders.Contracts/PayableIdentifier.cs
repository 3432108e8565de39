/*
 * Identifies one payable by ApplicationId, Domain and optional RegistrationId inside work-list
 * requests.
 */
using System.ComponentModel.DataAnnotations;

namespace Orders.Contracts
{
    public class PayableIdentifier
    {
        [Required]
        public string ApplicationId { get; set; }
        [Required]
        public short Domain { get; set; }
        public string RegistrationId { get; set; }

        /// <summary>
        /// Sole constructor: with no parameterless one, Json.NET fills the object by matching
        /// parameter names to JSON properties.
        /// </summary>
        public PayableIdentifier(string applicationId, short domain, string registrationId)
        {
            this.ApplicationId = applicationId;
            this.Domain = domain;
            this.RegistrationId = registrationId;
        }
    }
}
