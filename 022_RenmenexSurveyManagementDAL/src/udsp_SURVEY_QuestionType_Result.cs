namespace Renmenex.SurveyManagement.DAL
{
    /// <summary>
    /// Question type together with the template that renders it.
    /// </summary>
    public class udsp_SURVEY_QuestionType_Result
    {
        public int QuestionTypeId { get; set; }
        public string TemplatePath { get; set; }
        public string Name { get; set; }
    }
}
