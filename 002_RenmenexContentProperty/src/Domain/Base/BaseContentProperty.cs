/*
 * A plain data holder with no table, column or key attributes. Its int and bool properties are
 * non-nullable, so unset values read as 0 and false.
 */
namespace Renmenex.ContentProperty.Domain.Base
{
    public class BaseContentProperty
    {
        public int Id { get; set; }

        public int ObjIdWeb { get; set; }

        public bool Active { get; set; }

        public bool IsPublic { get; set; }

        public string ContentValue { get; set; }

        public bool IsOwner { get; set; }
    }
}
