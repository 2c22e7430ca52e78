/*
 * Contact details together with a finished date. Every field except IsReceiveNewsletter can be
 * null.
 */
using System;

namespace Renmenex.SurveyManagement.DAL
{
    public class udsp_SURVEY_GetContactInfoBySummary_Result
    {
        public int? ContactId { get; set; }
        public DateTime? FinishedDate { get; set; }
        public string Salutation { get; set; }
        public string Firstname { get; set; }
        public string Lastname { get; set; }
        public string Company { get; set; }
        public string Address { get; set; }
        public string Postalcode { get; set; }
        public string City { get; set; }
        public string Phone { get; set; }
        public string Email { get; set; }
        public string Info { get; set; }
        /// <summary>
        /// This is an int rather than a bool, so it is compared as a number, and it has no null
        /// case.
        /// </summary>
        public int IsReceiveNewsletter { get; set; }
    }
}
