/*
 * Reconciliation input for a whole order: paid total and date, payee details, state, comments,
 * adjustment amounts and a nested list of per-payable reconcile entries.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;

namespace Orders.Contracts
{
    public class OrderToReconcile : Order
    {
        /// <summary>
        /// Nullable so that an omitted value stays null and fails [Required] instead of silently
        /// becoming zero.
        /// </summary>
        [Required]
        public decimal? TotalPaid { get; set; }
        public DateTime? PaymentReceived { get; set; }

        public string PayeeCremulName { get; set; }
        public string PayeeCremulAddress { get; set; }
        public short? StateCode { get; set; }

        public string ExternalComment { get; set; }
        public string InternalComment { get; set; }

        public decimal? Reimbursement { get; set; }
        public decimal? Rounding { get; set; }
        public decimal? AcceptedDevience { get; set; }
        public string PayeeBankAccount { get; set; }

        public long? PelnoVikId { get; set; }
        /// <summary>
        /// Not nullable, so it defaults to DateTime.MinValue when the caller leaves it out, even if
        /// PelnoVikId is set.
        /// </summary>
        public DateTime PelnoVikIdDate { get; set; }

        /// <summary>
        /// Optional, so null passes validation; each entry carries its own payable-level paid total
        /// and item list.
        /// </summary>
        public ICollection<OrderPayableToReconcile> OrderPayablesToReconcile { get; set; }
    }
}
