/*
 * Saves a file posted through the upload control into the support_files folder under the page. The
 * saved name is built from the support_id query value and the client file name, and the saved path
 * is then passed to Utility.SaveSupportFile. Finally it writes a script to the browser that runs
 * the optional call_function query value and closes the window.
 */
using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Text.RegularExpressions;

using System.Security.Permissions;
using System.Security.Principal;

namespace Renmenex.Reporting.UI
{
    public partial class fileupload : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {
            // Closes the popup on the client; return false stops the button from posting back.
            this.CloseButton.Attributes.Add("onclick", "window.close(); return false;");
        }

        protected void UploadButton_Click(object sender, EventArgs e)
        {
            // Specify the path on the server to
            // save the uploaded file to.
            if (FileUploadControl.HasFile)
            {
                string fullFilename = FileUploadControl.PostedFile.FileName;

                int supportid = DB.ToInt32(this.Request.QueryString["support_id"]);

                string save_filename = Utility.GetValidFilename(supportid, fullFilename);

                string savePath = Server.MapPath("support_files") + "\\";
                savePath += string.Format(save_filename,"_");

                FileUploadControl.PostedFile.SaveAs(savePath);

                Utility.SaveSupportFile(savePath);

                string callFunction = Request.QueryString["call_function"] ?? string.Empty;
                // Only a dotted identifier path such as a.b or a.b() passes; any other value is
                // blanked, so the script written below just closes the window.
                if (!Regex.IsMatch(callFunction, @"^[A-Za-z_$][\w$]*(\.[A-Za-z_$][\w$]*)*(\(\))?$"))
                {
                    callFunction = string.Empty;
                }

                Response.Write(string.Format("<script language='javascript'>{0};window.close();</script>", callFunction));
            }
        }
    }
}
