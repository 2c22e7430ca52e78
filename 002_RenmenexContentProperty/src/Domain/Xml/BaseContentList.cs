/*
 * Holds an XML-serializable list of content items, each pairing one content object with its
 * per-language entries. New items get an id one below the smallest id already present.
 */
using Renmenex.ContentProperty.Domain.Base;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;

namespace Renmenex.ContentProperty.Domain.Xml
{
    [Serializable]
    [XmlRoot("BaseContents")]
    [XmlType("BaseContentList")]
    public class BaseContentList<TC, TL> where TC : class, new()
        where TL : class
    {
        public BaseContentList()
        {
            Contents = new List<BaseContent<TC, TL>>();
        }

        public int NextContentId
        {
            get
            {
                // The new id comes from the current minimum. An empty list gives -1, and a minimum
                // of 0 also gives -1 rather than a second 0. Ids {5, 2} give 1 and {-2} gives -3.
                if (!Contents.Any()) return -1;
                int minVal = Contents.Min(c => c.Id);
                return (minVal == 0) ? -1 : minVal - 1;
            }
        }

        [XmlElement("BaseContent")]
        public List<BaseContent<TC, TL>> Contents { get; set; }

        public BaseContent<TC, TL> AddEmptyBaseContent()
        {
            // The new() constraint on TC supplies a blank content object, and the empty language
            // list lets callers fill the item in straight away. The item is appended before it is
            // returned.
            BaseContent<TC, TL> emptyBaseContent = new BaseContent<TC, TL>();
            emptyBaseContent.Id = NextContentId;
            emptyBaseContent.Content = new TC();
            emptyBaseContent.ContentLanguages = new List<TL>();
            Contents.Add(emptyBaseContent);
            return emptyBaseContent;
        }
    }

    [XmlType(AnonymousType = true)]
    public class BaseContent
        <TC, TL>
        where TC : class
        where TL : class
    {
        // xml id
        [XmlAttribute]
        public int Id { get; set; }
        public TC Content { get; set; }

        /// <summary>
        /// Null entries are left out of the written XML instead of being emitted as nil elements.
        /// </summary>
        [XmlArrayItem("ContentLanguage", IsNullable = false)]
        public List<TL> ContentLanguages { get; set; }
    }
}
