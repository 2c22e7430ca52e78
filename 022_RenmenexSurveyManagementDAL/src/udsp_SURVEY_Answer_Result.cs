/*
 * Answer row carrying its type id and names, its position and a value, plus an enum of answer
 * kinds.
 */
namespace Renmenex.SurveyManagement.DAL
{
	public class udsp_SURVEY_Answer_Result
	{
		/// <summary>
		/// Numbering starts at 1 and each later member adds one, so Text is 1, Date is 3 and
		/// MultiRowTextNoRequired is 14.
		/// </summary>
		public enum AnswerTypes
		{
			Text = 1,
			MultiRowText,
			Date,
			NumberDecimal,
			NumberInteger,
			CheckBox,
			Radio,
			DropDown,
			RadioWithTextbox,
			TextboxWithCaption,
			RadioEndSurvey,
			CheckboxWithTextbox,
            TextNoRequired,
            MultiRowTextNoRequired
		}

		public int Id { get; set; }
		public int AnswerTypeId {get; set;}
		public string AnswerName  {get; set;}
		public string AnswerTypeName  {get; set;}
		public int? Position { get; set; }
        public string Value { get; set; }
    }
}
