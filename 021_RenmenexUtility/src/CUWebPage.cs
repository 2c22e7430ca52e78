/*
 * Fetches web pages over HTTP as text, optionally saves them as UTF-8 files, and posts form or
 * SOAP bodies. The GET path runs through __GetAsString or __GetString: the URL is escaped, an
 * optional skipAuthToken value from app settings is appended, and the body is read whole. A 302 is
 * followed by hand through the Location header. The save, call and SOAP methods wrap these fetch
 * or post methods and write results through CUFile. Results come back as a bool plus out strings,
 * with exceptions turned into messages.
 */
using System;
using System.Data;
using System.Text;
using System.IO;
using System.Net;
using System.Configuration;


namespace Renmenex.Utility
{
    /// <summary>
    /// Summary for CUWebPage
    /// </summary>
    public class CUWebPage
    {

        #region declaration

        /// <summary>
        /// Counts 302 responses seen by this instance across __GetAsString calls and is never
        /// reset, so only the first redirect in an instance's lifetime is followed. Static callers
        /// create a fresh instance each time, which starts the count at 0.
        /// </summary>
        private int _mRedirectCount = 0;
        /// <summary>
        /// Serves both as the app-setting key and as the query parameter name added to GET URLs.
        /// </summary>
        private const string skipAuthToken = "skipAuthToken";
        #endregion

        /// <summary>
        /// Download website and save it on file
        /// </summary>
        /// <param name="_aUrl"></param>
        /// <param name="_aFilePath"></param>
        /// <param name="_aUTF8Bom"></param>
        /// <param name="_oErrorMessage"></param>
        /// <returns></returns>
        public static bool __SaveAsFile(string _aUrl, string _aFilePath, bool _aUTF8Bom, out string _oErrorMessage)
        {
            return __SaveAsFile(_aUrl, _aFilePath, _aUTF8Bom, out _oErrorMessage, false);
        }

        /// <summary>
        /// Download website and save it on file; with _aTrim the leading and trailing white space of the
        /// page is left out (a generated XML or JSON file must start with its first character)
        /// </summary>
        public static bool __SaveAsFile(string _aUrl, string _aFilePath, bool _aUTF8Bom, out string _oErrorMessage, bool _aTrim)
        {

            // Fetches through a new instance, trims if asked, then saves. An empty file path is
            // reported as "_aFilePath is empty!", and any other failure is prefixed with the stage
            // that failed. A null path throws inside the condition and ends in the general catch.
            try
            {
                string sWebSource;
                CUWebPage oWebClient = new CUWebPage();

                if (oWebClient.__GetAsString(_aUrl, out sWebSource, out _oErrorMessage))
                {
                    if (_aTrim) sWebSource = sWebSource.Trim();

                    // The path check comes first, so CUFile is never asked to write to an empty
                    // path.
                    if (!_aFilePath.Equals("") && CUFile.__SaveUTF8FromString(_aFilePath, sWebSource, _aUTF8Bom, out _oErrorMessage))
                    {
                        _oErrorMessage = string.Empty;
                        return true;
                    }
                    else
                    {
                        _oErrorMessage = String.IsNullOrEmpty(_aFilePath) ? "_aFilePath is empty!" : "Save file error" + Environment.NewLine + _oErrorMessage;
                        return false;
                    }

                }
                else
                {   
                    _oErrorMessage = "Cant read website" + Environment.NewLine + _oErrorMessage;
                    return false;
                }

            }
            catch (System.Threading.ThreadAbortException exc) {
                // The runtime raises ThreadAbortException again at the end of this catch block, so
                // callers may see the abort instead of this false result.
                _oErrorMessage = " The current thread is aborted. !!! Message: " + Environment.NewLine + exc.StackTrace;
                return false ;
            }
            catch (System.Exception exc)
            {
                _oErrorMessage = "CUWebPage.__SaveAsFile:" + Environment.NewLine + exc.Message;
                return false;
            }
            finally
            { }
        }

        /// <summary>
        /// Downloading content from website
        /// </summary>
        /// <param name="_aUrl"></param>
        /// <param name="_oHttpWebResponseSource"></param>
        /// <param name="_oErrorMessage"></param> 
        /// <returns></returns>
        public bool __GetAsString(string _aUrl, out string _oHttpWebResponseSource, out string _oErrorMessage)
        {
            Stream receiveStream = null;
            StreamReader readStream = null;

            try
            {
                // EscapeUriString escapes spaces and non-ASCII characters but leaves ? and &
                // intact, so an already-built query string keeps its meaning.
                string escaped = Uri.EscapeUriString(_aUrl);

                var skipAuthTokenValue = ConfigurationManager.AppSettings[skipAuthToken];
                if (skipAuthTokenValue != null) {
                    escaped = escaped + "&" + skipAuthToken + "=" + skipAuthTokenValue;
                }

                Uri uri = new Uri(escaped);
                WebRequest oWrGetURL = WebRequest.Create(uri);

                // Sends the process's default credentials. The timeout is in milliseconds, so
                // 1000000 is about 16.7 minutes.
                oWrGetURL.Credentials = CredentialCache.DefaultCredentials;
                oWrGetURL.Method = "GET";
                oWrGetURL.Timeout = 1000000;
                oWrGetURL.ContentType = "application/x-www-form-urlencoded";

                // GetResponse throws WebException for error status codes, so only successful
                // responses reach this block. A non-HTTP response would make the cast null and end
                // in the general catch.
                using (HttpWebResponse response = oWrGetURL.GetResponse() as HttpWebResponse)
                {
                    receiveStream = response.GetResponseStream();
                    readStream = new StreamReader(receiveStream);
                    _oHttpWebResponseSource = readStream.ReadToEnd();
                    _oErrorMessage = string.Empty;
                    return true;
                }

            }
            catch (WebException exWeb)
            {
               

                // When a 302 surfaces as a WebException, the first one for this instance is
                // followed by calling this method again with the Location header, and that result
                // is returned as is. Any other error, with or without a response, is reported as
                // "Response is NULL" plus the exception message.
                if (exWeb.Response != null && ( (HttpWebResponse)exWeb.Response ).StatusCode.Equals(HttpStatusCode.Found)) {
                    // handle response for 302
                    
                    _mRedirectCount++;

                    if (_mRedirectCount < 2) {
                        _oHttpWebResponseSource = string.Empty;
                        _oErrorMessage = string.Empty;
                        return __GetAsString(((HttpWebResponse)exWeb.Response).Headers["Location"], out _oHttpWebResponseSource, out _oErrorMessage);

                    }
                    else {
                        // On a second 302 the Location is not followed, and the message set here
                        // is replaced just below by the status-code text.
                        _oHttpWebResponseSource = string.Empty;
                        _oErrorMessage = "To much redirects";
                    }

                    _oErrorMessage = "Get response error with status Code: " + ( (HttpWebResponse)exWeb.Response ).StatusCode.ToString() + Environment.NewLine + exWeb.Message;

                }
                else _oErrorMessage = "Response is NULL" + Environment.NewLine + exWeb.Message;

                _oHttpWebResponseSource = string.Empty;
                return false;
            }
            catch (Exception exc)
            {
                _oHttpWebResponseSource = string.Empty;
                _oErrorMessage = "CUWebPage.__Get:" + Environment.NewLine + exc.Message;
                return false;
            }
            finally {
                // The readers are disposed here on every path. A recursive redirect call handles
                // its own streams in its own finally.
                if (readStream != null) readStream.Dispose();
                if (receiveStream != null) receiveStream.Dispose();
            }
        }

        /// <summary>
        /// These shorter overloads write a UTF-8 BOM by default, and the ones without an out
        /// parameter drop the error message.
        /// </summary>
        public static bool __SaveAsFile(string _aUrl, string _aFilePath)
        {
            string sErrorMessage = "";
            return __SaveAsFile(_aUrl, _aFilePath, true, out sErrorMessage);
        }

        public static bool __SaveAsFile(string _aUrl, string _aFilePath, out string _oErrorMessage)
        {
            _oErrorMessage = "";
            return __SaveAsFile(_aUrl, _aFilePath, true, out _oErrorMessage);
        }

        public static bool __SaveAsFile(string _aUrl, string _aFilePath, bool _aUTF8Bom)
        {
            string sErrorMessage = "";
            return __SaveAsFile(_aUrl, _aFilePath, _aUTF8Bom, out sErrorMessage);
        }

        public bool __GetAsString(string _aUrl, out string _oHttpWebResponseSource)
        {
            string sErrorMessage = "";
            return __GetAsString(_aUrl, out _oHttpWebResponseSource, out sErrorMessage);
        }

        /// <summary>
        /// Downloading content from website
        /// </summary>
        /// <param name="_aUrl"></param>
        /// <param name="_oHttpWebResponseSource"></param>
        /// <param name="_oErrorMessage"></param> 
        /// <returns></returns>
        public static bool __GetString(string _aUrl, out string _oHttpWebResponseSource, out string _oErrorMessage)
        {
            // Without detailError, an error with a response is reported as "Response is NULL" plus
            // the exception text.
            return __GetString(_aUrl, false, out _oHttpWebResponseSource, out _oErrorMessage);
        }
        /// <summary>
        /// Static variant without the redirect counter. A 302 is handed to a fresh instance's
        /// __GetAsString, which may follow one more redirect, so at most two redirects are followed
        /// in all. With detailError, the body of the error response becomes the message.
        /// </summary>
        public static bool __GetString(string _aUrl, bool detailError, out string _oHttpWebResponseSource, out string _oErrorMessage) {
            Stream receiveStream = null;
            StreamReader readStream = null;

            _oErrorMessage = string.Empty;
            try {
                string escaped = Uri.EscapeUriString(_aUrl);
                var skipAuthTokenValue = ConfigurationManager.AppSettings[skipAuthToken];
                if (skipAuthTokenValue != null) {
                    escaped = escaped + "&" + skipAuthToken + "=" + skipAuthTokenValue;
                }

                Uri uri = new Uri(escaped);
                WebRequest oWrGetURL = WebRequest.Create(uri);

                oWrGetURL.Credentials = CredentialCache.DefaultCredentials;
                oWrGetURL.Method = "GET";
                oWrGetURL.Timeout = 1000000;
                oWrGetURL.ContentType = "application/x-www-form-urlencoded";

                using (HttpWebResponse response = oWrGetURL.GetResponse() as HttpWebResponse) {
                    receiveStream = response.GetResponseStream();
                    readStream = new StreamReader(receiveStream);
                    _oHttpWebResponseSource = readStream.ReadToEnd();
                    _oErrorMessage = string.Empty;
                    return true;
                }

            }
            catch (WebException exWeb) {

                if (exWeb.Response != null && (( HttpWebResponse )exWeb.Response).StatusCode.Equals(HttpStatusCode.Found)) {
                    // handle response for 302 
                    return new CUWebPage().__GetAsString(( (HttpWebResponse)exWeb.Response ).Headers["Location"], out _oHttpWebResponseSource, out _oErrorMessage);

                }

                if (detailError && exWeb.Response != null) {
                    var errorResponse = exWeb.Response.GetResponseStream();
                    if (errorResponse != null) _oErrorMessage =
                        new StreamReader(errorResponse).ReadToEnd();

                    // When "Server Error" appears after the body's first character, everything
                    // before it is cut away. An error page like "<html>...Server Error in '/'
                    // Application" is reduced to the text from "Server Error" on.
                    int indOfServerError = _oErrorMessage.IndexOf("Server Error", StringComparison.OrdinalIgnoreCase);
                    if (indOfServerError > 0) { 
                        _oErrorMessage = _oErrorMessage.Substring(indOfServerError);
                    }
                }
                else {
                    // Reached when detailError is false or no response came back.
                    _oErrorMessage = "Response is NULL" + Environment.NewLine + exWeb.Message;
                }

                _oHttpWebResponseSource = string.Empty;
                return false;
            }
            catch (Exception exc) {
                _oHttpWebResponseSource = string.Empty;
                _oErrorMessage = "CUWebPage.__Get:" + Environment.NewLine + exc.Message;
                return false;
            }
            finally {
                if (readStream != null) readStream.Dispose();
                if (receiveStream != null) receiveStream.Dispose();
            }
        }


        public static bool __GetString(string _aUrl, out string _oHttpWebResponseSource) {
            string sErrorMessage = "";
            return __GetString(_aUrl, out _oHttpWebResponseSource, out sErrorMessage);
        }

        /// <summary> 
        /// http://stackoverflow.com/questions/2015407/how-to-create-a-webrequest-which-change-the-content-type-to-application-x-www-f 
        /// </summary> 
        /// <param name="aUrl"></param> 
        /// <param name="aFilePath"></param> 
        /// <returns></returns> 
        public static bool __PostSaveAsFile(string _aUrl, string _aBody, string _aFilePath, out string _oErrorMessage)
        {

            // Posts _aBody as a form body and writes the response, read as UTF-8, to _aFilePath.
            // The body is encoded as ASCII, so non-ASCII characters are sent as '?' and values
            // must be URL-encoded by the caller.
            Stream os = null;
            HttpWebRequest webRequest = null;

            try
            {
                webRequest = (HttpWebRequest)HttpWebRequest.Create(_aUrl);
                byte[] byte1 = Encoding.ASCII.GetBytes(_aBody);
                webRequest.Method = "POST";
                webRequest.ContentType = "application/x-www-form-urlencoded";
                // ContentLength must equal the byte count and must be set before the request
                // stream is opened.
                webRequest.ContentLength = byte1.Length;
                os = webRequest.GetRequestStream();
                os.Write(byte1, 0, byte1.Length);
                // Closing the stream finishes sending the body before GetResponse is called.
                os.Close();

                using (HttpWebResponse webResponse = (HttpWebResponse)webRequest.GetResponse())
                {
                    StreamReader stResponsereader = new StreamReader(webResponse.GetResponseStream(), Encoding.UTF8);
                    CUFile.__SaveUTF8FromString(_aFilePath, stResponsereader.ReadToEnd());
                    _oErrorMessage = "";
                }

                return true;
            }
            catch (System.Exception exc)
            {
                _oErrorMessage = exc.Message;
                return false;
            }
            finally
            {
                if (os != null)
                {
                    os.Close();
                    os.Dispose();
                }

                // Abort in finally releases the connection on every path, including after a
                // successful read.
                if (webRequest != null)
                {
                    webRequest.Abort();
                }
            }
        }

        /// <summary> 
        /// http://stackoverflow.com/questions/2015407/how-to-create-a-webrequest-which-change-the-content-type-to-application-x-www-f 
        /// </summary> 
        /// <param name="aUrl"></param> 
        /// <param name="aFilePath"></param> 
        /// <returns></returns> 
        public static bool __PostGetString(string _aUrl, string _aBody, out string _oWebData, out string _oErrorMessage)
        {
            // Same form POST as __PostSaveAsFile, but the response text is returned in _oWebData.
            // On failure _oWebData is empty and the message holds the exception text.
            Stream os = null;
            HttpWebRequest webRequest = null;

            try
            {
                webRequest = (HttpWebRequest)HttpWebRequest.Create(_aUrl);
                byte[] byte1 = Encoding.ASCII.GetBytes(_aBody);
                webRequest.Method = "POST";
                webRequest.ContentType = "application/x-www-form-urlencoded";
                webRequest.ContentLength = byte1.Length;
                os = webRequest.GetRequestStream();
                os.Write(byte1, 0, byte1.Length);
                os.Close();
                using (HttpWebResponse webResponse = (HttpWebResponse)webRequest.GetResponse())
                {
                    StreamReader stResponsereader = new StreamReader(webResponse.GetResponseStream(), Encoding.UTF8);

                    _oErrorMessage = "";
                    _oWebData = stResponsereader.ReadToEnd();
                }

                return true;
            }
            catch (System.Exception exc)
            {
                _oWebData = "";
                _oErrorMessage = exc.Message;
                return false;
            }
            finally
            {
                if (os != null)
                {
                    os.Close();
                    os.Dispose();
                }

                if (webRequest != null)
                {
                    webRequest.Abort();
                }
            }
        }

        /// <summary>
        /// Saves only when the SOAP post succeeded, writing the response as UTF-8 through CUFile.
        /// </summary>
        public static bool __PostSoapSaveAsFile(string _aUrl, string _aBody, string _aFilePath, out string _oErrorMessage)
        {
            string sContent = "";
            if (__PostSoapGetString(_aUrl, _aBody, out sContent, out _oErrorMessage))
            {
                CUFile.__SaveUTF8FromString(_aFilePath, sContent);
                return true;
            }
            else return false;
        }

        public static bool __PostSoapGetString(string _aUrl, string _aBody, out string _oWebData, out string _oErrorMessage)
        {
            // Posts a SOAP 1.2 envelope such as the one built by CUSoap.__GetXmlStructure12. The
            // body is UTF-8 to match the declared charset, so non-ASCII text survives, unlike in
            // the ASCII form posts.
            Stream os = null;
            HttpWebRequest webRequest = null;

            try
            {
                webRequest = (HttpWebRequest)HttpWebRequest.Create(_aUrl);
                byte[] byte1 = Encoding.UTF8.GetBytes(_aBody);
                webRequest.Method = "POST";
                webRequest.ContentType = "application/soap+xml; charset=utf-8";
                webRequest.ContentLength = byte1.Length;
                os = webRequest.GetRequestStream();
                os.Write(byte1, 0, byte1.Length);
                os.Close();
                using (HttpWebResponse webResponse = (HttpWebResponse)webRequest.GetResponse())
                {
                    StreamReader stResponsereader = new StreamReader(webResponse.GetResponseStream(), Encoding.UTF8);

                    _oErrorMessage = "";
                    _oWebData = stResponsereader.ReadToEnd();
                }

                return true;
            }
            catch (System.Exception exc)
            {
                _oWebData = "";
                _oErrorMessage = exc.Message;
                return false;
            }
            finally
            {
                if (os != null)
                {
                    os.Close();
                    os.Dispose();
                }

                if (webRequest != null)
                {
                    webRequest.Abort();
                }
            }
        }
        /// <summary>
        /// Downloading content from website
        /// </summary>
        /// <param name="_aUrl"></param>
        /// <param name="_oErrorMessage"></param> 
        /// <returns>WebCall is Success</returns>
        public  static bool __Call(string _aUrl, out string _oErrorMessage)
        {

            // Only tests that the URL answers successfully. The page text is discarded, and any
            // failure detail from __GetAsString is replaced by "Cant read website".
            try
            {
                string sWebCall;
                CUWebPage ocuWebPage = new CUWebPage();

                if (ocuWebPage.__GetAsString(_aUrl, out sWebCall, out _oErrorMessage))
                {
                    return true;
                }
                else
                {
                    _oErrorMessage = "Cant read website";
                    return false;
                }

            }
            catch (System.Exception exc)
            {
                _oErrorMessage = "CUWebPage.__Call:" + Environment.NewLine + exc.Message;
                return false;
            }
            finally
            { }
        }  
    }// end of class
}
