/*
 * Same two fields as udsp_SURVEY_GetSurveyValues_Result: a nullable answered date and a value.
 */
using System;

namespace Renmenex.SurveyManagement.DAL
{
    public class udsp_SURVEY_GetSurveyValuesByProgressStateRange_Result
    {
        public DateTime? Answered_Date { get; set; }
        public string SurveyValue { get; set; }
    }
}
