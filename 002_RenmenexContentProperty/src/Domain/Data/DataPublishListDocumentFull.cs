/*
 * Pairs a list of documents with a list of their language rows; both lists stay null until
 * assigned.
 */
using System.Collections.Generic;

namespace Renmenex.ContentProperty.Domain.Data
{
    /// <summary>Liste der Dokumente mit zug. Übersetzungen</summary>
    public class DataPublishListDocumentFull
    {
        public List<DataPublishListDocument> Documents { get; set; }
        public List<DataPublishListDocumentLang> Langs { get; set; }
    }
}
