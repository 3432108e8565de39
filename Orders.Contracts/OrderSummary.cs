/*
 * List-view shape of an order: customer, state, amounts, payee, reference, due date and payment
 * method, with each code next to its description.
 */
using System;
using System.ComponentModel.DataAnnotations;
using Newtonsoft.Json;

namespace Orders.Contracts
{
    public class OrderSummary : Order
    {
        /// <summary>
        /// [Required] on a string rejects null, empty and whitespace-only values.
        /// </summary>
        [Required]
        public string UserFullName { get; set; }
        public string UserCompany { get; set; }

        public short? StateCode { get; set; }
        public string StateDescription { get; set; }

        [Required]
        public DateTime Created { get; set; }
        public decimal? TotalAmount { get; set; }
        public decimal? TotalPaid { get; set; }

        public string PayeeFrontend { get; set; }
        public string PayeeCremulName { get; set; }
        public string PayeeCremulAddress { get; set; }

        public string RefNr { get; set; }
        public DateTime DueDate { get; set; }

        public short? PaymentMethodCode { get; set; }
        public string PaymentMethodDescription { get; set; }

        [DataType(DataType.Url)]
        public Uri Url { get; set; }

        /// <summary>
        /// Json.NET skips this property in both directions, so it is never written to or read from
        /// JSON and only code can set it.
        /// </summary>
        [JsonIgnore]
        public long PayableId { get; set; }
    }
}
