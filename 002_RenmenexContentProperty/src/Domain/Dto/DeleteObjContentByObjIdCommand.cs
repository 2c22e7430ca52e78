/*
 * Names the client, the contact and the content object ids to delete.
 */
using System.Collections.Generic;

namespace Renmenex.ContentProperty.Domain.Dto
{
    public class DeleteObjContentByObjIdCommand
    {
        public int ClientId { get; set; }
        public List<int> ObjIds { get; set; }
        public int ContactId { get; set; }
    }
}
