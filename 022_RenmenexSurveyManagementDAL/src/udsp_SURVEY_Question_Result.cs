/*
 * Question row with position, text fields, flags, a type id and template path, plus its answers.
 */
using System.Collections.Generic;

namespace Renmenex.SurveyManagement.DAL
{
	public class udsp_SURVEY_Question_Result
	{
		public int? structureId { get; set; }
        public int? parentId { get; set; }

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
        /// Answers is a public field, not a property, and stays null until a list is assigned to
        /// it.
        /// </summary>
        public List<udsp_SURVEY_Answer_Result> Answers;
	}
}
