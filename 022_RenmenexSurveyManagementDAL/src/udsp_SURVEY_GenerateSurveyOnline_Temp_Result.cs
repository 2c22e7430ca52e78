/*
 * Each row pairs existing survey ids with New-prefixed ids of the same kinds, along with level,
 * name, answer type, position and two flags.
 */
namespace Renmenex.SurveyManagement.DAL
{
    public class udsp_SURVEY_GenerateSurveyOnline_Temp_Result
    {
        /// <summary>
        /// num is the only field here that cannot be null.
        /// </summary>
        public int num { get; set; }
        public int? Level { get; set; }
        public int? SurveyId { get; set; }
        public int? StructureId { get; set; }
        public int? QuestionParentId { get; set; }
        public int? QuestionId { get; set; }
        public int? AnswerId { get; set; }
        public string Name { get; set; }
        public int? AnswerTypeId { get; set; }
        public int? Position { get; set; }
        public bool? CalculateAnswerAverage { get; set; }
        public int? SurveyQuestionAnswerId { get; set; }
        public bool? IsContactInfo { get; set; }
        /// <summary>
        /// The New fields match StructureId, QuestionParentId, QuestionId, AnswerId and
        /// SurveyQuestionAnswerId one to one.
        /// </summary>
        public int? NewStructureId { get; set; }
        public int? NewQuestionParentId { get; set; }
        public int? NewQuestionId { get; set; }
        public int? NewAnswerId { get; set; }
        public int? NewQuestionAnswerId { get; set; }
    }
}
