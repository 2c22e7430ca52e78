/*
 * Holds text rows and adds lookup by name. When no name matches, it returns an empty text record
 * instead of null.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using Renmenex.SurveyManagement.DAL;

namespace Renmenex.SurveyManagement.DAL
{
    public class SurveyStructureTexts : Collection<udsp_SURVEY_StructureText_Result>
    {
        public SurveyStructureTexts(IList<udsp_SURVEY_StructureText_Result> texts) : base(texts) {}

        public ISURVEY_StructureText_Result this[string textName]
        {
            get
            {
                // Ordinal comparison ignoring case, first match only: if "Title" and "TITLE" are
                // both present, the one earlier in the list wins.
                ISURVEY_StructureText_Result text = this.Where(x => string.Compare(x.Name, textName, System.StringComparison.OrdinalIgnoreCase) == 0)
                                    .FirstOrDefault();

                if (text == null) { text = new Empty_SURVEY_StructureText_Result(); }
                return text;
            }
        }
    }
}
