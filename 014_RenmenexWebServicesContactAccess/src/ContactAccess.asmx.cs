using System.Web;
using System.Web.Services;
using System.Web.Services.Protocols;
using Renmenex.ContentUpdate;

namespace Renmenex.WebServices.ContactAccess
{
    /// <summary>
    /// ZugriffsService für Contacts
    /// </summary>
    [WebService(Namespace = "http://www.webservices.example/")]
    [WebServiceBinding(ConformsTo = WsiProfiles.BasicProfile1_1)]
    [System.ComponentModel.ToolboxItem(false)]
    public class ContactAccessService : System.Web.Services.WebService
    {
        /// <summary>
        /// Prüft zu einem Kontakt, ob dieser berechtigt ist in einem Objekt zu schreiben 
        /// (bezieht sich nur auf die Funktion "schreiben" der Berechtigung)
        /// Eine vorhandene Berechtigung wird auf "schreiben" aktualisiert
        /// </summary>
        /// <param name="apiKey">APIKey / ASPSESSION id</param>
        /// <param name="contactId">die contactId</param>
        /// <param name="objId">der Zugriff auf die ID</param>
        [WebMethod(EnableSession = true)]
        public void UpdateObjAccess(string apiKey, int contactId, int objId)
        {
            // This method does no checks of its own; authorisation and validation of the key or
            // session id, contact and object all happen in UtilContactAccess. EnableSession on the
            // attribute makes the ASP.NET session state available during this call.
            UtilContactAccess.UpdateObjAccess(apiKey, contactId, objId);
        }
        /// <summary>
        /// Prüft zu einem Kontakt, ob dieser berechtigt ist in einem Objekt zu schreiben 
        /// (bezieht sich nur auf die Funktion "schreiben" der Berechtigung)
        /// Eine vorhandene Berechtigung wird auf "schreiben" aktualisiert
        /// </summary>
        /// <param name="apiKey">APIKey / ASPSESSION id</param>
        /// <param name="username">der Username des Kontaktes</param>
        /// <param name="objId">der Zugriff auf die ID</param>
        [WebMethod(EnableSession = true)]
        public void UpdateObjAccessByUsername(string apiKey, string username, int objId)
        {
            // The [WebMethod] attribute makes ASMX publish this method, so SOAP and HTTP
            // clients can call it. It resolves to the UpdateObjAccess overload that takes a
            // string username, not an int id.
            UtilContactAccess.UpdateObjAccess(apiKey, username, objId);
        }
    
    }
}
