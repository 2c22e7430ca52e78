/*
 * Lists or deletes the files in one directory that match a wildcard mask, searching only the top
 * level and not subfolders. Both helpers catch exceptions and report failure through a false
 * return and the exception message, so callers such as the XML-driven file operations can log the
 * problem and go on.
 */
using System;
using System.Collections.Generic;
using System.Web;
using System.IO;

namespace Renmenex.Utility
{
    class CUDirectory
    {
        public static bool __GetSortedFileList(string _aDirectory, string _aFileMask, out List<string> _oSortedFileList, out string _oErrorMessage)
        {
            try
            {
                _oSortedFileList = new List<string>();
                foreach (string _mFile in Directory.GetFiles(_aDirectory, _aFileMask, SearchOption.TopDirectoryOnly))
                {
                    _oSortedFileList.Add(_mFile);
                }
                // Orders the full paths with the default string comparer, so files are handled
                // alphabetically by path, for example a.log before b.log.
                _oSortedFileList.Sort();
                _oErrorMessage = "";
                return true;
            }
            catch (Exception e)
            {
                _oSortedFileList = null;
                _oErrorMessage = e.Message;
                return false;
            }
        }


        public static bool __FileDelete(string _aDirectory, string _aFileMask, out string _oErrorMessage)
        {
            try
            {
                foreach (string _mFile in Directory.GetFiles(_aDirectory, _aFileMask, SearchOption.TopDirectoryOnly))
                {
                    if (File.Exists(_mFile)) File.Delete(_mFile);
                }
                _oErrorMessage = "";
                return true;
            }
            catch (Exception e)
            {
                _oErrorMessage = e.Message;
                return false;
            }
        }
    }
}
