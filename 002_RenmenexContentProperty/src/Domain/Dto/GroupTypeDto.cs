/*
 * Group types, both as flat records and as trees that hold their login groups.
 */
namespace Renmenex.ContentProperty.Domain.Dto
{
    public class GroupTypeDto
    {
        public int Id { get; set; }
        public string GroupTypeName { get; set; }
        public bool Hierarchical { get; set; }
    }

    public class GroupTypeTree
    {
        public GroupTypeTree()
        {
            // Groups starts as an empty list and has a private setter, so callers fill this list
            // rather than replace it.
            Groups = new System.Collections.Generic.List<ContactLoginGroupTree>();
        }
        
        public int Id { get; set; }
        public string GroupTypeName { get; set; }
        public System.Collections.Generic.List<ContactLoginGroupTree> Groups { get; private set; }
    }
}
