namespace Renmenex.ContentProperty.Web.Lib
{
    /// <summary>
    /// obj_class_prop_field.lang_type of a property that holds one value for all languages
    /// (the core's LangType.Neutral) or the default language's value (2).
    /// </summary>
    public enum PropertyLanguageTypes
    {
        SingleLanguage = 1,
        DefaultLanguage = 2
    }
}
