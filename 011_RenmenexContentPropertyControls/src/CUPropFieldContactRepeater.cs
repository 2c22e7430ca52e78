/*
 * A repeater over contacts whose items are the author contacts of the resolved content properties,
 * sorted and capped by SortExpressions and MaxItem.
 */
using System.Collections.Generic;
using Renmenex.ContentProperty.Render.Domain;
using FieldKeyType = Renmenex.ContentProperty.Render.Domain.FieldKey;

namespace Renmenex.ContentProperty.Controls {
    public class CUPropFieldContactRepeater : BaseRepeaterControl<Contact> {
        public override List<Contact> GetDataSource() {
            var p = ContentProperties;
            if (!string.IsNullOrEmpty(FieldKey) && p != null) {
                var fieldKey = (FieldKeyType)System.Enum.Parse(typeof(FieldKeyType), FieldKey.ToLower(), true);
                switch (fieldKey) {
                    // Origin keys fall through to an empty list, as does any other key. An unknown
                    // key makes Enum.Parse throw.
                    case FieldKeyType.Origin:
                    case FieldKeyType.OriginPending:
                        break;
                    case FieldKeyType.AuthorContact:
                        return SortAndTakeItems(p.AuthorContacts, SortExpressions, MaxItem);
                }
            }

            return new List<Contact>();
        }
    }
}
