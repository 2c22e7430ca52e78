/*
 * Defines a flat group record that carries its own id and its parent's id, and a tree node type
 * that holds a parent id and a list of child nodes.
 */
using System.Collections.Generic;

namespace Renmenex.ContentProperty.Domain.Dto
{
    public class ContactLoginGroupDto
    {
        public int OrderNo { get; set; }
        public int ContBaseContactLoginGroupIdParent { get; set; }
        public int ContBaseContactLoginGroupId { get; set; }
        public string GroupName { get; set; }
        public int ObjIdWeb { get; set; }
        public bool Active { get; set; }
        public bool IsPublic { get; set; }
        public bool IsOwner { get; set; }
        public int GroupTypeId { get; set; }
        public string GroupTypeName { get; set; }
    }

    public class ContactLoginGroupTree
    {
        /// <summary>
        /// Creates the list up front, so children can be added without a null check.
        /// </summary>
        public ContactLoginGroupTree()
        {
            Children = new List<ContactLoginGroupTree>();
        }
        public int ParentId { get; set; }
        public int Id { get; set; }
        public string Value { get; set; }
        public string Label { get; set; }
        /// <summary>
        /// The private setter lets callers change the list's items but not replace the list itself.
        /// </summary>
        public List<ContactLoginGroupTree> Children { get; private set; }
    }
}
