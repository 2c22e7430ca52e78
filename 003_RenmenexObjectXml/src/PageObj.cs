namespace Renmenex.ObjectXml
{
    /// <summary>
    /// ParsePageObj fills every member. It reads objName with a capital N, unlike the objname
    /// attribute that ObjExtension writes.
    /// </summary>
    public class PageObj
    {
        /// <summary>
        /// id
        /// </summary>
        public int obj_id { get; set; }
        /// <summary>
        /// objname
        /// </summary>
        public string ObjName { get; set; }
        /// <summary>
        /// parent_id
        /// </summary>
        public int parent_id { get; set; }
        /// <summary>
        /// type
        /// </summary>
        public int type { get; set; }
        /// <summary>
        /// status
        /// </summary>
        public int status { get; set; }
        /// <summary>
        /// level
        /// </summary>
        public int level { get; set; }
        /// <summary>
        /// obj_class_id
        /// </summary>
        public int obj_class_id { get; set; }
    }
}
