/*
 * Serves protected files to logged-in users: either the file of one object named by the obj query
 * value, or several files picked in a posted form and sent as a zip. Page_Load first records
 * referrer URLs in the shared CUSessionState and sends anonymous users to the configured login
 * URL, then branches on zip=1. A file is released only when CheckFileRight finds a checked
 * category on the file's parent container for which the session holds a topic right. Single-object
 * requests log their outcome through CULog, then either stream the bytes with DownloadFile or
 * redirect to the configured error URL.
 */
using System;
using System.Collections.Generic;
using System.Web;
using System.Web.UI;
using System.IO;
using Renmenex.ContentUpdate;
using Renmenex.SessionState;
using Renmenex.Utility;

namespace CULogin
{
    public class GetFile : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {
            string[] _params                                = null;
            // Starts at -1, so the catch log shows -1 when a failure happens before parsing; a
            // TryParse that fails later sets it to 0.
            int objId                                   = -1;
            int languageId                              = -1;
            string phPath = string.Empty;
            string _fileName                                = string.Empty;
            string _fileType                                = string.Empty;
            bool _fileRight                                 = false;
            string id;
            try
            {
                CUSessionState session                      = (CUSessionState)Session["CUSessionState"];
                try
                {
                    // Both URLs are stored only while still empty, so the first request of the
                    // session sets them. Any exception while storing them is swallowed and the
                    // request goes on.
                    if (Request.Url != null && string.IsNullOrEmpty(session._UrlReferrer))
                        session._UrlReferrer                        = Request.Url.ToString();
                    if (Request.UrlReferrer != null && string.IsNullOrEmpty(session._LoginUrlReferrer))
                        session._LoginUrlReferrer                 = Request.UrlReferrer.ToString();
                }
                catch
                {
                }
               
                // Anonymous users go to the login URL from settings. By this point _UrlReferrer
                // already holds this request's URL, unless it was set earlier in the session.
                if (!session._Login)
                {
                    //Reload URL
                    Response.Redirect(CUSettings.__GetApplicationValue("UrlFileSecureLogin"), true);
                    return;
                }

                // zip=1 selects the multi-file path. Object ids come from posted objFile_ fields
                // and the language from the lang query value: lang=2 gives languageId 2, and a
                // missing value gives 0.
                if (Request.QueryString["zip"] == "1")
                {
                    Int32.TryParse(Request.QueryString["lang"], out languageId);
                    var filePaths = GetFileToZip(languageId, session);
                    // A single allowed file is sent directly, passing its physical directory, name
                    // and extension (for example ".pdf"). DownloadFile therefore finds the path
                    // without mapping it. Two or more files become a zip, and none sends the user
                    // back to the referring page.
                    if (filePaths.Count == 1)
                    {
                        var fileInfo = new FileInfo(filePaths[0]);
                        this.DownloadFile(fileInfo.DirectoryName, fileInfo.Name, fileInfo.Extension);
                    }
                    else if (filePaths.Count > 1)
                    {
                        DownloadZip(filePaths);
                    }
                    else
                    {
                        string redirectUrl = Request.UrlReferrer.ToString();
                        Response.Redirect(redirectUrl, false);
                        return;
                    }
                }
                else
                {
                    if (Request.QueryString["obj"] == null || Request.QueryString["obj"].Equals(""))
                    {
                        //Reload URL
                        Response.Redirect(CUSettings.__GetApplicationValue("UrlFileSecureError"), true);
                        return;
                    }

                    // The obj value has the form objectId~languageId, so obj=42~3 gives objId 42
                    // and languageId 3; a part that does not parse becomes 0.
                    _params = Request.QueryString["obj"].Split('~');
                    Int32.TryParse(_params[0], out objId);
                    Int32.TryParse(_params[1], out languageId);
                
                    Obj _tObj                                   = new Obj(objId);
                    _tObj.LanguageCode                          = languageId;

                    // The result is acted on only after a log entry is written below, so denied
                    // requests are logged as well.
                    _fileRight = CheckFileRight(_tObj, session);
                    phPath = _tObj.Properties["path"].Value;
                    _fileName = _tObj.Properties["FileName"].Value;
                    _fileType = _tObj.Properties["filetype"].Value;

                    // Strips one leading separator, so "/docs/" becomes "docs/" and Server.MapPath
                    // resolves it relative to this page's folder. The path property must end with
                    // a separator, because it is joined to the file name by plain concatenation.
                    if (phPath.StartsWith("/") || phPath.StartsWith("\\")) phPath = phPath.Substring(1);

                    // Replaces the filetype read above with the one on the object's "datei" file
                    // entry; this value becomes the response content type.
                    _fileType                                   = ((Obj)_tObj.Files["datei"]).Properties["filetype"].Value;

                    if (!_fileRight)    //Kein Leserecht
                    {
                        // The short status argument separates the three outcomes logged here: -1
                        // for a missing read right, 1 for a delivered file, 0 for a file missing
                        // on disk.
                        CULog.__FileDeliverToDB(objId, 0, session._UserId, true, Server.MapPath(phPath + _fileName), phPath + _fileName, phPath, _fileName, _fileType, (short)-1, out id);
                        
                        //Reload URL
                        Response.Redirect(CUSettings.__GetApplicationValue("UrlFileSecureError"));
                        return;
                    }
                    else if (System.IO.File.Exists(Server.MapPath(phPath + _fileName)))
                    {
                        CULog.__FileDeliverToDB(objId, 0, session._UserId, true, Server.MapPath(phPath + _fileName), phPath + _fileName, phPath, _fileName, _fileType, (short)1, out id);
                        this.DownloadFile(phPath, _fileName, _fileType);
                    }
                    else
                    {
                        CULog.__FileDeliverToDB(objId, 0, session._UserId, true, Server.MapPath(phPath + _fileName), phPath + _fileName, phPath, _fileName, _fileType, (short)0, out id);

                        //Reload URL
                        Response.Redirect(CUSettings.__GetApplicationValue("UrlFileSecureError"));
                        return;
                    }   
                }             
            }
            catch (Exception ex)
            {
                // Any exception, for example from an obj value without a ~ separator or a missing
                // property, is logged with both ids and leads to the error URL.
                CULog.__SaveAsFileIfActivate("Renmenex.GetFile", objId + Environment.NewLine + languageId + Environment.NewLine + ex.Message);

                //Reload URL
                Response.Redirect(CUSettings.__GetApplicationValue("UrlFileSecureError"));
            }
        }

        /// <summary>
        /// Es wird geprüft ob der Benutzer Leserechte auf den jeweiligen Inhaltsblock hat.
        /// </summary>
        private bool CheckFileRight(Obj fileObj, CUSessionState session)
        {
            // Stays false when the container has no categories.
            var result = false;
            // Rights come from the parent container, not from the file object; the container is
            // read in the file's language.
            var container = new Container(fileObj.ParentId);
            container.LanguageCode = fileObj.LanguageCode;

            foreach (Dictionary<string, string> item in container.ObjCategories)
            {
                // "checked" is compared case-insensitively, so "True" also matches. The loop stops
                // at the first category that is checked and granted, and writes that hit to the
                // log file.
                if (item["checked"].ToLower().Equals("true") &&
                    session.__CheckUserCategoryTopicRight(Convert.ToInt32(item["id"])))
                {
                    CULog.__SaveAsFile("Renmenex.GetFile", item["checked"] + " - " + item["id"] + " TRUE");
                    result = true;
                    break;
                }
            }
            return result;
        }

        private void DownloadZip(List<string> filePaths)
        {
            // The name is file_ followed by a fourteen-digit local timestamp, so two downloads in
            // the same second get the same name.
            var zipFileName = string.Format("file_{0}.zip", DateTime.Now.ToString("yyyyMMddHHmmss"));
            Response.Clear();
            // With buffering off, the archive streams to the client while ZipFile.Save writes it,
            // instead of being held in memory.
            Response.BufferOutput = false;
            Response.ContentType = "application/zip";
            Response.AddHeader("content-disposition", "filename=" + zipFileName);

            using(var zip = new Ionic.Zip.ZipFile())
            {
                foreach(string file in filePaths)
                {
                    // The empty directory name puts every entry at the archive root, so only file
                    // names, not server folders, appear in the zip.
                    zip.AddFile(file, "");
                }
                zip.Save(Response.OutputStream);
            }
            Response.Flush();
        }

        private void DownloadFile(string path, string fileName, string fileType)
        {
            FileStream fStream;
            long l_Laenge;

            // check if file exists at path given, otherwise map the path
            var _FilePath =  System.IO.Path.Combine(path, fileName);
            // Physical paths from the zip branch exist as given. Relative virtual paths from the
            // obj branch do not, so they are mapped with Server.MapPath.
            _FilePath = System.IO.File.Exists(_FilePath) ? _FilePath : Server.MapPath(_FilePath);
            
            fStream = new FileStream(_FilePath, FileMode.Open, FileAccess.Read);
            byte[] Inhalt;
            try
            {
                l_Laenge = fStream.Length;
                // The whole file is read into one array; the int cast limits this to files below 2
                // GB.
                Inhalt = new byte[(int)l_Laenge];
                fStream.Read(Inhalt, 0, (int)l_Laenge);
            }
            finally
            {
                // Closing in finally releases the file handle even when reading throws, before any
                // bytes reach the response.
                fStream.Close();
            }
            Response.AppendHeader("Content-disposition", "attachment;filename=" + fileName);
            Response.ContentType = fileType;
            Response.BinaryWrite(Inhalt);
        }

        private List<string> GetFileToZip(int languageId, CUSessionState session)
        {
            var filePaths = new List<string>();
            // Only keys starting with objFile_ in any letter case are used. Non-numeric values,
            // objects without read right and files missing on disk are skipped silently, so the
            // list may be empty.
            foreach (string formKey in Request.Form.Keys)
            {
                if (formKey.StartsWith("objFile_", StringComparison.OrdinalIgnoreCase))
                {
                    int formValue;
                    if (Int32.TryParse(Request.Form[formKey], out formValue))
                    {
                        var fileObj = new Obj(formValue);
                        fileObj.LanguageCode = languageId;

                        if (this.CheckFileRight(fileObj, session))
                        {
                            var filePath = Server.MapPath(Path.Combine(fileObj.Properties["path"].Value,
                                                                       fileObj.Properties["FileName"].Value));
                            if (System.IO.File.Exists(filePath))
                                filePaths.Add(filePath);
                        }
                    }
                }
            }

            return filePaths;
        }
    }
}
