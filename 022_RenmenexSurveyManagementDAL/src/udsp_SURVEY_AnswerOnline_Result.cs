/*
 * Same fields as udsp_SURVEY_AnswerBase_Result, but both ids are non-nullable ints here.
 */
namespace Renmenex.SurveyManagement.DAL
{
    public class udsp_SURVEY_AnswerOnline_Result
    {
        public int Id { get; set; }
        public int AnswerTypeId { get; set; }
        public string AnswerName { get; set; }
        public string AnswerTypeName { get; set; }
        public string Value { get; set; }
    }
}
