/*
 * Holds an email, info text, finished date and contact id, of which the date and the id are
 * nullable.
 */
using System;

namespace Renmenex.SurveyManagement.DAL
{
    public class udsp_SURVEY_GetSurveyInfos_Result
    {
        public string Email { get; set; }
        public string Info { get; set; }
        public DateTime? FinishedDate { get; set; }
        public int? ContactId { get; set; }
    }
}
