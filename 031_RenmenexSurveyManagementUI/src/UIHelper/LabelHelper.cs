/*
 * Looks up a program label by key, always within the SM_UI project prefix of the shared label
 * helper.
 */
using Renmenex.ContentUpdate;
using Renmenex.Helper;

namespace Renmenex.SurveyManagement.UI.UIHelper
{
    public class LabelHelper
    {
        public static string GetProgramString(string labelKey)
        {
            return Renmenex.Helper.LabelHelper.GetProgramString(ProjectPrefix.SM_UI, labelKey);
        }
    }
}
