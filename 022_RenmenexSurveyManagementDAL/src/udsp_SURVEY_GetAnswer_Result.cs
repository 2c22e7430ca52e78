/*
 * Like udsp_SURVEY_AnswerBase_Result without Value, and Id and AnswerTypeId are nullable here.
 */
namespace Renmenex.SurveyManagement.DAL
{
    public class udsp_SURVEY_GetAnswer_Result
    {
        public int? Id { get; set; }
        public int? AnswerTypeId { get; set; }
        public string AnswerName { get; set; }
        public string AnswerTypeName { get; set; }
    }
}
