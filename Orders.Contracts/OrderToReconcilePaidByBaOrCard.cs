/*
 * Narrower reconcile input: payment date, adjustment amounts and a PelnoVikId pair, with no payee,
 * comments or payables.
 */
using System;
using System.ComponentModel.DataAnnotations;

namespace Orders.Contracts
{
    public class OrderToReconcilePaidByBaOrCard : Order
    {
        [Required]
        public DateTime? PaymentReceived { get; set; }
        public decimal? Reimbursement { get; set; }
        public decimal? Rounding { get; set; }
        public decimal? AcceptedDevience { get; set; }
        public long? PelnoVikId { get; set; }
        /// <summary>
        /// Non-nullable, so an omitted value is DateTime.MinValue.
        /// </summary>
        public DateTime PelnoVikIdDate { get; set; }
    }
}
