/*
 * Repeater for specifications that hides items with an empty value and, when SpecificationType is
 * set, hides items whose type id is not in that pipe-delimited list.
 */
using System;

namespace Renmenex.ProductControls
{
    using System.Web.UI.WebControls;

    using Renmenex.ProductManagement.Core;

    public class CUProductSpecifications : Repeater
    {
        /// <summary>
        /// Example: "|2|4|" keeps types 2 and 4; an empty value keeps every type that has a value.
        /// </summary>
        public string SpecificationType;

        protected override void OnItemDataBound(RepeaterItemEventArgs e)
        {
            base.OnItemDataBound(e);
            // Exceptions during item binding are swallowed.
            try
            {
                if (e.Item.ItemType != ListItemType.AlternatingItem && e.Item.ItemType != ListItemType.Item) return;
                var data = e.Item.DataItem as Specification;
                if (data == null) return;
                if (string.IsNullOrEmpty(data.Value))
                {
                    e.Item.Visible = false;
                    return;
                }
                var filterCompare = string.Format("|{0}|", data.SpecificationTypeId);
                if (!string.IsNullOrEmpty(SpecificationType) && !SpecificationType.Contains(filterCompare))
                {
                    e.Item.Visible = false;
                }
            }
            catch (Exception)
            {
            }
        }
    }
}
