/*
 * Row holding one answer value with its display text. Position is nullable, so a row may have no
 * order.
 */
namespace Renmenex.SurveyManagement.DAL
{
	public class udsp_SURVEY_AnswerValue_Result
	{
		public int AnswerId { get; set; }
		public int Id { get; set; }
		public string AnswerValue { get; set; }
		public string AnswerText  { get; set; }
		public int? Position { get; set; }
	}
}
