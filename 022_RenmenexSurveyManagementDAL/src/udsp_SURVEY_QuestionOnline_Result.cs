/*
 * A question with position, name, comment, header, two flags, a nullable type id and a template
 * path.
 */
namespace Renmenex.SurveyManagement.DAL
{
    public class udsp_SURVEY_QuestionOnline_Result
    {
        public int Id { get; set; }
        public int? Position { get; set; }
        public string QuestionName { get; set; }
        public string Comment { get; set; }
        public string Header { get; set; }
        public bool CalculateAnswerAverage { get; set; }
        public bool IsContactInfo { get; set; }
        public int? QuestionTypeId { get; set; }
        public string TemplatePath { get; set; }
        /// <summary>
        /// This is a non-nullable int, unlike Position and QuestionTypeId.
        /// </summary>
        public int OriginalQuestionId { get; set; }
    }
}
