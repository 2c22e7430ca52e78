/*
 * Resolves the form ID for a request. When NLDeliveryID is neither "0" nor empty, the ID is read
 * from the FormID-like property value of the object linked to that delivery. Otherwise it comes
 * from the "fi" query-string parameter, which defaults to "0".
 */
using System;
using System.Data;
using System.Data.SqlClient;
using Renmenex.Contact;
using Renmenex.MessageHandler;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Linq;
using System.Xml.Serialization;
using Renmenex.Utility;

namespace Renmenex.PublicForms.UI
{
    public static class ReusableQueriesForControls
    {
        static Renmenex.PublicForms.UI.Utility Utility = new Utility();
        public static string GetFormID(string strFormID, string NLDeliveryID)
        {
            if("0" != NLDeliveryID && "" != NLDeliveryID) {
				DataSet ds = Renmenex.Contact.DB.GetDataset(@"SELECT value
							FROM OBJ_PROP_VALUE
							WHERE (obj_prop_field_id in (SELECT obj_prop_field_id
														FROM OBJ_PROP_FIELD
														WHERE (propertyname LIKE '%FormID%'))) 
							AND (obj_id = (select fk_obj_id
											FROM NL_DELIVERY
											where delivery_id = @NLDeliveryID))",
													new SqlParameter[] { new SqlParameter("@NLDeliveryID", NLDeliveryID) });
				// If no row matches, the passed-in strFormID is returned, only trimmed. If several
				// rows match, only the first one counts.
				if (0 < ds.Tables[0].Rows.Count)
					strFormID = ds.Tables[0].Rows[0]["value"].ToString();
            }
            else {
                strFormID = Utility.GetQueryString("fi", "0");
            }
            strFormID = strFormID.Trim();

            return strFormID;
        }
    }
}
