/*
 * Helpers for survey image paths and FTP uploads. GetImageFolderPath builds an app-absolute
 * virtual folder per language. GetImageFilePath appends a file name to it, and
 * GetImagePhysicalFilePath maps that result to a disk path. The public variants nest the structure
 * id and then the language id under a destination folder. The FTP methods create remote folders
 * and upload a byte array, and RegexFolderName trims one slash from each end of a folder path.
 */
using Renmenex.Helper;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Web;
using System.Net;
using EnterpriseDT.Net.Ftp;
using Renmenex.ContentUpdate;
using System.Net.FtpClient;
using Renmenex.SurveyManagement.DAL.Repositories;

namespace Renmenex.SurveyManagement.UI.Helper
{
    public class UtilityHelper
    {
        public static string GetImageFolderPath(string ImageFolderPath, int languageId, int surveyId)
        {
            int ImageLanguageTypeId = SurveyRepository.GetImageLanguageTypeBySurveyId(surveyId);
            // If the survey's images are language Invariant, the default language folder replaces
            // the requested one, so all languages share one image set.
            if (ImageLanguageTypeId == (int)Enums.SurveyLanguageEnum.Invariant)
            {
                languageId = UtilCommon.GetDefaultLanguage();
            }
            // VirtualPathUtility.ToAbsolute requires an app-relative path, such as one starting
            // with "~/", and throws on a plain relative path.
            return VirtualPathUtility.ToAbsolute(Path.Combine(ImageFolderPath, (languageId.ToString())));
        }

        public static string GetImageFilePath(string ImageFolderPath, int languageId, string FileName, int surveyId)
        {
            // A null FileName is treated as empty, so the folder path itself is returned.
            return Path.Combine(GetImageFolderPath(ImageFolderPath, languageId, surveyId), FileName == null ? string.Empty : FileName);
        }

        public static string GetImagePhysicalFilePath(string ImageFolderPath, int languageId, string FileName, int surveyId)
        {
            // Needs a live request, because HttpContext.Current is null outside one.
            return HttpContext.Current.Server.MapPath(UtilityHelper.GetImageFilePath(ImageFolderPath, languageId, FileName, surveyId));
        }

        public static string GetPublicImageFolderPath(string destinationFolder,
                  int structureId, int languageId)
        {
            // For example, "img" with structure 7 and language 2 gives img\7\2 on Windows, where
            // Path.Combine joins with a backslash.
            return Path.Combine(
                destinationFolder,
                Path.Combine(structureId.ToString(), languageId.ToString()));
        }

        public static string GetPublicImageFilePath(string destinationFolder,
                 int structureId, int languageId, string FileName)
        {
            return Path.Combine(GetPublicImageFolderPath(destinationFolder,
                   structureId, languageId), FileName);
        }

        public static string GetRelativePath(string filePath, string relativeTo)
        {
            // RelativeOrAbsolute lets filePath be relative, but relativeTo must be absolute or the
            // Uri constructor throws. MakeRelativeUri returns an escaped relative URI.
            Uri fileUri = new Uri(filePath, UriKind.RelativeOrAbsolute);
            return new System.Uri(relativeTo).MakeRelativeUri(fileUri).ToString();
        }

        public static string GetImageRelativePath(string imageFolderPath,
            int structureId, int languageId, string imageFile, string htmlFilePath)
        {
            // Puts "/" in front of the combined public image path, for example "/" plus
            // img\7\2\a.png.
            return "/" + Path.Combine(UtilityHelper.GetPublicImageFolderPath(
                    imageFolderPath, structureId, languageId), imageFile);
        }

        public static void EnsureDirectoryIsCreatedOnFTP(Uri uri, NetworkCredential credentials)
        {

            // Only a WebException is caught and ignored here. Other exception types still reach
            // the caller.
            try
            {
                using (FtpClient client = new FtpClient())
                {
                    client.Host = uri.Host;
                    client.Credentials = credentials;
                    client.Connect();
                    // Only uri.Host and uri.LocalPath are passed to the client. The trailing slash
                    // is trimmed before the recursive create.
                    if (!client.DirectoryExists(uri.LocalPath))
                    {
                        client.CreateDirectory(uri.LocalPath.TrimEnd('/'), true);
                    }
                }

            }
            catch (WebException) { }

        }
        /// <summary>
        /// Connects in passive binary mode and walks ftpFolderName one segment at a time, creating
        /// any missing segment and changing into it. It then uploads content as fileName into the
        /// last folder.
        /// </summary>
        public static void CreatedFileOnFTP(string ftpUser, string ftpPassWord, string serverAddress, string ftpFolderName, byte[] content, string fileName)
        {
            FTPConnection ftpConnection = null;
            try
            {
                // create an instance of an FTPConnection object
                ftpConnection = new FTPConnection();
                // setup our FTP connection object
                // the ftp server we wish to connect to
                ftpConnection.ServerAddress = serverAddress;
                // the username to use when logging into the server
                ftpConnection.UserName = ftpUser;
                // the password to use when logging into the server
                ftpConnection.Password = ftpPassWord;
                // use passive connections for this FTP transfer
                ftpConnection.ConnectMode = FTPConnectMode.PASV;
                // the content is transferred as a binary file
                ftpConnection.TransferType = FTPTransferType.BINARY;
                ftpConnection.StrictReturnCodes = false;
                ftpConnection.EventsEnabled = true;
                // now connect to the remote FTP server

                ftpConnection.Connect();

                List<string> listDir = new List<string>();
                // A leading or trailing slash produces an empty segment, so "/a/b" gives "", "a"
                // and "b". Trimming the path with RegexFolderName first removes those segments.
                listDir.AddRange(ftpFolderName.Split('/').ToArray());
                if (listDir.Count == 0) listDir.Add(ftpFolderName);
                foreach (string DirName in listDir)
                {
                    if (!ftpConnection.DirectoryExists(DirName)) ftpConnection.CreateDirectory(DirName);
                    ftpConnection.ChangeWorkingDirectory(DirName);
                }

                ftpConnection.UploadByteArray(content, fileName);

            }
            catch (Exception ex)
            {
                // Any failure is rethrown as a plain Exception whose message is the original's
                // full text, stack trace included. The finally block still disposes the
                // connection.
                throw new System.Exception(ex.ToString());
            }
            finally
            {
                if (ftpConnection != null) ftpConnection.Dispose();
            }
        }
        /// <summary>
        /// Strips at most one leading and one trailing slash, and null gives an empty string. For
        /// example, "/a/b/" becomes "a/b", "//a" becomes "/a" and "/" becomes "".
        /// </summary>
        public static string RegexFolderName(string inputPath)
        {
            if (inputPath == null) return "";
            string workWith = inputPath;
            if (inputPath.StartsWith("/"))
            {
                inputPath = workWith.Substring(1, inputPath.Length - 1);
                workWith = inputPath;
            }
            if (inputPath.EndsWith("/"))
                inputPath = workWith.Substring(0, inputPath.Length - 1);

            return inputPath;
        }
    }
}
