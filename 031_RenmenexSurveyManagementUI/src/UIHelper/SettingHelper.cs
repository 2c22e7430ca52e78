/*
 * Empty class with only a public parameterless constructor.
 */
using Renmenex.Helper;
using System.Web;

namespace Renmenex.SurveyManagement.UI.UIHelper
{
    public class SettingHelper
    {
        public SettingHelper()
        {
        }
    }
}
