/*
 * Holds a nullable answered date and a survey value held as text.
 */
using System;

namespace Renmenex.SurveyManagement.DAL
{
    public class udsp_SURVEY_GetSurveyValues_Result
    {
        public DateTime? Answered_Date { get; set; }
        public string SurveyValue { get; set; }
    }
}
