/*
 * A progress state id together with its name in one language.
 */
namespace Renmenex.SurveyManagement.UI.DTO
{
    public class ProgressState
    {
        public int Id;
        public int StateLangId;
        public int LangId;
        public string ProgressStateName;
    }
}
