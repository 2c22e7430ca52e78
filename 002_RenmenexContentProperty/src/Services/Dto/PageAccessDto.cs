/*
 * Groups publish-list pages with their access records and access rights, so they can be passed as
 * one object.
 */
using Renmenex.ContentProperty.Domain.Data;
using System.Collections.Generic;

namespace Renmenex.ContentProperty.Services.Dto
{
    public class PageAccessDto
    {
        public List<DataPublishListPage> Pages { get; set; }
        public List<DataObjAccess> Accesses { get; set; }
        public List<DataObjAccessRights> AccessRights { get; set; }
    }
}
