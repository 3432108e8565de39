/*
 * Full view of one payable: its identity (ApplicationId, Domain, optional RegistrationId), paid
 * state, total, status and sub-status, due and renewal dates, fee lines, active orders and the ids
 * of orders that paid it.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;

namespace Orders.Contracts
{
    public class Payable
    {
        [Required]
        public long Id { get; set; }
        public string RegistrationId { get; set; }

        [Required]
        public string ApplicationId { get; set; }
        [Required]
        public short Domain { get; set; }
        public short? PaidStateCode { get; set; }
        public string PaidStateDescription { get; set; }
        public decimal? TotalAmount { get; set; }

        public int? StatusCode { get; set; }
        public string StatusText { get; set; }
        public int? SubLevelStatusCode { get; set; }
        public string SubLevelStatusDesc { get; set; }

        [DataType(DataType.Url)]
        public Uri Url { get; set; }
        public DateTime? RenewalExpireDate { get; set; }
        /// <summary>
        /// Nullable with [Required], so a null due date fails validation rather than defaulting to
        /// DateTime.MinValue.
        /// </summary>
        [Required]
        public DateTime? DueDate { get; set; }
        public DateTime? RealDueDate { get; set; }
        public int NbRenew { get; set; }

        public IEnumerable<PayableItemSummary> PayableItemSummaries { get; set; }
        public IEnumerable<OrderSummary> ActiveOrders { get; set; }
        /// <summary>
        /// The element type is nullable long, so the list can hold null entries.
        /// </summary>
        public List<long?> OrdersThatPaidThisPayable { get; set; }
    }
}
