/*
 * Wraps a list of DataObjUserAccess rows for transfer as one object.
 */
using System.Collections.Generic;
using Renmenex.ContentProperty.Domain.Data;

namespace Renmenex.ContentProperty.Domain.Dto
{
    public class DataObjUserAccessDto
    {
        public List<DataObjUserAccess> ObjUserAccess { get; set; }
    }
}
