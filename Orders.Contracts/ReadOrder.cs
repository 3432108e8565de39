/*
 * Full read model of one order returned in OrderResponse: amounts and payment fee, customer,
 * payment method, payee, dates, state, the latest transaction's outcome, comments, adjustments and
 * the payables it covers.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;

namespace Orders.Contracts
{
    public class ReadOrder : Order
    {
        [DataType(DataType.Url)]
        public Uri Url { get; set; }
        /// <summary>
        /// Unlike TotalPaid and PaymentFee this is non-nullable, so it reads 0 when never set.
        /// </summary>
        public decimal TotalAmount { get; set; }
        public decimal? TotalPaid { get; set; }
        public decimal? PaymentFee { get; set; }
        public string CardIssuerCountry { get; set; }
        public string RefNr { get; set; }

        public string UserFullName { get; set; }
        public string UserCompany { get; set; }

        public short? PaymentMethodCode { get; set; }
        public string PaymentMethodDescription { get; set; }

        public string PayeeCremulName { get; set; }
        public string PayeeCremulAddress { get; set; }

        public DateTime Created { get; set; }
        public DateTime DueDate { get; set; }
        public DateTime? PaymentReceived { get; set; }

        public short? StateCode { get; set; }
        public string StateDescription { get; set; }
        
        public DateTime? LastTransCompletedDate { get; set; }
        /// <summary>
        /// Non-nullable int, unlike LastTransCompletedDate, so it is 0 when no transaction data has
        /// been set.
        /// </summary>
        public int LastTransStatus { get; set; }
        public string LastTransId { get; set; }
        public string LastTransNetsErrorCode { get; set; }
        public string LastTransNetsErrorText { get; set; }
        public string LastTransNetsErrorSource { get; set; }

        public string ExternalComment { get; set; }
        public string InternalComment { get; set; }

        public decimal? Reimbursement { get; set; }
        public decimal? Rounding { get; set; }
        public decimal? AcceptedDevience { get; set; }

        /// <summary>
        /// Each entry is a ReadOrderPayable with its own item list, forming an order, payable, item
        /// tree.
        /// </summary>
        public ICollection<ReadOrderPayable> ReadOrderPayables { get; set; }
    }
}
