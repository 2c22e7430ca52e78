/*
 * Same shape as udsp_SURVEY_Select_DdlSurveyOnline_WithDate_Backend_Result, and neither field can
 * be null.
 */
using System;

namespace Renmenex.SurveyManagement.DAL
{
    public class udsp_SURVEY_GetSurveyOnlineByIDs_Result
    {
        public int SURVEY_Base_SurveyOnline_id { get; set; }
        public DateTime Publication_Date { get; set; }
    }
}
