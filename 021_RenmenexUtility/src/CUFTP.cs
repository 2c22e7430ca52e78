/*
 * Deletes one file on an FTP server using settings held in the instance's private fields, which
 * callers fill through the properties before calling the delete method. When the web-properties
 * flag is set, the connection settings are first overwritten from CUDBUtility. __CheckFTPAttribute
 * then derives the connect mode and the remote folder, the connection is opened, the file is
 * deleted and the outcome is logged through CULog. Failures set the error flag and message and
 * return false instead of throwing to the caller.
 */
using System;
using EnterpriseDT.Net.Ftp;
using System.IO;

namespace Renmenex.Utility
{
    public class CUFTP
    {
        #region -Delete-
        /// <summary>
        /// Returns true only when the target file name is set, the connection succeeds and the
        /// server accepts the delete; the finally block closes the connection on every path.
        /// </summary>
        public bool __DeleteTargetFile()
        {
            FTPConnection _mFTPConnection = new FTPConnection();
            try
            {                
                #region Delete Target FTP-File


                if (!gsFileNameTarget.Equals(""))
                {
                    string _mMessage = "";

                    if (gsCUWebProperties)
                    {
                        // Fills the protocol, user, password, path, address, port and mode fields
                        // from the shared web settings, replacing any values set through the
                        // properties; if that lookup fails, its message stays in gsErrorMessage.
                        if (!CUDBUtility.__GetWebPropertiesFTP(out gsTransferProtocol, out gsUsername, out gsPassword, out gsServerPath, out gsServerAddress, out gsServerPort, out gsConnectionMode, out gsErrorMessage))
                        {
                            gsError = true;
                            return false;
                        }
                    }
                    
                    // Must run after the settings are loaded, because it reads gsConnectionMode
                    // and the path fields to set _mFTPConnectionMode and _mPathTargetComplete,
                    // which the following lines use.
                    __CheckFTPAttribute();

                    _mFTPConnection.UserName = gsUsername;
                    _mFTPConnection.Password = gsPassword;
                    _mFTPConnection.ServerAddress = gsServerAddress;
                    // A port of 0 means unset, so the connection keeps its own default port.
                    if (!gsServerPort.Equals(0)) _mFTPConnection.ServerPort = gsServerPort;

                    _mFTPConnection.ConnectMode = _mFTPConnectionMode;
                    _mFTPConnection.ServerDirectory = gsServerPath;
                    _mFTPConnection.Connect();

                    string _mFileTarget = _mPathTargetComplete + gsFileNameTarget;
                    // Puts a slash between folder and name unless the folder already ends with
                    // one; an empty folder leaves the bare file name. Example: folder out/de and
                    // file a.txt give out/de/a.txt.
                    if (!_mPathTargetComplete.Equals("") && !_mPathTargetComplete.EndsWith("/") && !_mPathTargetComplete.EndsWith("\\")) _mFileTarget = _mPathTargetComplete + "/" + gsFileNameTarget;
                    try
                    {
                        _mFTPConnection.DeleteFile(_mFileTarget);
                        _mMessage = DateTime.Now.ToString() + Environment.NewLine + "FTPFileDelete " + _mFileTarget;
                        CULog.__SaveAsFileIfActivate("Renmenex.Utility..Utility.CUFTP.DeleteTargetFile", _mMessage + Environment.NewLine + Environment.NewLine, out gsErrorMessage);
                    }
                    catch (Exception e)
                    {
                        // The log call writes its own status into gsErrorMessage, which the next
                        // line replaces with the exception text so the caller sees the FTP error.
                        _mMessage = DateTime.Now.ToString() + Environment.NewLine + "FTPFileDelete " + _mFileTarget +Environment.NewLine+ e.Message;
                        CULog.__SaveAsFileIfActivate("Renmenex.Utility.CUFTP.DeleteTargetFile.Error", _mMessage + Environment.NewLine + Environment.NewLine, out gsErrorMessage);
                        gsErrorMessage = e.Message;
                        gsError = true;
                        return false;
                    }
                    return true;
                }
                else
                {
                    gsErrorMessage = " Please Set FileName ";
                    gsError = true;
                    return false;
                }
                #endregion
            }
            catch (Exception e)
            {
                // Reached for errors outside the delete call itself, such as loading settings or
                // connecting; both the log call's status and this text are kept in gsErrorMessage.
                string _gsError = "CUFTP.__DeleteTargetFile:" + Environment.NewLine + e.Message;
                CULog.__SaveAsFileIfActivate("Renmenex.Utility.Renmenex.Utility.CUFTP.__DeleteTargetFile", _gsError, out gsErrorMessage);
                gsErrorMessage = gsErrorMessage + Environment.NewLine + _gsError;
                gsError = true;
                return false;
            }
            finally
            {
                _mFTPConnection.Close();
            }
        }
        #endregion

        private void __CheckFTPAttribute()
        {
            // Passive mode is the default; only the value active, in any letter case, switches to
            // active mode.
            _mFTPConnectionMode = FTPConnectMode.PASV;
            if (gsConnectionMode.ToLower().Equals("active")) _mFTPConnectionMode = FTPConnectMode.ACTIVE;

            // Joins the target path and the language folder with one slash unless the language
            // folder already starts with a slash or backslash, then strips a single leading
            // separator so the result is relative. Example: target /out and language de give
            // /out/de and then out/de.
            _mPathTargetComplete = gsPathTarget;
            if (!String.IsNullOrEmpty(gsPathLanguage))
                if (gsPathLanguage.StartsWith("/") || gsPathLanguage.StartsWith("\\"))
                    _mPathTargetComplete = _mPathTargetComplete + gsPathLanguage;
                else
                    _mPathTargetComplete = _mPathTargetComplete + "/" + gsPathLanguage;

            if (_mPathTargetComplete.StartsWith("/") || _mPathTargetComplete.StartsWith("\\")) _mPathTargetComplete = _mPathTargetComplete.Substring(1);
        }



        #region "Public Properties"
        private FTPConnectMode _mFTPConnectionMode;
        private string _mPathTargetComplete = "";

        private string gsUsername = "";
        private string gsPassword = "";
        private string gsServerAddress = "";
        private int gsServerPort = 0;
        private string gsServerPath = "";
        private string gsConnectionMode="";
        private string gsTransferProtocol="";
        private string gsFileNameTarget = "";
        private string gsFileNameSource = "";
        private string gsPathTarget = "";
        private string gsPathSource = "";
        private string gsPathLanguage = "";
        /// <summary>
        /// When true, each delete call reloads the connection settings from CUDBUtility before
        /// connecting.
        /// </summary>
        private bool gsCUWebProperties = false;
        /// <summary>
        /// Set to true on each failed delete and not cleared by a successful one; the _Error setter
        /// can reset it.
        /// </summary>
        private bool gsError = false;
        private string gsErrorMessage = "";

        public string _Username
        {
            set { gsUsername = value; }
        }

        public string _Password
        {
            set { gsPassword = value; }
        }

        public string _ServerAddress
        {
            set { gsServerAddress = value; }
        }

        public int _ServerPort
        {
            set { gsServerPort = value; }
            get { return gsServerPort; }
        }

        public string _ServerPath
        {
            set { gsServerPath = value; }
        }

        public string _ConnectionMode
        {
            set { gsConnectionMode = value; }
        }

        public string _TransferProtocol
        {
            set { gsTransferProtocol = value; }
        }

        public string _SourceFileName
        {
            get { return gsFileNameSource; }
            set { gsFileNameSource = value; }
        }

        public string _TargetFileName
        {
            get { return gsFileNameTarget; }
            set { gsFileNameTarget = value; }
        }

        public string _SourcePath
        {
            get { return gsPathSource; }
            set { gsPathSource = value; }
        }

        public string _TargetPath
        {
            get { return gsPathTarget; }
            set { gsPathTarget = value; }
        }


        /// <summary>
        /// Shares its backing field with _TargetFileName; the pairs below likewise alias
        /// _SourceFileName, _TargetPath, _SourcePath and _LanguagePath, so setting either name of a
        /// pair changes both.
        /// </summary>
        public string _FileNameTarget
        {
            get { return gsFileNameTarget; }
            set { gsFileNameTarget = value; }
        }
        public string _FileNameSource
        {
            get { return gsFileNameSource; }
            set { gsFileNameSource = value; }
        }
        public string _PathTarget
        {
            get { return gsPathTarget; }
            set { gsPathTarget = value; }
        }
        public string _PathSource
        {
            get { return gsPathSource; }
            set { gsPathSource = value; }
        }

        public string _PathLanguage
        {
            get { return gsPathLanguage; }
            set { gsPathLanguage = value; }
        }

        public string _LanguagePath
        {
            get { return gsPathLanguage; }
            set { gsPathLanguage = value; }
        }

        public bool _CUWebProperties
        {
            get { return gsCUWebProperties; }
            set { gsCUWebProperties = value; }
        }

        public bool _Error
        {
            get { return gsError; }
            set { gsError = value; }
        }

        public string _ErrorMessage
        {
            get { return gsErrorMessage; }
            set { gsErrorMessage = value; }
        }

        #endregion
    }
}
