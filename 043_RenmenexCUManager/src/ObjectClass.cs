/*
 * Loads four lists for one class ID from the database at ConnectionString: the properties assigned
 * to the class, the properties not assigned to it, its child-class relations, and the classes that
 * could still become children. ClassID and ConnectionString must be set before Load, which runs
 * one or both pairs of queries. Each Get method builds a fresh list, so a reload replaces earlier
 * results instead of appending to them. Both "unused" lists start with a placeholder whose ID is
 * -1 and whose name is empty.
 */
using System.Collections.Generic;
using System.Web;
using System.Security.Principal;

using System.Data;
using System.Data.SqlClient;

namespace Renmenex.CUManager
{
    public class ObjectClass
    {
        /// <summary>
        /// Used by every query. Unlike the DB helpers, the caller supplies it, so an instance can
        /// read from a catalog of its choosing.
        /// </summary>
        private string mConstr;

        /// <summary>
        /// Null until Load runs with LoadProperties or LoadAll. A reload assigns a new list, so
        /// callers holding the old reference keep seeing the old entries.
        /// </summary>
        private List<Property> mProperties;
        private List<Property> mUnusedProperties;
        
        /// <summary>
        /// Null until Load runs with LoadRelations or LoadAll.
        /// </summary>
        private List<ObjectClass_Relation> mObjectClassRelations;
        /// <summary>
        /// Holds bare ObjectClass instances that carry only ClassID and ClassName; their connection
        /// string and lists stay unset.
        /// </summary>
        private List<ObjectClass> mUnusedObjectClasses;

        private string mClassname;
        private string mIconname;
        private int mClassID;

        public string ConnectionString { get { return mConstr; } set { mConstr = value; } }
        
        public int ClassID { get { return mClassID; } set { mClassID = value; } }

        public string ClassName { get { return mClassname; } set { mClassname = value; } }
        public string IconName { get { return mIconname; } set { mIconname = value; } }

        public List<Property> Properties { get { return mProperties; } }
        public List<Property> UnusedProperties { get { return mUnusedProperties; } }

        public List<ObjectClass_Relation> ObjectClassRelations { get { return mObjectClassRelations; } }
        public List<ObjectClass> UnusedObjectClasses { get { return mUnusedObjectClasses; } }

        




        public enum LoadCommandType
        { 
            LoadAll,
            LoadProperties,
            LoadRelations
        }

        /// <summary>
        /// LoadAll runs both branches, loading properties and relations.
        /// </summary>
        public void Load(LoadCommandType CommandType)
        {
            if (CommandType == LoadCommandType.LoadProperties || CommandType == LoadCommandType.LoadAll) 
            {
                GetProperties();
                GetUnusedProperties();
                // For LoadProperties this return ends the call before the relations branch;
                // LoadAll falls through and loads the relations as well.
                if (CommandType != LoadCommandType.LoadAll) return; 
            }

            if (CommandType == LoadCommandType.LoadRelations || CommandType == LoadCommandType.LoadAll) 
            {
                GetObjectClassRelations();
                GetUnusedObjectClassRelations();
                return;
            }
        }

        private void GetProperties()
        {
            // Replaced on every call, so entries from an earlier load are dropped.
            mProperties = new List<Property>();

            // Joins the class's property assignments to the property definitions to get each name.
            // Ordering by position and then by property ID keeps rows with equal positions in a
            // fixed order.
            string SQLString =
@"
SELECT     dbo.OBJ_PROP_FIELD.propertyname, dbo.OBJ_CLASS_PROP_FIELD.obj_class_prop_field, dbo.OBJ_CLASS_PROP_FIELD.obj_class_id, 
                      dbo.OBJ_CLASS_PROP_FIELD.obj_prop_field_id, dbo.OBJ_CLASS_PROP_FIELD.inheritance_mode, dbo.OBJ_CLASS_PROP_FIELD.lang_type, 
                      dbo.OBJ_CLASS_PROP_FIELD.position
FROM         dbo.OBJ_CLASS_PROP_FIELD INNER JOIN
                      dbo.OBJ_PROP_FIELD ON dbo.OBJ_CLASS_PROP_FIELD.obj_prop_field_id = dbo.OBJ_PROP_FIELD.obj_prop_field_id
WHERE     (dbo.OBJ_CLASS_PROP_FIELD.obj_class_id = @obj_class_id)
ORDER BY position, dbo.OBJ_PROP_FIELD.obj_prop_field_id";

            SqlParameter[] p = new SqlParameter[1];
            p[0] = new SqlParameter("@obj_class_id", SqlDbType.Int);
            // The class being loaded. It is 0 if ClassID was never set, and then only rows stored
            // with ID 0 match.
            p[0].Value = this.ClassID;
            using (SqlDataReader DataReader = SQLHelper.ExecuteReader(this.ConnectionString, SQLString, p))
            {
                while (DataReader.Read())
                {
                    Property Entry = new Property();
                    Entry.ClassPropertyID = DB.ToInt32(DataReader["obj_class_prop_field"]);
                    Entry.PropertyID = DB.ToInt32(DataReader["obj_prop_field_id"]);
                    Entry.PropertyName = DB.ToString(DataReader["propertyname"]);
                    Entry.InheritanceMode = DB.ToInt32(DataReader["inheritance_mode"]);
                    Entry.LanguageType = DB.ToInt32(DataReader["lang_type"]);
                    Entry.Position = DB.ToInt32(DataReader["position"]);
                    // Adds through the Properties getter, which returns the list created at the
                    // top of this method.
                    Properties.Add(Entry);
                }
            }
        }

        private void GetUnusedProperties()
        {
            mUnusedProperties = new List<Property>();

            // Selects the properties whose ID does not appear among this class's assignments, i.e.
            // the ones that could still be assigned, sorted by name.
            string SQLString =
@"
SELECT     TOP (100) PERCENT obj_prop_field_id, propertyname
FROM       dbo.OBJ_PROP_FIELD
WHERE     (obj_prop_field_id NOT IN
          (SELECT obj_prop_field_id
           FROM   dbo.OBJ_CLASS_PROP_FIELD
           WHERE  (obj_class_id = @obj_class_id)))
ORDER BY   propertyname";

            SqlParameter[] p = new SqlParameter[1];
            p[0] = new SqlParameter("@obj_class_id", SqlDbType.Int);
            p[0].Value = this.ClassID;
            using (SqlDataReader DataReader = SQLHelper.ExecuteReader(this.ConnectionString, SQLString, p))
            {
                // The placeholder is inserted before any database row, so index 0 always holds
                // this entry with ID -1 and an empty name, even when every property is already
                // assigned.
                Property Entry = new Property();
                Entry.PropertyID = -1;
                Entry.PropertyName = "";
                UnusedProperties.Add(Entry);

                while (DataReader.Read())
                {
                    Property Entry2 = new Property();
                    Entry2.PropertyID = DB.ToInt32(DataReader["obj_prop_field_id"]);
                    Entry2.PropertyName = DB.ToString(DataReader["propertyname"]);
                    UnusedProperties.Add(Entry2);
                }
            }
        }

        private void GetObjectClassRelations()
        {
            mObjectClassRelations = new List<ObjectClass_Relation>();

            // OBJ_CLASS is joined twice: once as the parent, filtered by the parameter, and once
            // as the child under the alias OBJ_CLASS_1. That is why classname and icon describe
            // the child class.
            string SQLString =
@"
SELECT     dbo.OBJ_CLASS.obj_class_id, dbo.CLASS_RELATION.child_class_id, OBJ_CLASS_1.classname, OBJ_CLASS_1.icon, dbo.CLASS_RELATION.pos, 
                      dbo.CLASS_RELATION.status
FROM         dbo.OBJ_CLASS INNER JOIN
                      dbo.CLASS_RELATION ON dbo.OBJ_CLASS.obj_class_id = dbo.CLASS_RELATION.parent_class_id INNER JOIN
                      dbo.OBJ_CLASS AS OBJ_CLASS_1 ON dbo.CLASS_RELATION.child_class_id = OBJ_CLASS_1.obj_class_id
WHERE     (dbo.OBJ_CLASS.obj_class_id = @obj_class_id)
ORDER BY pos, child_class_id";

            SqlParameter[] p = new SqlParameter[1];
            p[0] = new SqlParameter("obj_class_id", SqlDbType.Int);
            p[0].Value = this.ClassID;
            using (SqlDataReader DataReader = SQLHelper.ExecuteReader(this.ConnectionString, SQLString, p))
            {
                while (DataReader.Read())
                {
                    ObjectClass_Relation Entry = new ObjectClass_Relation();
                    // Taken from this object rather than from the reader, because the WHERE clause
                    // already fixes the parent to ClassID.
                    Entry.ParentClassID = this.ClassID;
                    Entry.ChildClassID = DB.ToInt32(DataReader["child_class_id"]);
                    Entry.ClassName = DB.ToString(DataReader["classname"]);
                    Entry.Icon = DB.ToString(DataReader["icon"]);
                    Entry.Position = DB.ToInt32(DataReader["pos"]);
                    // Position and status are stored as read; DBNull becomes 0 through DB.ToInt32.
                    Entry.Status = DB.ToInt32(DataReader["status"]);
                    ObjectClassRelations.Add(Entry);
                }
            }
        }


        private void GetUnusedObjectClassRelations()
        {
            mUnusedObjectClasses = new List<ObjectClass>();

            // The inner query drops classes already linked as children of this class, and the
            // outer WHERE drops the class itself, so a class is never offered as its own child.
            // The outer ORDER BY classname decides the final order.
            string SQLString =
@"
SELECT     obj_class_id, classname FROM
(
    SELECT     TOP (100) PERCENT obj_class_id, classname
    FROM       dbo.OBJ_CLASS
    WHERE     (obj_class_id NOT IN
              (SELECT child_class_id
               FROM   dbo.CLASS_RELATION
               WHERE (parent_class_id = @parent_class_id)))
    ORDER BY   classname
) AS derivedrelationtbl

WHERE    (obj_class_id <> @parent_class_id)
ORDER BY  classname";

            SqlParameter[] p = new SqlParameter[1];
            p[0] = new SqlParameter("@parent_class_id", SqlDbType.Int);
            p[0].Value = this.ClassID;
            using (SqlDataReader DataReader = SQLHelper.ExecuteReader(this.ConnectionString, SQLString, p))
            {
                // Same placeholder convention as for the unused properties: ID -1, an empty name,
                // and always first.
                ObjectClass Entry = new ObjectClass();
                Entry.ClassID = -1;
                Entry.ClassName = "";
                mUnusedObjectClasses.Add(Entry);

                while (DataReader.Read())
                {
                    ObjectClass Entry2 = new ObjectClass();
                    Entry2.ClassID = DB.ToInt32(DataReader["obj_class_id"]);
                    Entry2.ClassName = DB.ToString(DataReader["classname"]);
                    mUnusedObjectClasses.Add(Entry2);
                }
            }
        }
    }
}
