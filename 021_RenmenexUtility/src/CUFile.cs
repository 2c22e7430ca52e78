/*
 * Provides static file helpers: writing text to files in several encodings, gzip compressing and
 * decompressing single files, and two drivers that read a list of job rows from an XML file
 * through CUXml. The file-system driver moves, copies or deletes local files row by row, renaming
 * targets with optional date-based prefixes, suffixes and subfolders, and can compress results
 * with the gzip helper. The FTP driver downloads files per row, can delete them on the server and
 * can compress them locally. Each public method catches exceptions and reports failure through a
 * false return and a message, and the overloads only fill in defaults.
 */
using System;
using System.IO;
using System.IO.Compression;
using System.Collections.Generic;
using System.Web;
using System.Text;
using System.Threading;
using System.Data;

namespace Renmenex.Utility
{
    public class CUFile
    {

        #region -saveFromString-

        /// <summary>
        /// 指定されたパスへファイルを保存する
        /// </summary>
        /// <param name="_aPath">保存先ファイルパス</param>
        /// <param name="_aContent">ファイルの内容</param>
        /// <param name="_aEncoding">文字コード</param>
        /// <param name="_aAppend">ファイルに追記したい場合は true ／新規ファイルへの保存 false</param>
        /// <param name="_oErrorMessage">エラーメッセージ</param>
        private static bool __SaveString(string _aPath, string _aContent, Encoding _aEncoding, bool _aAppend, out string _oErrorMessage)
        {
            // Both modes end in File.AppendAllText, which creates a missing file; overwrite mode
            // gets its fresh start by deleting any existing file first.
            try
            {
                if (!_aAppend) if (File.Exists(_aPath)) File.Delete(_aPath);

                // Creating the parent folder first lets a path into a folder that does not exist
                // yet succeed instead of failing inside AppendAllText.
                FileInfo _fileInfo = new FileInfo(_aPath);
                if (!_fileInfo.Directory.Exists)
                {
                    Directory.CreateDirectory(_fileInfo.DirectoryName);
                }

                // A null encoding falls back to the AppendAllText overload without an encoding,
                // which writes UTF-8 without a byte order mark.
                if (_aEncoding != null)
                    File.AppendAllText(_aPath, _aContent, _aEncoding);
                else
                    File.AppendAllText(_aPath, _aContent);

                _oErrorMessage = string.Empty;
                return true;
            }
            catch (System.Threading.ThreadAbortException e)
            {
                // A thread abort is reported in the out message but, unlike other errors, is not
                // passed to the log.
                _oErrorMessage = " CUFile.__SaveFromString: The current thread is aborted. Message: " + e.Message + " - StackTrace:" + e.StackTrace;
                return false;
            }
            catch (Exception e)
            {
                _oErrorMessage = "CUFile.__SaveFromString: " + e.Message;
                // CULog writes its own result into the same out parameter, so the text the caller
                // receives is whatever that call leaves there, not necessarily the message built
                // above.
                CULog.__SaveAsFileIfActivate("Renmenex.Utility.CUFile.__SaveFromString", _oErrorMessage, out _oErrorMessage);
                return false;
            }
        }

        public static bool __AppendFromString(string _aPath, string _aContent, out string _oErrorMessage)
        {
            // Encoding.Default is the system's current code page on the .NET Framework, so the
            // bytes written depend on the machine's settings.
            return __SaveString(_aPath, _aContent, Encoding.Default, true, out _oErrorMessage);
        }

        public static bool __AppendFromString(string _aPath, string _aContent, Encoding _aEncoding, out string _oErrorMessage)
        {
            return __SaveString(_aPath, _aContent, _aEncoding, true, out _oErrorMessage);
        }

        public static bool __SaveFromString(string _aPath, string _aContent, out string _oErrorMessage)
        {
            return __SaveString(_aPath, _aContent, Encoding.Default, false, out _oErrorMessage);
        }

        public static bool __SaveFromString(string _aPath, string _aContent, Encoding _aEncoding, out string _oErrorMessage)
        {
            return __SaveString(_aPath, _aContent, _aEncoding, false, out _oErrorMessage);
        }

        public static bool __AppendUTF8FromString(string _aPath, string _aContent, out string _oErrorMessage)
        {
            // Encoding.UTF8 writes a byte order mark at the start of a new or empty file; the
            // overloads that take _aUTF8Bom choose this explicitly.
            return __SaveString(_aPath, _aContent, Encoding.UTF8, true, out _oErrorMessage);
        }

        public static bool __SaveUTF8FromString(string _aPath, string _aContent, out string _oErrorMessage)
        {
            return __SaveString(_aPath, _aContent, Encoding.UTF8, false, out _oErrorMessage);
        }

        public static bool __AppendUTF8FromString(string _aPath, string _aContent, bool _aUTF8Bom, out string _oErrorMessage)
        {
            // True gives a byte order mark at the start of a new file, false writes plain UTF-8
            // bytes only.
            UTF8Encoding _mEncode = new UTF8Encoding(_aUTF8Bom);
            return __SaveString(_aPath, _aContent, _mEncode, true, out _oErrorMessage);
        }

        public static bool __SaveUTF8FromString(string _aPath, string _aContent, bool _aUTF8Bom, out string _oErrorMessage)
        {
            UTF8Encoding _mEncode = new UTF8Encoding(_aUTF8Bom);
            return __SaveString(_aPath, _aContent, _mEncode, false, out _oErrorMessage);
        }


        public static bool __AppendFromString(string _aPath, string _aContent)
        {
            // These overloads drop the error text; only the bool result tells the caller whether
            // the write happened.
            string _mErrorMessage = "";
            return __SaveString(_aPath, _aContent, Encoding.Default, true, out _mErrorMessage);
        }

        public static bool __AppendFromString(string _aPath, string _aContent, Encoding _aEncoding)
        {
            string _mErrorMessage = "";
            return __SaveString(_aPath, _aContent, _aEncoding, true, out _mErrorMessage);
        }

        public static bool __SaveFromString(string _aPath, string _aContent)
        {
            string _mErrorMessage = "";
            return __SaveString(_aPath, _aContent, Encoding.Default, false, out _mErrorMessage);
        }

        public static bool __SaveFromString(string _aPath, string _aContent, Encoding _aEncoding)
        {
            string _mErrorMessage = "";
            return __SaveString(_aPath, _aContent, _aEncoding, false, out _mErrorMessage);
        }

        public static bool __AppendUTF8FromString(string _aPath, string _aContent)
        {
            string _mErrorMessage = "";
            return __SaveString(_aPath, _aContent, Encoding.UTF8, true, out _mErrorMessage);
        }

        public static bool __SaveUTF8FromString(string _aPath, string _aContent)
        {
            string _mErrorMessage = "";
            return __SaveString(_aPath, _aContent, Encoding.UTF8, false, out _mErrorMessage);
        }

        public static bool __AppendUTF8FromString(string _aPath, string _aContent, bool _aUTF8Bom)
        {
            string _mErrorMessage = "";
            UTF8Encoding _mEncode = new UTF8Encoding(_aUTF8Bom);
            return __SaveString(_aPath, _aContent, _mEncode, true, out _mErrorMessage);
        }

        public static bool __SaveUTF8FromString(string _aPath, string _aContent, bool _aUTF8Bom)
        {
            string _mErrorMessage = "";
            UTF8Encoding _mEncode = new UTF8Encoding(_aUTF8Bom);
            return __SaveString(_aPath, _aContent, _mEncode, false, out _mErrorMessage);
        }
        #endregion



        #region -GZip-

        public static bool __GZipCompress(string _aFileSource, bool _aDeleteFileSource)
        {
            string _mErrorMessage = "";
            // An empty prefix keeps the original file name, so a.txt becomes a.txt.gz beside it;
            // the error text is discarded.
            return __GZipCompress(_aFileSource, "", _aDeleteFileSource, out _mErrorMessage);
        }

        public static bool __GZipCompress(string _aFileSource, bool _aDeleteFileSource, out string _oErrorMessage)
        {
            return __GZipCompress(_aFileSource, "", _aDeleteFileSource, out _oErrorMessage);
        }

        public static bool __GZipCompress(string _aFileSource, string _aPrefix, bool _aDeleteFileSource)
        {
            string _mErrorMessage = "";
            return __GZipCompress(_aFileSource, _aPrefix, _aDeleteFileSource, out _mErrorMessage);
        }

        public static bool __GZipCompress(string _aFileSource, string _aPrefix, bool _aDeleteFileSource, out string _oErrorMessage)
        {
            _oErrorMessage = "";
            try
            {
                // Separates a real compression from a skipped file; the method returns true in
                // both cases, and only a compressed file may have its source deleted.
                bool _mCompressed = false;
                FileInfo _mFileInfoIn = new FileInfo(_aFileSource);
                using (FileStream _mFileSource = _mFileInfoIn.OpenRead())
                {
                    // Hidden files and files whose extension is exactly .gz or .zip are skipped,
                    // so packed files are not packed again; the comparison is case-sensitive, so
                    // A.GZ is compressed.
                    if ((File.GetAttributes(_mFileInfoIn.FullName) & FileAttributes.Hidden) != FileAttributes.Hidden && !_mFileInfoIn.Extension.Equals(".gz") && !_mFileInfoIn.Extension.Equals(".zip"))
                    {
                        // The prefix goes in front of the file name and .gz after the full name:
                        // C:\data\a.txt with prefix x_ becomes C:\data\x_a.txt.gz. File.Create
                        // overwrites an existing file of that name.
                        using (FileStream _mFileTarget = File.Create(_mFileInfoIn.FullName.Replace(_mFileInfoIn.Name, _aPrefix + _mFileInfoIn.Name) + ".gz"))
                        {
                            // The gzip stream is disposed before the output file, which writes the
                            // gzip trailer so the archive is complete.
                            using (GZipStream _mGZipStream = new GZipStream(_mFileTarget, CompressionMode.Compress))
                            {
                                // Copies in 4096-byte chunks until Read returns 0, writing only
                                // the nLen bytes actually read in each pass.
                                byte[] _mBytes = new byte[4096];
                                int nLen;
                                while ((nLen = _mFileSource.Read(_mBytes, 0, _mBytes.Length)) != 0)
                                {
                                    _mGZipStream.Write(_mBytes, 0, nLen);
                                }
                            }
                        }
                        _mCompressed = true;
                    }
                }
                // Runs after the using block has closed the source stream, because the file cannot
                // be deleted while it is still held open.
                if (_aDeleteFileSource && _mCompressed) File.Delete(_aFileSource);
                return true;
            }
            catch (Exception e)
            {
                _oErrorMessage = "FileSource: " +_aFileSource + Environment.NewLine + "DeleteFileSource: " + _aDeleteFileSource.ToString() + Environment.NewLine + e.Message;
                return false;
            }
        }


        public static bool __GZipDeCompress(string _aFileSource, bool _aDeleteFileSource)
        {
            string _mErrorMessage = "";
            return __GZipDeCompress(_aFileSource,  _aDeleteFileSource, out _mErrorMessage);
        }

        public static bool __GZipDeCompress(string _aFileSource, bool _aDeleteFileSource, out string _oErrorMessage)
        {
            _oErrorMessage = "";
            try
            {
                FileInfo _mFileInfoIn = new FileInfo(_aFileSource);
                using (FileStream _mFileSource = _mFileInfoIn.OpenRead())
                {
                    // The output name is the input path minus its last extension: C:\data\a.txt.gz
                    // becomes C:\data\a.txt. Any extension is removed, not only .gz, and an
                    // existing output file is overwritten.
                    string _mFileOutName = _mFileInfoIn.FullName;
                    _mFileOutName = _mFileOutName.Remove(_mFileOutName.Length - (_mFileInfoIn.Extension.Length));
                    using (FileStream _mFileTarget = File.Create(_mFileOutName))
                    {
                        // Reads decompressed bytes from the gzip stream wrapped around the source
                        // and writes them to the output in 4096-byte chunks.
                        using (GZipStream _mGZipStream = new GZipStream(_mFileSource, CompressionMode.Decompress))
                        {
                            byte[] _mBytes = new byte[4096];
                            int nLen;
                            while ((nLen = _mGZipStream.Read(_mBytes, 0, _mBytes.Length)) != 0)
                            {
                                _mFileTarget.Write(_mBytes, 0, nLen);
                            }
                        }
                    }
                }
                // Unlike compression, the source is deleted whenever decompression finished
                // without an exception.
                if (_aDeleteFileSource) File.Delete(_aFileSource);
                return true;
            }
            catch (Exception e)
            {
                // Includes the source path and the delete flag so the failing call can be
                // identified.
                _oErrorMessage = "FileSource: " + _aFileSource + Environment.NewLine + "DeleteFileSource: " + _aDeleteFileSource.ToString()  + Environment.NewLine + e.Message;
                return false;
            }
        }
        #endregion


        #region -FileSystemOperationByXml-
        /// <summary>
        /// Runs each row of the XML job list in order. A missing source file, or a row with neither
        /// a target nor the delete operation, adds text to _oErrorMessage and processing goes on,
        /// while any exception stops the remaining rows. The result is true once all rows were
        /// handled, even when _oErrorMessage collected problems, so callers should also check that
        /// text.
        /// </summary>
        public static bool __FileSystemOperationByXml(string _aXmlPath, string _aLogPath, out string _oMessage, out string _oErrorMessage)
        {
            _oMessage = string.Empty;
            try
            {
                if (!File.Exists(_aXmlPath))
                {
                    _oErrorMessage = "XmlPath not exists: " + _aXmlPath;
                    return false;
                }

                DataView _mDataView = new DataView();
                // On success, the out message left by CUXml becomes the starting text that row
                // problems are appended to.
                if (!CUXml.__GetDataViewFromXmlFile(_aXmlPath, out _mDataView, out _oErrorMessage))
                {
                    return false;
                }

                // An empty job list counts as a failure, not as nothing to do.
                if (_mDataView.Count.Equals(0))
                {
                    _oErrorMessage = "No entries found" + Environment.NewLine;
                    return false;
                }

                // Rows run in the order the DataView returns them, so a later row sees the files
                // placed or moved by earlier ones.
                for (int i = 0; i < _mDataView.Count; i++)
                {
                    
                    string _mSource = _mDataView[i]["Source"].ToString(); //verzeichnis oder datei
                    string _mTarget = _mDataView[i]["Target"].ToString(); // verzeichnis
                    // SourceMask applies only when Source ends with a separator; TargetDeleteMask
                    // selects files to remove from the target folder before the first file of this
                    // row is placed.
                    string _mSourceMask = _mDataView[i]["SourceMask"].ToString();
                    string _mTargetDeleteMask = _mDataView[i]["TargetDeleteMask"].ToString();

                    List<string> _mSortedFileList = new List<string>();
                    bool _mTargetCleaned = false;

                    FileInfo _mSourceFileInfo = new FileInfo(_mSource);
                    // A Source ending in a separator has an empty FileInfo name and, with a mask
                    // set, is expanded to its sorted matching files, for example D:\in\ with
                    // *.csv. Any other Source, including a folder without a mask, is treated as a
                    // single file path.
                    if (_mSourceFileInfo.Name.Equals("") && !_mSourceMask.Equals(""))
                    {
                        if (!CUDirectory.__GetSortedFileList(_mSource, _mSourceMask, out _mSortedFileList, out _oErrorMessage))
                        {
                            // The listing error is written to the log only when a log path was
                            // given.
                            if (!_aLogPath.Equals(""))
                            {
                                CULog.__SaveAsFile(_aLogPath, "__GetSortedFileList" + _oErrorMessage.Replace("<br />", Environment.NewLine));
                            }
                        }
                    }
                    else _mSortedFileList.Add(_mSource);

                    foreach (string _mSourceFile in _mSortedFileList)
                    {
                        string _mSourceTotal = _mSourceFile;
                        // Files that no longer exist, and a folder Source without a mask, fail
                        // this check and are reported as missing in _oErrorMessage.
                        if (File.Exists(_mSourceTotal))
                        {
                            #region -Move / Copy-
                            // A non-empty Target means move or copy; an empty Target allows only
                            // the delete operation.
                            if (!_mTarget.Equals(""))
                            {
                                // For Target D:\out\b.txt the name is b.txt and the folder is
                                // D:\out\; for D:\out\ the name is empty, so the source file's
                                // name and extension are used instead.
                                FileInfo _mTargetFileInfo = new FileInfo(_mTarget);
                                string _mTargetName = _mTargetFileInfo.Name;
                                string _mTargetPath = _mTargetFileInfo.DirectoryName + "\\";
                                string _mTargetExtension = _mTargetFileInfo.Extension;
                                if (_mTargetName.Equals(""))
                                {
                                    FileInfo _mSourceFileInfoFile = new FileInfo(_mSourceTotal);
                                    _mTargetName = _mSourceFileInfoFile.Name;
                                    _mTargetExtension = _mSourceFileInfoFile.Extension;
                                }

                                // When FileInfo yields no folder part, the raw Target string is
                                // used as the folder.
                                if (_mTargetPath.Equals("\\") || _mTargetPath.Equals("")) _mTargetPath = _mTarget;

                                if (!_mDataView[i]["TargetSubFolder"].ToString().Equals(""))
                                {
                                    // A value like #Date~yyyyMMdd# is split at the tilde, and the
                                    // part after it, with # removed, is used as a DateTime format
                                    // string for the current local time; any other value is used
                                    // literally. TargetPrefix and TargetSuffix below follow the
                                    // same rule.
                                    if (_mDataView[i]["TargetSubFolder"].ToString().StartsWith("#Date") && _mDataView[i]["TargetSubFolder"].ToString().Contains("~"))
                                    {
                                        string[] _mTargetSubFolderSplit = _mDataView[i]["TargetSubFolder"].ToString().Split('~');
                                        // Each subfolder level ends with a backslash so the file
                                        // name can be appended directly.
                                        _mTargetPath = _mTargetPath + DateTime.Now.ToString(_mTargetSubFolderSplit[1].Replace("#", "")) + "\\";
                                    }
                                    else _mTargetPath = _mTargetPath + _mDataView[i]["TargetSubFolder"].ToString() + "\\";
                                }

                                if (!_mDataView[i]["TargetPrefix"].ToString().Equals(""))
                                {
                                    if (_mDataView[i]["TargetPrefix"].ToString().StartsWith("#Date") && _mDataView[i]["TargetPrefix"].ToString().Contains("~"))
                                    {
                                        string[] _mTargetPrefixSplit = _mDataView[i]["TargetPrefix"].ToString().Split('~');
                                        // The prefix is joined with an underscore: prefix in and
                                        // a.txt give in_a.txt.
                                        _mTargetName = DateTime.Now.ToString(_mTargetPrefixSplit[1].Replace("#", "")) + "_"+ _mTargetName;
                                    }
                                    else _mTargetName = _mDataView[i]["TargetPrefix"].ToString() + "_" + _mTargetName;
                                }

                                if (!_mDataView[i]["TargetSuffix"].ToString().Equals(""))
                                {
                                    if (_mDataView[i]["TargetSuffix"].ToString().StartsWith("#Date") && _mDataView[i]["TargetSuffix"].ToString().Contains("~"))
                                    {
                                        string[] _mTargetSuffixSplit = _mDataView[i]["TargetSuffix"].ToString().Split('~');
                                        // The suffix goes before the extension: a.txt with suffix
                                        // v1 gives a_v1.txt.
                                        _mTargetName = _mTargetName.Replace(_mTargetExtension,"") + "_" + DateTime.Now.ToString(_mTargetSuffixSplit[1].Replace("#", "")) + _mTargetExtension;
                                    }
                                    else _mTargetName = _mTargetName.Replace(_mTargetExtension, "") + "_" + _mDataView[i]["TargetSuffix"].ToString() + _mTargetExtension;
                                }


                                // Creates the whole folder chain, including date subfolders,
                                // before anything is written there.
                                if (!Directory.Exists(_mTargetPath))
                                {
                                    Directory.CreateDirectory(_mTargetPath);
                                }

                                // The cleanup runs once per row, before the first file is placed,
                                // so files placed earlier in the same batch are kept. Its error
                                // text is added to _oErrorMessage.
                                if (!_mTargetCleaned && !_mTargetDeleteMask.Equals(""))
                                {
                                    string _mDeleteErrorMessage;
                                    CUDirectory.__FileDelete(_mTargetPath, _mTargetDeleteMask, out _mDeleteErrorMessage);
                                    _oErrorMessage = _oErrorMessage + _mDeleteErrorMessage;
                                }
                                _mTargetCleaned = true;
                                // File.Move and File.Copy fail when the target exists, so an older
                                // file of the same name is removed first and the new one replaces
                                // it.
                                if (File.Exists(_mTargetPath + _mTargetName)) File.Delete(_mTargetPath + _mTargetName);

                                // Operation is compared case-insensitively; a value other than
                                // move or copy places nothing, although the row is still reported
                                // below.
                                if (_mDataView[i]["Operation"].ToString().ToLower().Equals("move")) File.Move(_mSourceTotal, _mTargetPath + _mTargetName);
                                else if (_mDataView[i]["Operation"].ToString().ToLower().Equals("copy")) File.Copy(_mSourceTotal, _mTargetPath + _mTargetName);

                                // Only the value true, in any letter case, turns this on; the gzip
                                // helper writes the .gz beside the placed file and deletes the
                                // uncompressed copy.
                                if (_mDataView[i]["TargetZip"].ToString().ToLower().Equals("true"))
                                {
                                    __GZipCompress(_mTargetPath + _mTargetName, true);
                                }

                                // The message keeps growing over all rows and files, with <br />
                                // as the separator.
                                _oMessage = _oMessage + "Source: " + _mSourceTotal + "<br />Target: " + _mTargetPath + _mTargetName + "<br />TargetZip: " + _mDataView[i]["TargetZip"].ToString() + "<br /><br />";
                                if (!_aLogPath.Equals(""))
                                {
                                    // Each call passes the whole text accumulated so far, with <br
                                    // /> turned into line breaks.
                                    CULog.__SaveAsFile(_aLogPath, _oMessage.Replace("<br />", Environment.NewLine));
                                }
                            }
                            #endregion
                            else if (_mDataView[i]["Operation"].ToString().ToLower().Equals("delete"))
                            {
                                // Reached only when Target is empty; the delete operation removes
                                // the source file itself.
                                if (File.Exists(_mSourceFile)) File.Delete(_mSourceFile);
                            }
                            else _oErrorMessage = _oErrorMessage + "Target not exists: " + _mSourceTotal + Environment.NewLine;
                        }
                        else _oErrorMessage = _oErrorMessage + "SourceFile not exists: " + _mSourceTotal + Environment.NewLine;
                    }
                }
                return true;
            }
            catch (Exception e)
            {
                // Replaces any collected row messages with the exception text; rows after the
                // failing one are not processed.
                _oErrorMessage = "__FileSystemOperationByXml: " + e.Message;
                return false;
            }
        }

        public static bool __FileSystemOperationByXml(string _aXmlPath, string _aLogPath, out string _oErrorMessage)
        {
            // These overloads discard the informational message, and those without a log path pass
            // an empty string, which turns logging off.
            string _mMessage = "";
            return __FileSystemOperationByXml(_aXmlPath, _aLogPath, out _mMessage, out _oErrorMessage);
        }

        public static bool __FileSystemOperationByXml(string _aXmlPath, string _aLogPath)
        {
            string _mMessage = "";
            string _mErrorMessage = "";
            return __FileSystemOperationByXml(_aXmlPath, _aLogPath, out _mMessage, out _mErrorMessage);
        }
        public static bool __FileSystemOperationByXml(string _aXmlPath, out string _oErrorMessage)
        {
            string _mMessage = "";
            return __FileSystemOperationByXml(_aXmlPath, "", out _mMessage, out _oErrorMessage);
        }

        public static bool __FileSystemOperationByXml(string _aXmlPath)
        {
            string _mMessage = "";
            string _mErrorMessage = "";
            return __FileSystemOperationByXml(_aXmlPath, "", out _mMessage, out _mErrorMessage);
        }

        #endregion


        #region -FTPOperationByXml-
        /// <summary>
        /// ftp operation by xml data
        /// </summary>
        public static bool __FtpOperationByXml(string _aXmlPath, string _aLogPath, out string _oMessage, out string _oErrorMessage)
        {
            // Each row opens its own FTP connection with that row's server, user, password,
            // optional port and folder, transfers files, then closes it. Progress text builds up
            // in _mMessage; on success it is returned in _oMessage, and on failure it is appended
            // to the error so the caller sees which transfers ran before the exception.
            _oMessage = string.Empty;
            StringBuilder _mMessage = new StringBuilder();
            try
            {
                if (!File.Exists(_aXmlPath))
                {
                    _oErrorMessage = "XmlPath not exists: " + _aXmlPath;
                    return false;
                }

                DataView _mDataView = new DataView();
                if (!CUXml.__GetDataViewFromXmlFile(_aXmlPath, out _mDataView, out _oErrorMessage))
                {
                    return false;
                }

                if (_mDataView.Count.Equals(0))
                {
                    _oErrorMessage = "No entries found" + Environment.NewLine;
                    return false;
                }

                for (int i = 0; i < _mDataView.Count; i++)
                {
                    string _mFTPFileName = _mDataView[i]["FTPFileName"].ToString();
                    string _mDownloadFileName = _mDataView[i]["DownloadFileName"].ToString();
                    // The local download folder is created up front so the download has somewhere
                    // to write.
                    if (!Directory.Exists(_mDataView[i]["DownloadDirectory"].ToString())) Directory.CreateDirectory(_mDataView[i]["DownloadDirectory"].ToString());

                    EnterpriseDT.Net.Ftp.FTPConnection gsFTPConnection = new EnterpriseDT.Net.Ftp.FTPConnection();
                    gsFTPConnection.UserName = _mDataView[i]["FTPUser"].ToString();
                    gsFTPConnection.Password = _mDataView[i]["FTPPassword"].ToString();
                    gsFTPConnection.ServerAddress = _mDataView[i]["FTPServer"].ToString();
                    // An empty FTPPort leaves the connection's default port; a non-numeric value
                    // throws and ends the whole run.
                    if (!_mDataView[i]["FTPPort"].ToString().Equals("")) gsFTPConnection.ServerPort = Convert.ToInt32(_mDataView[i]["FTPPort"]);
                    gsFTPConnection.ConnectMode = EnterpriseDT.Net.Ftp.FTPConnectMode.PASV;
                    // Passive mode unless FTPMode is active, in any letter case.
                    if (_mDataView[i]["FTPMode"].ToString().ToLower().Equals("active")) gsFTPConnection.ConnectMode = EnterpriseDT.Net.Ftp.FTPConnectMode.ACTIVE;
                    gsFTPConnection.ServerDirectory = _mDataView[i]["FTPServerDirectory"].ToString(); ;
                    gsFTPConnection.Connect();


                    // A fixed FTPFileName downloads that single file; otherwise the server folder
                    // is listed and filtered by the start and end patterns below.
                    if (!_mDataView[i]["FTPFileName"].ToString().Equals(""))
                    {
                        _mMessage.Append("Download: <br />");
                        _mMessage.Append(_mDataView[i]["FTPFileName"].ToString() + "<br />");
                        _mMessage.AppendLine("<br />");
                        // The gzip step below builds the local path as DownloadDirectory plus a
                        // backslash plus the server file name.
                        gsFTPConnection.DownloadFile(_mDataView[i]["DownloadDirectory"].ToString(), _mDataView[i]["FTPFileName"].ToString());
                        // Deleting on the server happens only after the download call returned, so
                        // a download that throws leaves the server file in place.
                        if (_mDataView[i]["FTPFilesDeleteAfterDownload"].ToString().ToLower().Equals("true"))
                        {
                            gsFTPConnection.DeleteFile(_mDataView[i]["FTPFileName"].ToString());
                            _mMessage.Append("DeleteOnFTPServer: <br />");
                            _mMessage.Append(_mDataView[i]["FTPFileName"].ToString() + "<br />");
                            _mMessage.AppendLine("<br />");
                        }
                        _mMessage.AppendLine("");

                        if (_mDataView[i]["DownloadZip"].ToString().ToLower().Equals("true"))
                        {
                            __GZipCompress(_mDataView[i]["DownloadDirectory"].ToString() +"\\"+ _mDataView[i]["FTPFileName"].ToString(), true);
                        }
                    }
                    else
                    {
                        string[] _mFTPFilenamesWithMask = gsFTPConnection.GetFiles();
                        for (int j = 0; j < _mFTPFilenamesWithMask.Length; j++)
                        {
                            // The server name and the StartsWith/EndsWith values are lowercased,
                            // so matching ignores case. An empty value matches every name.
                            if (_mFTPFilenamesWithMask[j].ToLower().StartsWith(_mDataView[i]["FTPFileNameStartWith"].ToString().ToLower()) && _mFTPFilenamesWithMask[j].ToLower().EndsWith(_mDataView[i]["FTPFileNameEndsWith"].ToString().ToLower())) 
                            {
                                _mMessage.Append("Download: ");
                                _mMessage.Append(_mFTPFilenamesWithMask[j]);
                                _mMessage.AppendLine("");
                                gsFTPConnection.DownloadFile(_mDataView[i]["DownloadDirectory"].ToString(), _mFTPFilenamesWithMask[j]);
                                if (_mDataView[i]["FTPFilesDeleteAfterDownload"].ToString().ToLower().Equals("true"))
                                {
                                    gsFTPConnection.DeleteFile(_mFTPFilenamesWithMask[j]);
                                    _mMessage.Append("DeleteOnFTPServer: <br />");
                                    _mMessage.Append(_mFTPFilenamesWithMask[j] + "<br />");
                                    _mMessage.AppendLine("<br />");
                                }
                                _mMessage.AppendLine("<br />");
                                // Only files that passed the name filter and were downloaded
                                // are compressed.
                                if (_mDataView[i]["DownloadZip"].ToString().ToLower().Equals("true"))
                                {
                                    __GZipCompress(_mDataView[i]["DownloadDirectory"].ToString() + "\\" + _mFTPFilenamesWithMask[j], true);
                                }
                            }
                        }
                    }
                    gsFTPConnection.Close();
                    gsFTPConnection.Dispose();
                }
                _oErrorMessage = "";
                _oMessage = _mMessage.ToString();
                return true;
            }
            catch (Exception e)
            {
                _oErrorMessage = e.Message + Environment.NewLine + "<br />" + _mMessage.ToString();
                return false;
            }
        }

        /// <summary>
        /// ftp operation by xml data
        /// </summary>
        public static bool __FtpOperationByXml(string _aXmlPath, string _aLogPath)
        {
            // These overloads discard both messages and pass the log path on unchanged or as an
            // empty string.
            string _mMessage = "";
            string _mErrorMessage = "";
            return __FtpOperationByXml(_aXmlPath, _aLogPath, out _mMessage, out _mErrorMessage);
        }

        /// <summary>
        /// ftp operation by xml data
        /// </summary>
        public static bool __FtpOperationByXml(string _aXmlPath, out string _oErrorMessage)
        {
            string _mMessage = "";
            return __FtpOperationByXml(_aXmlPath, "", out _mMessage, out _oErrorMessage);
        }

        /// <summary>
        /// ftp operation by xml data
        /// </summary>
        public static bool __FtpOperationByXml(string _aXmlPath)
        {
            string _mMessage = "";
            string _mErrorMessage = "";
            return __FtpOperationByXml(_aXmlPath, "", out _mMessage, out _mErrorMessage);
        }
        #endregion
    }
}
