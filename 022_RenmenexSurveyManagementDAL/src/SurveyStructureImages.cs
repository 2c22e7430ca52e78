/*
 * Holds image rows and adds lookup by name. The lookup never returns null: when no name matches,
 * it returns an empty image record.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using Renmenex.SurveyManagement.DAL;

namespace Renmenex.SurveyManagement.DAL
{
    public class SurveyStructureImages : Collection<udsp_SURVEY_StructureImage_Result>
    {
        /// <summary>
        /// Collection&lt;T&gt; wraps the given list without copying it, so changes made through
        /// either one are seen by both.
        /// </summary>
        public SurveyStructureImages(IList<udsp_SURVEY_StructureImage_Result> images) : base(images) {}

        public ISURVEY_StructureImage_Result this[string imageName]
        {
            get
            {
                // Names are compared ordinally, ignoring case, and only the first match in list
                // order is returned. For example, "LOGO" matches a lookup for "logo".
                ISURVEY_StructureImage_Result image = this.Where(x => string.Compare(x.Name, imageName, System.StringComparison.OrdinalIgnoreCase) == 0)
                                    .FirstOrDefault();

                if (image == null) { image = new Empty_SURVEY_StructureImage_Result(); }
                return image;
            }
        }
    }
}
