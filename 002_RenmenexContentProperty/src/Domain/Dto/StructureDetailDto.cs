/*
 * Names one detail under a structure, with its field type, key and optional role.
 */
using Renmenex.ContentProperty.Domain.Code;

namespace Renmenex.ContentProperty.Domain.Dto
{
    public class StructureDetailDto
    {
        public int StructureId { get; set; }

        public int DetailId { get; set; }

        public FieldType FieldType { get; set; }

        public FieldKey FieldKey { get; set; }

        public LoginRole? Role { get; set; }
    }
}
