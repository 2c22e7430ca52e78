/*
 * A survey's id, name, non-nullable publication date and template path.
 */
using System;

namespace Renmenex.SurveyManagement.DAL
{
    public class udsp_SURVEY_SurveyOnline_Result
    {
        public int Id { get; set; }
        public string SurveyName { get; set; }
        public DateTime PublicationDate { get; set; }
        public string TemplatePath { get; set; }
    }
}
