/*
 * Builds entries for flattened category, topic and language rows as a nested HTML list. The header
 * opens a div and ul. Each item becomes one li with a level-classed div holding a title label and
 * checkbox, followed by hidden ids, and the footer closes the list. During data binding each item
 * reads its values from the bound row by name, so indentation comes from a Level CSS class rather
 * than from nested markup.
 */
namespace Renmenex.Contact.UI.Controls
{
	using System;
	using System.Web;
	using System.Web.UI;
	using System.Web.UI.WebControls;
    using System.Web.UI.HtmlControls;

    /// <summary>
    /// ItemTemplate Factory. Used for simplifying the creation of a CategoryTopicLanguageListItem
    /// This Template will generate a user-control representing a CategoryTopicLanguage. This API is used by the DataList control.
    /// </summary>
    public class CategoryTopicLanguageListItemTemplate : ITemplate
	{
        /// <summary>
        /// These identifiers are public, so code outside the template can look up the hidden ids
        /// and the checkbox by ID inside each item.
        /// </summary>
        public static string hfCatTopIdentifier = "hfCategoryTopicId";
		public static string hfCategoryIdentifier = "hfCategoryId";
		public static string hfTopicIdentifier = "hfTopicId";
        public static string hfLanguageIdentifier = "hfLanguageId";
        static string lblTitleIdentifier = "lblTitle";
        public static string checkboxToUseIdentifier = "checkboxToUse";
        static string divControlIdentifier = "divControl";

		/// <summary>
		/// Decides which markup InstantiateIn emits.
		/// </summary>
		ListItemType templateType;

        //If ReadOnly is true, the checkboxes will be there, but DISABLED (not just hidden).
        bool ReadOnly;
		
		public CategoryTopicLanguageListItemTemplate(ListItemType type, bool readOnly = false)
		{
			templateType = type;
            ReadOnly = readOnly;
        }

        public void InstantiateIn(System.Web.UI.Control container)
        {
            PlaceHolder placeHolder = new PlaceHolder();

            //Add all controls to the placeholder, as simple as possible. Enable/Disable accordingly.
            switch (templateType)
            {
                case ListItemType.Header:
                    placeHolder.Controls.Add(new LiteralControl("<div class='CatTopLangItems'> <ul>"));
                    break;

                case ListItemType.Item:
                case ListItemType.AlternatingItem:
                    {
                        var hfCatTop = new HiddenField();
                        var hfCategory = new HiddenField();
                        var hfTopic = new HiddenField();
                        var hfLanguage = new HiddenField();
                        var lblTitle = new Label();
                        var checkboxToUse = new CheckBox();

                        //If checkbox is readonly, simply disable it!
                        if (ReadOnly)
                        { checkboxToUse.Enabled = false; }
                        else
                        { checkboxToUse.EnableViewState = true; }

                        // The div wraps the label and checkbox so that binding can give it the
                        // level class.
                        HtmlGenericControl divControl = new HtmlGenericControl("div");

                        hfCatTop.ID = hfCatTopIdentifier;
                        hfCategory.ID = hfCategoryIdentifier;
						hfTopic.ID = hfTopicIdentifier;
                        hfLanguage.ID = hfLanguageIdentifier;
                        lblTitle.ID = lblTitleIdentifier;
                        checkboxToUse.ID = checkboxToUseIdentifier;
                        divControl.ID = divControlIdentifier;

                        placeHolder.Controls.Add(new LiteralControl("<li>"));
                        divControl.Controls.Add(lblTitle);
                        divControl.Controls.Add(checkboxToUse);
                        placeHolder.Controls.Add(divControl);
                        placeHolder.Controls.Add(hfCatTop);
                        placeHolder.Controls.Add(hfCategory);
						placeHolder.Controls.Add(hfTopic);
                        placeHolder.Controls.Add(hfLanguage);
                        placeHolder.Controls.Add(new LiteralControl("</li>"));

                        //Define event handlers for custom controls defined above
                        placeHolder.DataBinding += new EventHandler(Item_DataBinding);

                        break;
                    }

                case ListItemType.Footer:
                    placeHolder.Controls.Add(new LiteralControl("</ul></div>"));
                    break;
            }

            container.Controls.Add(placeHolder);

        }

        /// <summary>
        /// This event will bind data to the templated custom control.
        /// </summary>
        private static void Item_DataBinding(Object sender, EventArgs e)
        {
            PlaceHolder currentPlaceHolder =  (PlaceHolder) sender;

            var hfCatTop = (HiddenField)currentPlaceHolder.FindControl(hfCatTopIdentifier);
            var hfCategory = (HiddenField)currentPlaceHolder.FindControl(hfCategoryIdentifier);
			var hfTopic = (HiddenField)currentPlaceHolder.FindControl(hfTopicIdentifier);
            var hfLanguage = (HiddenField)currentPlaceHolder.FindControl(hfLanguageIdentifier);
            var lblTitle = (Label)currentPlaceHolder.FindControl(lblTitleIdentifier);
            var checkboxToUse = (CheckBox)currentPlaceHolder.FindControl(checkboxToUseIdentifier);
            var divControl = (HtmlGenericControl)currentPlaceHolder.FindControl(divControlIdentifier);


            // Works with any naming container that implements IDataItemContainer. The bound row
            // must provide CategoryTopicId, CategoryId, TopicId, LanguageId, Title, ShowCheckbox,
            // Checked and Level, and the ids may be null.
            IDataItemContainer itemContainer = (IDataItemContainer)currentPlaceHolder.NamingContainer;

            var catTopId = (int?)DataBinder.Eval(itemContainer.DataItem, "CategoryTopicId");
            var catId = (int?)DataBinder.Eval(itemContainer.DataItem, "CategoryId");
			var topId = (int?)DataBinder.Eval(itemContainer.DataItem, "TopicId");
            var langId = (int?)DataBinder.Eval(itemContainer.DataItem, "LanguageId");
            var title = (string) DataBinder.Eval(itemContainer.DataItem, "Title");
            var showCheckbox = (bool)DataBinder.Eval(itemContainer.DataItem, "ShowCheckbox");
            var checkedValue = (bool)DataBinder.Eval(itemContainer.DataItem, "Checked");
            var level = (int)DataBinder.Eval(itemContainer.DataItem, "Level");
            
            // A null id gives its hidden field a null value rather than text.
            hfCatTop.Value = (catTopId != null) ? catTopId.Value.ToString() : null;
            hfCategory.Value = (catId != null) ? catId.Value.ToString() : null;
			hfTopic.Value = (topId != null) ? topId.Value.ToString() : null;
            hfLanguage.Value = (langId != null) ? langId.Value.ToString() : null;
            lblTitle.Text = title;
            checkboxToUse.Visible = showCheckbox;
            
            checkboxToUse.Checked = checkedValue;
            // When a checkbox is shown, the title moves onto it and the label is hidden, so the
            // text appears only once.
            if (showCheckbox)
            {
                lblTitle.Visible = false;
                checkboxToUse.Text = title;
            }

            // Indentation comes from this class: a row at level 2 gets the class Level2.
            divControl.Attributes.Add("class", "Level" + level.ToString());
        }
	}

}
