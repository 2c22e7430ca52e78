/*
 * Repeater for product configurations that hides items whose ConfigurationId is not listed in
 * Filter and binds each shown item's Details to a nested repeater with id configValue.
 */
using System;

namespace Renmenex.ProductControls
{
    using System.Web.UI.WebControls;

    using Renmenex.ProductManagement.Core.Models;

    public class CUProductConfiguration : Repeater
    {
        /// <summary>
        /// Pipe-delimited id list such as "|3|7|": ConfigurationId 7 forms "|7|", which is
        /// contained, so it shows, while 5 is hidden. An empty filter shows all items.
        /// </summary>
        public string Filter;

        protected override void OnItemDataBound(RepeaterItemEventArgs e)
        {
            base.OnItemDataBound(e);
            // Any exception during item binding is swallowed, leaving the item as far as it was
            // bound.
            try
            {
                if (e.Item.ItemType != ListItemType.AlternatingItem && e.Item.ItemType != ListItemType.Item) return;
                var data = e.Item.DataItem as ProductConfiguration;
                if (data == null) return;
                var filterCompare = string.Format("|{0}|", data.ConfigurationId);
                if (!string.IsNullOrEmpty(Filter) && !Filter.Contains(filterCompare))
                {
                    e.Item.Visible = false;
                    return;
                }

                var configValue = e.Item.FindControl("configValue") as Repeater;
                if (configValue != null && data != null)
                {
                    configValue.DataSource = data.Details;
                    configValue.DataBind();
                }
            }
            catch (Exception)
            {
            }
        }
    }
}
