/*
 * Answer fields used by GetAnswersNotAssignToQuestion, InsertAnswer and UpdateAnswer.
 */
namespace Renmenex.SurveyManagement.DAL
{
    public class udsp_SURVEY_AnswerBase_Result
    {
        /// <summary>
        /// Neither InsertAnswer nor UpdateAnswer reads this property.
        /// </summary>
        public int? Id { get; set; }
        public int? AnswerTypeId { get; set; }
        public string AnswerName { get; set; }
        public string AnswerTypeName { get; set; }
        public string Value { get; set; }
    }
}
