/*
 * Carries one field's value in typed slots: a string, an int, a bool, a nullable date and a list
 * of content entries. StructureId, FieldType and FieldKey identify the field.
 */
using System;
using System.Collections.Generic;
using Renmenex.ContentProperty.Domain.Code;

namespace Renmenex.ContentProperty.Domain.Dto
{
    public class FieldDto
    {
        public int StructureId { get; set; }

        public FieldType FieldType { get; set; }

        public FieldKey FieldKey { get; set; }

        public string StringValue { get; set; }

        public int IntValue { get; set; }

        public bool BooleanValue { get; set; }

        public DateTime? DateTimeValue { get; set; }

        public List<ContentTypeDto> Contents { get; set; }
    }
}
