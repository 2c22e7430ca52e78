/*
 * A report line with a level, online structure, parent, question and answer ids, a name, a
 * non-nullable answer type and a nullable contact-info flag.
 */
namespace Renmenex.SurveyManagement.DAL
{
    public class udsp_SURVEY_ReportSurveyBySurveyOnline_Result
    {
        public int? Level { get; set; }
        public int? StructureOnlineId { get; set; }
        public int? QuestionOnlineParentId { get; set; }
        public int? QuestionOnlineId { get; set; }
        public int? AnswerOnlineId { get; set; }
        public string Name { get; set; }
        public int AnswerTypeId { get; set; }
        public bool? IsContactInfo { get; set; }
    }
}
