/*
 * A survey's id, name, nullable created date and template path.
 */
using System;

namespace Renmenex.SurveyManagement.DAL
{
    public class udsp_SURVEY_Survey_Result
    {
        public int Id { get; set; }
        public string SurveyName { get; set; }
        public DateTime? CreatedDate { get; set; }
        public string TemplatePath { get; set; }
    }
}
