/*
 * Maps an object's class id to the name of the view that renders it; Obj.GetView reads this table
 * and also picks key 700 for container sets that contain images.
 */
using System.Collections.Generic;

namespace Renmenex.ObjectXml
{
    public class Common
    {
        public static Dictionary<int, string> FieldViews = new Dictionary<int, string>
        {
            {5,"_Text"},
            {6,"_Image"},
            {9,"_File"},
            {12,"_Link"},
            {7,"../ObjectSet/_ObjectSet"},
            {700,"../ObjectSet/_ObjectSetImage"},
            {14,"_Datetime"},
            {95,"_PageContentList"},
        };
    }
}
