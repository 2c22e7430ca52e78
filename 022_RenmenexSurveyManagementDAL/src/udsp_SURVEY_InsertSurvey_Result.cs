/*
 * Holds a nullable id and a nullable created date.
 */
using System;

namespace Renmenex.SurveyManagement.DAL
{
    public class udsp_SURVEY_InsertSurvey_Result
    {
        public int? Id { get; set; }
        public DateTime? CreatedDate { get; set; }
    }
}
