/*
 * Serves a document download for the signed-in user, taking the user and web-service token from
 * session and the object and language ids from the query string. A permission check guards every
 * delivery route. An allowed file is sent from one of three sources: database bytes, a local disk
 * copy when the file is published and present, or bytes fetched from a configured backend handler
 * that receives the token. Each route reports through two flags, downloadSucceed and
 * downloadForbidden, and the end of ProcessRequest turns them into the status code and a
 * fileDownloadSuccess cookie before ending the response.
 */
using System;
using System.Linq;
using System.Web;
using System.Web.SessionState;
using Renmenex.ContentUpdate.CUBusinessLogic;

namespace Renmenex.DocumentManagement.Public
{
    /// <summary>
    /// Through these marker interfaces ASP.NET gives the handler read-only session access, which is
    /// enough to read the login state.
    /// </summary>
    public class PublicGetFile : IHttpHandler, IRequiresSessionState, IReadOnlySessionState
    {
        public void ProcessRequest(HttpContext context)
        {
            bool downloadSucceed = false;
            // Starts true and is cleared only once the permission check passes, so every earlier
            // exit (no session, missing or non-numeric ids, no files) ends as 403.
            bool downloadForbidden = true;

            SessionState.CUSessionState state = SessionState.CUSessionState.CurrentSessionState;
            string token = null;
            int userID = -1;
            if (state != null)
            {
                // Only surrounding double quotes are removed, so "\"abc\"" becomes abc; without a
                // session, token stays null and the whole lookup is skipped.
                token = state.TokenForWSAuthentication.Trim('\"');
                userID = state._UserId;
            }

            string fileIdString = context.Request.QueryString["obj"];
            string languageIdString = context.Request.QueryString["language"];

            if (!String.IsNullOrEmpty(token) && !String.IsNullOrEmpty(fileIdString))
            {
                int fileId = -1;
                int langId = -1;
                // Int32.TryParse returns false for a missing value, so a request without a
                // language parameter is refused like a non-numeric one.
                if (userID != -1 && Int32.TryParse(fileIdString, out fileId) && Int32.TryParse(languageIdString, out langId))
                {
                    Renmenex.ContentUpdate.Obj obj = new ContentUpdate.Obj();
                    obj.Load(fileId);
                    obj.LanguageCode = langId;

                    if (obj.Files != null && obj.Files.Count > 0)
                    {
                        ContentUpdate.File file = obj.Files[1];
                        if (IsAllowedToDownload(userID, file))
                        {
                            downloadForbidden = false;
                            // A permitted file without a positive Id is not delivered; since
                            // downloadForbidden is already false, this ends as 404 rather than
                            // 403.
                            if (file.Id > 0)
                            {
                                if (file.FileStore == Renmenex.ContentUpdate.FileStoreStatus.Database)
                                {
                                    Renmenex.ContentUpdate.Obj container = file.ParentObjects[file.ParentObjects.Count];
                                    container.ContactId = userID;
                                    if (container.CategoryMatch)
                                    {
                                        // The stored record is found by the file's templatepath
                                        // property plus its file name, and an ID above zero means
                                        // a match was found.
                                        Renmenex.ContentUpdate.DBFile fileDB = new Renmenex.ContentUpdate.DBFile();
                                        fileDB.Path = file.Properties["templatepath"].Value;
                                        fileDB.Filename = file.FileName;
                                        fileDB.Search();
                                        if (fileDB.ID > 0)
                                        {
                                            // The download counter is incremented and saved before
                                            // any bytes are written, so a counted download can
                                            // still fail to reach the client.
                                            fileDB.Counter++;
                                            fileDB.Update();
                                            context.Response.AppendHeader("Content-disposition", "attachment;filename=" + fileDB.Filename);
                                            context.Response.AppendHeader("Content-Length", fileDB.Size.ToString());
                                            context.Response.AppendHeader("Content-Type", fileDB.ContentType);
                                            context.Response.BinaryWrite(fileDB.File);
                                            downloadSucceed = true;
                                        }
                                    }
                                }
                                else
                                {
                                    // Unpublished files are always fetched from the backend, while
                                    // published ones are tried on local disk first.
                                    bool isPublished = Renmenex.ContentUpdate.UtilCommon.isPublished(file.Id, fileId);
                                    if (!isPublished)
                                    {
                                        loadFileFromBackend(file.Id, fileId, langId, context, token, file.FileName, ref downloadSucceed, ref downloadForbidden);
                                    }
                                    else
                                    {
                                        // Not viewing the file
                                        file.Preview = false;

                                        // Maps the virtual source path to a physical path so
                                        // FileInfo and TransmitFile can read it.
                                        String path = HttpContext.Current.Server.MapPath(file.PathInfo.Source);
                                        System.IO.FileInfo fileInfo = new System.IO.FileInfo(path);
                                        if (fileInfo.Exists)
                                        {
                                            Int64 FileSize;
                                            FileSize = fileInfo.Length;

                                            // Drops any buffered body so only the file bytes
                                            // follow the headers.
                                            context.Response.ClearContent();

                                            context.Response.ContentType =  MimeType(System.IO.Path.GetExtension(path));                                            
                                            context.Response.AddHeader("Content-Disposition", String.Format("attachment; filename = {0}", System.IO.Path.GetFileName(path)));
                                            // "F0" prints the Int64 as plain digits, e.g. 1048576,
                                            // with no decimals.
                                            context.Response.AddHeader("Content-Length", FileSize.ToString("F0")); 
                                            // TransmitFile sends the file from disk without
                                            // loading it into memory first.
                                            context.Response.TransmitFile(path);

                                            downloadSucceed = true;
                                        }
                                        else
                                        {
                                            // A published file missing on disk falls back to the
                                            // backend fetch.
                                            loadFileFromBackend(file.Id, fileId, langId, context, token, file.FileName, ref downloadSucceed, ref downloadForbidden);
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
            // The cookie is sent for both outcomes, so its value tells the client whether the
            // download worked.
            HttpCookie cookie = new HttpCookie("fileDownloadSuccess");
            cookie.Domain = ".downloads.example";
            if (downloadSucceed)
            {
                cookie.Value = "true";
                context.Response.AppendCookie(cookie);           
            }
            else
            {
                // The 404 is overridden with 403 just below when the request was forbidden, so an
                // unauthenticated request reports 403.
                context.Response.StatusCode = 404;
                cookie.Value = "false";
                context.Response.AppendCookie(cookie);
            }
            if (downloadForbidden)
            {
                context.Response.StatusCode = 403;
            }
            // The token cookie is sent for every request and holds no value when there was no
            // session.
            context.Response.Cookies.Add(new HttpCookie("fileDownloadToken", token) { Domain = ".downloads.example" });
            // Ends the response here so nothing else in the pipeline writes to it.
            context.Response.End();
        }

        /// <summary>
        /// Fetches the file from the configured download handler, passing the file id, token and
        /// language, and copies the handler's content type, disposition, length and body into this
        /// response.
        /// </summary>
        private void loadFileFromBackend(int fileID, int containerID, int langID, HttpContext context, string token,string filename, ref bool downloadSucceed, ref bool downloadForbidden)
        {
            string backendHost = System.Configuration.ConfigurationManager.AppSettings[Renmenex.ContentUpdate.CUBusinessLogic.Constants.AppSettingKeys.DocumentManagement.FILE_DOWNLOAD_HANDLER];

            string webRequestURLTemplate = "{0}?obj={1}&token={2}&language={3}";
            // For example, fileID 12, langID 3 and token t give "host?obj=12&token=t&language=3"
            // after the configured host value.
            string webRequestURL = string.Format(webRequestURLTemplate, backendHost, fileID, token, langID);

            System.Net.HttpWebRequest webRequest = System.Net.WebRequest.Create(webRequestURL) as System.Net.HttpWebRequest;
            // The incoming HTTP method is reused for the backend call, and the content type is
            // guessed from the file name's extension.
            webRequest.Method = context.Request.HttpMethod;
            webRequest.ContentType = MimeType(System.IO.Path.GetExtension(filename));
            
            // Any exception, including the WebException that HttpWebRequest raises for an error
            // status, is swallowed and leaves both flags as they were.
            try
            {
                using (System.Net.HttpWebResponse response = webRequest.GetResponse() as System.Net.HttpWebResponse)
                {
                    using (System.IO.StreamReader sr = new System.IO.StreamReader(response.GetResponseStream()))
                    {
                        context.Response.ClearContent();

                        context.Response.ContentType = response.ContentType;

                        context.Response.AddHeader("Content-Disposition", response.Headers["Content-Disposition"]);
                        context.Response.AddHeader("Content-Length", response.Headers["Content-Length"]);

                        byte[] fileContent = ReadStreamCompletely(sr.BaseStream);
                        // The backend status is copied only when the body is non-empty; otherwise
                        // the response keeps its current status.
                        if (fileContent.Length > 0)
                        {
                            context.Response.BinaryWrite(fileContent);
                            context.Response.StatusCode = Convert.ToInt32(response.StatusCode);
                        }                        
                    }
                }
                // The flags are set from this response's status after the copy: 200 marks success
                // and 403 marks the request forbidden.
                if (context.Response.StatusCode == 200)
                {
                    downloadSucceed = true;
                }
                else if (context.Response.StatusCode == 403)
                {
                    downloadForbidden = true;
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Either the download-for-editing or the download-for-viewing permission is enough to
        /// allow the file.
        /// </summary>
        private static bool IsAllowedToDownload(int userID, ContentUpdate.File file)
        {
            bool allowDownload = false;
            if (Renmenex.ContentUpdate.CUBusinessLogic.Action.AllowUserToDoActionOnFile(Renmenex.ContentUpdate.CUBusinessLogic.Action.ActionEnum.DownloadForEditing, userID, file))
            {
                allowDownload=true;                
            }
            else if (Renmenex.ContentUpdate.CUBusinessLogic.Action.AllowUserToDoActionOnFile(Renmenex.ContentUpdate.CUBusinessLogic.Action.ActionEnum.DowloadingForViewing, userID, file))
            {
                allowDownload=true;
            }
            return allowDownload;
        }

        public bool IsReusable
        {
            get
            {
                // False makes ASP.NET create a new handler instance for each request.
                return false;
            }
        }

        #region Old Code

        /// <summary>
        /// Finds the Content Type based on the file extension in the registry
        /// </summary>
        private static string MimeType(string Extension)
        {
            // Looks up HKEY_CLASSES_ROOT\<extension> and returns its "Content Type" value; for
            // example ".PDF" is lowercased to ".pdf" before the lookup, and a missing key or value
            // keeps application/octet-stream.
            string mime = @"application/octet-stream";

            if (string.IsNullOrEmpty(Extension))
                return mime;

            string ext = Extension.ToLower();
            Microsoft.Win32.RegistryKey rk = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(ext);
            if (rk != null && rk.GetValue("Content Type") != null)
                mime = rk.GetValue("Content Type").ToString();

            return mime;
        }

        public static byte[] ReadStreamCompletely(System.IO.Stream input)
        {
            // Copies in 8 KB chunks until Read returns 0; a 20,000-byte stream might be read as
            // 8192, 8192 and 3616 bytes.
            byte[] buffer = new byte[8 * 1024];
            using (System.IO.MemoryStream ms = new System.IO.MemoryStream())
            {
                int read;
                while ((read = input.Read(buffer, 0, buffer.Length)) > 0)
                {
                    ms.Write(buffer, 0, read);
                }
                return ms.ToArray();
            }
        }

        #endregion Old Code
    }
}
