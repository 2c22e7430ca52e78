namespace Renmenex.ContentProperty.Render.Domain{public class ObjAccessRoleDto{public int ObjId { get; set; }public bool ToView { get; set; }public bool ToConfirm { get; set; }}}
