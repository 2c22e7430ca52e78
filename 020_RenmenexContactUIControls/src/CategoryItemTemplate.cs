/*
 * Builds each DataList entry for a category and topic list as plain table markup. The header opens
 * a table, each item or alternating item becomes one row holding hidden ids, the names and a
 * checkbox, and the footer closes the table. Item rows are filled during data binding by reading
 * fields of the bound item by name.
 */
namespace Renmenex.Contact.UI.Controls
{
	using System;
	using System.Web;
	using System.Web.UI;
	using System.Web.UI.WebControls;

	public class CategoryItemTemplate : ITemplate
	{
		
		/// <summary>
		/// Set at construction; it decides which markup InstantiateIn emits.
		/// </summary>
		ListItemType templateType;

		/// <summary>
		/// These IDs both name the controls and find them again while binding. They only need to be
		/// unique within one item, since each DataListItem is its own naming container.
		/// </summary>
		const string hfCategoryIdentifier = "hfCategoryId";
		const string hfTopicIdentifier = "hfTopicId";
        const string hfLanguageIdentifier = "hfLanguageId";
        const string lblCategoryNameIdentifier = "lblCategoryName";
        const string lblTopicNameIdentifier = "lblTopicName";
        const string lblLanguageNameIdentifier = "lblLanguageName";
        const string checkboxToUseIdentifier = "chechboxToUse";
		
		public CategoryItemTemplate(ListItemType type)
		{
			templateType = type;
		}

        public void InstantiateIn(System.Web.UI.Control container)
        {
            PlaceHolder placeHolder = new PlaceHolder();

            HiddenField hfCategoryId = new HiddenField();
            HiddenField hfTopicId = new HiddenField();
            HiddenField hfLanguageId = new HiddenField();
            Label lblCategoryName = new Label();
            Label lblTopicName = new Label();
            Label lblLanguageName = new Label();
            CheckBox checkboxToUse = new CheckBox();

            hfCategoryId.ID = hfCategoryIdentifier;
			hfTopicId.ID = hfTopicIdentifier;
            hfLanguageId.ID = hfLanguageIdentifier;
            lblCategoryName.ID = lblCategoryNameIdentifier;
            lblTopicName.ID = lblTopicNameIdentifier;
            lblLanguageName.ID = lblLanguageNameIdentifier;
            checkboxToUse.ID = checkboxToUseIdentifier;

            // Any other item type adds only an empty placeholder.
            switch (templateType)
            {


                case ListItemType.Header:
                    placeHolder.Controls.Add(new LiteralControl("<table border=\"0\">"));
                    break;

                case ListItemType.Item:
                case ListItemType.AlternatingItem:

                    placeHolder.Controls.Add(hfCategoryId);
					placeHolder.Controls.Add(hfTopicId);
                    placeHolder.Controls.Add(new LiteralControl("<tr><td>"));
                    placeHolder.Controls.Add(lblCategoryName);
                    placeHolder.Controls.Add(lblTopicName);
                    placeHolder.Controls.Add(checkboxToUse);
                    placeHolder.Controls.Add(new LiteralControl("</td></tr>"));

                    //Define event handlers for custom controls defined above
                    placeHolder.DataBinding += new EventHandler(Item_DataBinding);

                    break;

                case ListItemType.Footer:
                    placeHolder.Controls.Add(new LiteralControl("</table>"));
                    break;
            }

            container.Controls.Add(placeHolder);

        }

        /// <summary>
        /// Runs when an item's placeholder is data bound. The placeholder's naming container is
        /// cast to DataListItem, so this template works only inside a DataList. The bound item must
        /// expose CategoryId, TopicId, Category, Topic, CategoryTitle and Checked.
        /// </summary>
        private static void Item_DataBinding(Object sender, EventArgs e)
        {
            PlaceHolder placeHolder = (PlaceHolder)sender;

			HiddenField hfCategoryId = (HiddenField)placeHolder.FindControl(hfCategoryIdentifier);
			HiddenField hfTopicId = (HiddenField)placeHolder.FindControl(hfTopicIdentifier);
            HiddenField hfLanguageId = (HiddenField)placeHolder.FindControl(hfLanguageIdentifier);
            Label lblCategoryName = (Label)placeHolder.FindControl(lblCategoryNameIdentifier);
            Label lblTopicName = (Label)placeHolder.FindControl(lblTopicNameIdentifier);
            Label lblLanguageName = (Label)placeHolder.FindControl(lblLanguageNameIdentifier);
            CheckBox checkboxToUse = (CheckBox)placeHolder.FindControl(checkboxToUseIdentifier);

            DataListItem currentListItem = (DataListItem)placeHolder.NamingContainer;

            var categoryId = (int?) DataBinder.Eval(currentListItem.DataItem, "CategoryId");
            var topicId = (int?) DataBinder.Eval(currentListItem.DataItem, "TopicId");
            var categoryName = (string) DataBinder.Eval(currentListItem.DataItem, "Category");
            var topicName = (string) DataBinder.Eval(currentListItem.DataItem, "Topic");   
            // Rows flagged as category titles get no checkbox.
            var showCheckbox = !((bool)DataBinder.Eval(currentListItem.DataItem, "CategoryTitle"));
            var checkedValue = ((bool)DataBinder.Eval(currentListItem.DataItem, "Checked"));

            hfCategoryId.Value = categoryId.ToString();
			hfTopicId.Value = topicId.ToString();
            lblCategoryName.Text = categoryName;
            lblTopicName.Text = topicName;
            checkboxToUse.Visible = showCheckbox;
            checkboxToUse.Checked = checkedValue;

            // Only one name is shown: the topic name when present, otherwise the category name.
            if (string.IsNullOrEmpty(lblTopicName.Text))
            {
                lblTopicName.Visible = false;
            }
            else
            {
                lblCategoryName.Visible = false;
            }

        }
	}
}
