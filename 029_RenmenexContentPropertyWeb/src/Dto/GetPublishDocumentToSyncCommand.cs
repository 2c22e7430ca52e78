/*
 * Holds a client id and a text field of document object ids.
 */
namespace Renmenex.ContentProperty.Web.Dto
{
    public class GetPublishDocumentToSyncCommand
    {
        public int ClientId { get; set; }

        public string ObjIdDocuments { get; set; }
    }
}
