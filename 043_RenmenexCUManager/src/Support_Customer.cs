/*
 * Plain data holder that pairs a contact id with a company name for support use; it only stores
 * values set by callers and has no loading logic or database access of its own.
 */
using System.Data.SqlClient;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
namespace Renmenex.CUManager
{
    public class Support_Customer
    {
        private int mContactID;
        private string mCompanyName;

        public int ContactID
        {
            get
            {
                return mContactID;
            }

            set
            {
                mContactID = value;
            }
        }

        public string CompanyName
        {
            get
            {
                return mCompanyName;
            }

            set
            {
                mCompanyName = value;
            }
        }
    }
}
