/*
 * Carries table data for syncing, together with the class and table names. A separate result type
 * returns the publish documents to sync, with a success flag and a message.
 */
using System.Collections.Generic;

namespace Renmenex.ContentProperty.Domain.Dto
{
    public class SyncDto
    {
        public string FullClassName { get; set; }
        public string ClassName { get; set; }
        public string TableName { get; set; }
        public List<object> Data { get; set; }
    }

    /// <summary>
    /// Result of fetching publish documents to sync; IsSuccess keeps the bool default of false
    /// until it is set.
    /// </summary>
    public class GetPublishDocumentToSyncResult
    {
        public bool IsSuccess { get; set; }
        public string Message { get; set; }
        public List<PublishListDocumentDto> PublishListDocumentDtos { get; set; }
    }
}
