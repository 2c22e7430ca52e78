/*
 * A base survey row with creation date, language row id, language id and name. TotalRow is carried
 * on every row.
 */
using System;

namespace Renmenex.SurveyManagement.DAL
{
    public class udsp_SURVEY_Select_ListBaseSurvey_Backend_Result
    {
        public int SURVEY_Base_Survey_id { get; set; }
        public DateTime? Created_Date { get; set; }
        public int? SURVEY_Base_Survey_Lang_id { get; set; }
        public int? fk_Language_id { get; set; }
        public string SurveyName { get; set; }
        public int? TotalRow { get; set; }
    }
}
