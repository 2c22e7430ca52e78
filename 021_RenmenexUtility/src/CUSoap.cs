namespace Renmenex.Utility
{
    /// <summary>
    /// Summary for CUSoap
    /// </summary>
    public class CUSoap
    {

        /// <summary>
        /// return simple SOAP message with header from Web.Config CUWebService settings
        /// </summary>
        /// <returns></returns>
        public static string __GetXmlStructure12()
        {
            return "<soap12:Envelope xmlns:xsi=\"http://www.w3.org/2001/XMLSchema-instance\" xmlns:xsd=\"http://www.w3.org/2001/XMLSchema\" xmlns:soap12=\"http://www.w3.org/2003/05/soap-envelope\"><soap12:Header><WebServiceSoapHeader xmlns=\"http://www.renmenex.net/\"><Username>YOUR_USERNAME</Username><Password>YOUR_PASSWORD</Password></WebServiceSoapHeader></soap12:Header><soap12:Body></soap12:Body></soap12:Envelope>";


        }
    }
}
