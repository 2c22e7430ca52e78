/*
 * Plain data holder that pairs a project id with a project name for support use; it only stores
 * values set by callers and has no loading logic or database access of its own.
 */
using System.Data.SqlClient;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
namespace Renmenex.CUManager
{
    public class Support_Project
    {

        private int mProjectID;
        private string mProjectName;

        public int ProjectID
        {
            get
            {
                return mProjectID;
            }

            set
            {
                mProjectID = value;
            }
        }

        public string ProjectName
        {
            get
            {
                return mProjectName;
            }

            set
            {
                mProjectName = value;
            }
        }
    }
}
