/*
 * Read model of one payable as attached to an order: source payable id, identity fields, paid
 * state, amounts, status, URL, dates and its items.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;

namespace Orders.Contracts
{
    public class ReadOrderPayable : OrderPayable
    {
        public long? SourcePayableId { get; set; }

        public string RegistrationId { get; set; }
        [Required]
        public string ApplicationId { get; set; }
        [Required]
        public short Domain { get; set; }
        
        public short? PaidStateCode { get; set; }
        public string PaidStateDescription { get; set; }

        public decimal? TotalAmount { get; set; }
        public decimal? TotalPaid { get; set; }

        public int? StatusCode { get; set; }
        public string StatusText { get; set; }
        
        public int? SubLevelStatusCode { get; set; }
        public string SubLevelStatusDesc { get; set; }

        [DataType(DataType.Url)]
        public Uri Url { get; set; }

        [Required]
        public DateTime? DueDate { get; set; }
        /// <summary>
        /// Both dates are nullable yet required, so null fails validation; Created is non-nullable
        /// and defaults to DateTime.MinValue.
        /// </summary>
        [Required]
        public DateTime? RenewalExpireDate { get; set; }
        public DateTime Created { get; set; }

        /// <summary>
        /// Item-level detail, each item with its own paid amount and fee code.
        /// </summary>
        public ICollection<ReadOrderPayableItem> ReadOrderPayableItems { get; set; }
    }
}
