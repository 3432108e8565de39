/*
 * Base for work-list contracts, sharing a length-capped name.
 */
using System.ComponentModel.DataAnnotations;

namespace Orders.Contracts
{
    public abstract class WorkList
    {
        /// <summary>
        /// {0} becomes the property name and {1} the limit, e.g. "Your WorkListName must be no more
        /// than 255 characters"; a null name passes.
        /// </summary>
        [MaxLength(255, ErrorMessage = "Your {0} must be no more than {1} characters")]
        public string WorkListName { get; set; }
    }
}
