/*
 * Carries a client id, contact id and object id for an access-rights check, with a list of Right
 * values that starts out null.
 */
using Renmenex.ContentProperty.Domain.Code;
using System.Collections.Generic;

namespace Renmenex.ContentProperty.Domain.Dto
{
    public class CheckObjAcessRightCommand
    {
        public int ClientId { get; set; }
        public int ContactId { get; set; }
        public int ObjId { get; set; }
        public List<Right> RightIds{ get; set; }
    }
}
