/*
 * One report line holding a level, online structure, parent, question and answer ids, a name,
 * texts, and a value with its answered date.
 */
using System;

namespace Renmenex.SurveyManagement.DAL
{
    public class udsp_SURVEY_ReportSurveyByContact_Result
    {
        public int? Level { get; set; }
        public int? StructureOnlineId { get; set; }
        public int? QuestionOnlineParentId { get; set; }
        public int? QuestionOnlineId { get; set; }
        public int? AnswerOnlineId { get; set; }
        public string Name { get; set; }
        /// <summary>
        /// This is the only non-nullable field, so every row carries an answer type.
        /// </summary>
        public int AnswerTypeId { get; set; }
        public string Comment { get; set; }
        public string Header { get; set; }
        /// <summary>
        /// HasInputValue is an int here but a bool in udsp_SURVEY_ReportSurveyByOnlineRange_Result.
        /// </summary>
        public int? HasInputValue { get; set; }
        public bool? IsContactInfo { get; set; }
        public DateTime? AnsweredDate { get; set; }
        public string SurveyValue { get; set; }
    }
}
