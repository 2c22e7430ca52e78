/*
 * Serializable pairing of a language name and id with a checked flag; the name and id are fixed at
 * construction, while the flag stays settable.
 */
using System;

namespace Renmenex.Contact
{
    [Serializable]
    public class TopicLanguage
    {
        public string LanguageName { get; private set; }
        public int LanguageId { get; private set; }
        public bool Checked { get; set; }
        public TopicLanguage(string languageName, int languageId, bool isChecked)
        {
            LanguageName = languageName;
            LanguageId = languageId;
            Checked = isChecked;
        }
    }

}
