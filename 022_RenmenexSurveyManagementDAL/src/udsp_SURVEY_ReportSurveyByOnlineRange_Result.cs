/*
 * One report line with online ids, the matching base ids, two person counts, a percentage, an
 * average and flags. Every field is nullable.
 */
namespace Renmenex.SurveyManagement.DAL
{
    public class udsp_SURVEY_ReportSurveyByOnlineRange_Result
    {
        public int? Level { get; set; }
        public int? SurveyOnlineId { get; set; }
        public int? StructureOnlineId { get; set; }
        public int? QuestionOnlineParentId { get; set; }
        public int? QuestionOnlineId { get; set; }
        public int? AnswerOnlineId { get; set; }
        public string Name { get; set; }
        public int? TotalPersonTakePartInQuestion { get; set; }
        public int? TotalPersonAnswered { get; set; }
        /// <summary>
        /// Both this and AverageAnswered are decimals, so fractional values are kept.
        /// </summary>
        public decimal? PercentAnswered { get; set; }
        public decimal? AverageAnswered { get; set; }
        public int? AnswerTypeId { get; set; }
        public string Comment { get; set; }
        public string Header { get; set; }
        public bool? CalculateAnswerAverage { get; set; }
        public bool? HasInputValue { get; set; }
        public bool? IsContactInfo { get; set; }
        /// <summary>
        /// These five ids have no Online suffix, unlike the ids at the top of the class.
        /// </summary>
        public int? SurveyId { get; set; }
        public int? StructureId { get; set; }
        public int? QuestionParentId { get; set; }
        public int? QuestionId { get; set; }
        public int? AnswerId { get; set; }
    }
}
