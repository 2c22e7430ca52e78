/*
 * Answers whether a file with the name in the "na" query value exists in the originals folder for
 * product images (type "image") or for certificates (type "certi"). The response body is only True
 * or False. The name is cleaned with ReplaceCharacter and must resolve inside the chosen folder;
 * any other type answers False.
 */
using System;
using System.Web;
using System.Web.UI;
using Renmenex.ContentUpdate;

namespace Renmenex.ProductAdmin.tool
{
    public class product_checkfile : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {
            if(!IsPostBack)
            {

                // Starts as false, so an unknown type, a name outside the folder or a missing file
                // all answer False.
                bool b = false;
                string type = Request.QueryString["type"];
                string filename = Request.QueryString["na"];
                filename = Utility.ReplaceCharacter(filename);
                string ServerPath = "";

                if (type == "image")
                {
                    ServerPath = Renmenex.Product.Utility.GetSettingValue("PROD_Image_Path_Origin");
                    ServerPath = Renmenex.Product.Utility.ConCatPath("~", ServerPath);
                    string folderPath = ServerPath;
                    ServerPath = Renmenex.Product.Utility.ConCatPath(ServerPath, filename);
                    ServerPath = Server.MapPath(ServerPath);
                    if (IsInFolder(folderPath, ServerPath) && System.IO.File.Exists(ServerPath))
                    {
                        b = true;
                    }
                }
                else if (type == "certi")
                {
                    ServerPath = Renmenex.Product.Utility.GetSettingValue("PROD_Certificate_Path_Origin");
                    ServerPath = Renmenex.Product.Utility.ConCatPath("~", ServerPath);
                    string folderPath = ServerPath;
                    ServerPath = Renmenex.Product.Utility.ConCatPath(ServerPath, filename);
                    ServerPath = Server.MapPath(ServerPath);
                    if (IsInFolder(folderPath, ServerPath) && System.IO.File.Exists(ServerPath))
                    {
                        b = true;
                    }
                }

                // Boolean.ToString writes "True" or "False".
                Response.Write(b);
            }           
        }

        /// <summary>
        /// Same containment test as the certificate upload page: the trailing separator on the root
        /// stops a sibling folder whose name starts the same way from matching.
        /// </summary>
        private bool IsInFolder(string folderPath, string serverPath)
        {
            string root = System.IO.Path.GetFullPath(Server.MapPath(folderPath)).TrimEnd(System.IO.Path.DirectorySeparatorChar, System.IO.Path.AltDirectorySeparatorChar) + System.IO.Path.DirectorySeparatorChar;
            return System.IO.Path.GetFullPath(serverPath).StartsWith(root, StringComparison.OrdinalIgnoreCase);
        }
    }
}
