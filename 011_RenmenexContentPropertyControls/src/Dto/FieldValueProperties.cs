/*
 * Wraps a list of field values and gives two views of it: the distinct field keys present, and the
 * values for one key. A null or empty list gives empty results from both.
 */
using Renmenex.ContentProperty.Render.Domain;
using System.Collections.Generic;
using System.Linq;

namespace Renmenex.ContentProperty.Controls.Dto
{
    public class FieldValueProperties
    {
        private readonly List<FieldValue> _propertiesSource;

        /// <summary>
        /// The list is kept by reference, so later changes by the caller show up in both views.
        /// </summary>
        public FieldValueProperties(List<FieldValue> values)
        {
            _propertiesSource = values;
        }

        public List<FieldValue> PropertiesSource
        {
            get { return _propertiesSource; }
        }

        public List<FieldKey> FieldKeys
        {
            // Duplicates collapse, e.g. values keyed A, B, A give the keys A and B.
            get { return PropertiesSource != null && PropertiesSource.Any() ? PropertiesSource.Select(fv => fv.FieldKey).Distinct().ToList() : new List<FieldKey>(); }
        }

        public List<FieldValue> GetFieldValues(FieldKey key)
        {
            return PropertiesSource != null && PropertiesSource.Any() ? PropertiesSource.Where(fv => fv.FieldKey == key).ToList() : new List<FieldValue>();
        }
    }
}
