/*
 * Carries one parent-to-child class link as filled by ObjectClass.GetObjectClassRelations.
 * ParentClassID is the class that did the loading, while ChildClassID, ClassName, Icon, Position
 * and Status come from the child class and the relation row.
 */
namespace Renmenex.CUManager
{
    public class ObjectClass_Relation
    {
        public ObjectClass_Relation()
        {

        }

        private int mParentClassID;
        private int mChildClassID;
        private int mPosition;
        private int mStatus;
        private string mClassName;
        private string mIcon;

        public int ParentClassID { get { return mParentClassID; } set { mParentClassID = value; } }
        public int ChildClassID { get { return mChildClassID; } set { mChildClassID = value; } }
        public int Position { get { return mPosition; } set { mPosition = value; } }
        public int Status { get { return mStatus; } set { mStatus = value; } }
        public string ClassName { get { return mClassName; } set { mClassName = value; } }
        public string Icon { get { return mIcon; } set { mIcon = value; } }
    }
}
