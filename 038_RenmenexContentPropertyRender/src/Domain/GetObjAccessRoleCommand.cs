namespace Renmenex.ContentProperty.Render.Domain{public class GetObjAccessRoleCommand{public int ClientId { get; set; }public int ContactId { get; set; }public int ObjId { get; set; }}}
