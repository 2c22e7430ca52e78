/*
 * Removes pages that are queued for deletion. For each row that CUDBUtility returns, it deletes
 * the remote file through one reused CUFTP instance and then deletes the page's records, stopping
 * at the first failure. Both overloads follow this path, one for all queued pages and one for the
 * pages of a single object, and report through a bool and an out message. The instance error
 * properties are separate from these static methods, which do not touch them.
 */
using System;
using System.Data;
using Microsoft.ApplicationBlocks.Data;

namespace Renmenex.Utility
{
    /// <summary>
    /// Summary for Tools
    /// </summary>
    public class CUTools
    {

        #region declarations

        /// <summary>
        /// Instance error text and flag, set and read by callers through plain properties with no
        /// checks.
        /// </summary>
        private string gsErrorMessage = "";
        public string _ErrorMessage {
            get {
                return gsErrorMessage;
            }
            set {
                gsErrorMessage = value;
            }
        }

        private bool gsError = false;
        public bool _Error {
            get {
                return gsError;
            }
            set {
                gsError = value;
            }
        }

        #endregion

        #region public funcion

        #region Pages Function

        /// <summary>
        /// Returns true when every row was handled, including when the view has no rows. The
        /// database record is removed only after the file delete succeeds, so a failed FTP delete
        /// leaves the page queued for another run. A database failure after a successful file
        /// delete returns false with the message from __DeletePage.
        /// </summary>
        public static bool __HandleDeletedPagesOverFTP(out string _oErrorMessage) {
            try
            {
                CUFTP oFTP = new CUFTP();
                DataView oDv = CUDBUtility.__GetPagesForDelete(out _oErrorMessage);

                // Upload
                for (int iRow = 0; iRow < oDv.Count; iRow++) {
                    
                    // The same CUFTP object serves every row, so all four properties are set again
                    // on each pass before the delete call.
                    oFTP._CUWebProperties = true;
                    oFTP._PathTarget = CUUtility.__ToString(oDv[iRow]["FilePath"]);
                    oFTP._TargetFileName = CUUtility.__ToString(oDv[iRow]["FileName"]);
                    oFTP._LanguagePath = CUUtility.__ToString(oDv[iRow]["LanguagePath"]);

                    if (oFTP.__DeleteTargetFile()) {
                        // Delete all versions of page
                        if (!CUDBUtility.__DeletePage(oFTP._PathTarget, oFTP._TargetFileName, oFTP._LanguagePath, out _oErrorMessage)) {
                            return false;
                        }

                    }
                    else {
                        _oErrorMessage = oFTP._ErrorMessage;
                        return false;
                    }

                }
                return true;

            }
            catch (System.Exception exc) {
                string sErrorMessage = "__HandleDeletedPages: " + exc.Message;
                // The out message becomes whatever the logging call reports, not the exception
                // text held in sErrorMessage.
                CULog.__SaveAsFileIfActivate("Renmenex.Utility.CUTools.__HandleDeletedPages", sErrorMessage, out _oErrorMessage);
                return false;
            }
        }

        /// <summary>
        /// Same loop limited to the pages of _aObjectId, whose id is also passed on to
        /// __DeletePage.
        /// </summary>
        public static bool __HandleDeletedPagesOverFTP(int _aObjectId, out string _oErrorMessage) {

            if (CUUtility.__IsNumeric(_aObjectId))
            {
                try
                {
                    CUFTP oFTP = new CUFTP();
                    DataView oDv = CUDBUtility.__GetPagesForDelete(_aObjectId, out _oErrorMessage);

                    // Upload
                    for (int iRow = 0; iRow < oDv.Count; iRow++)
                    {

                        oFTP._CUWebProperties = true;
                        oFTP._PathTarget = CUUtility.__ToString(oDv[iRow]["FilePath"]);
                        oFTP._TargetFileName = CUUtility.__ToString(oDv[iRow]["FileName"]);
                        oFTP._LanguagePath = CUUtility.__ToString(oDv[iRow]["LanguagePath"]);

                        if (oFTP.__DeleteTargetFile())
                        {
                            // Delete all versions of page
                            if (!CUDBUtility.__DeletePage(_aObjectId, oFTP._PathTarget, oFTP._TargetFileName, oFTP._LanguagePath, out _oErrorMessage))
                            {
                                return false;
                            }

                        }
                        else {
                            _oErrorMessage = oFTP._ErrorMessage;
                            return false;
                        }

                    }
                    return true;

                }
                catch (System.Exception exc) {
                    string sErrorMessage = "__HandleDeletedPages: " + exc.Message;
                    CULog.__SaveAsFileIfActivate("Renmenex.Utility.CUTools.__HandleDeletedPages", sErrorMessage, out _oErrorMessage);
                    // Unlike the parameterless overload, the exception text is appended after the
                    // logging call's message.
                    _oErrorMessage = _oErrorMessage + Environment.NewLine + sErrorMessage;
                    return false;
                }
            }
            else
            {
                _oErrorMessage = "_aObjectId is NAN!";
                return false;
            }
        }

        #endregion

        #endregion

    }

    //End of class
}
