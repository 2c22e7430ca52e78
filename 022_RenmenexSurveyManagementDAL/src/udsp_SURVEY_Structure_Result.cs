/*
 * Like udsp_SURVEY_StructureOnline_Result, but with surveyId in place of OriginalStructureId.
 */
namespace Renmenex.SurveyManagement.DAL
{
    public class udsp_SURVEY_Structure_Result
    {
        public int Id { get; set; }
        public string StructureName { get; set; }
        public int? Position { get; set; }
        public string TemplatePath { get; set; }
        public string ImageFolderPath { get; set; }
        public int surveyId { get; set; }
    }
}
