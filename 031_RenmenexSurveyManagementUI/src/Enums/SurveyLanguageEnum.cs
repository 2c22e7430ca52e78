namespace Renmenex.SurveyManagement.UI.Enums
{
    /// <summary>
    /// How a survey's structure images are kept (SurveyRepository.GetImageLanguageTypeBySurveyId):
    /// one folder per language, or one folder for all languages (Invariant).
    /// </summary>
    public enum SurveyLanguageEnum
    {
        Specific = 0,
        Invariant = 1
    }
}
