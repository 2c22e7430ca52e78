using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Renmenex.Contact.UI.Controls
{
    /// <summary>
    /// User Control, to load categories and topics of a form. Categories or topics can be preset by adding contacts or forms..
    /// </summary>
    [ToolboxData("<{0}:CategoriesV3 runat=server></{0}:CategoriesV3>")]
    public partial class CategoriesV3 : System.Web.UI.UserControl
    {

        /// <summary>
        /// Backing name for the viewsate of the CategoriesAndTopics property
        /// </summary>
        private const string cStrBackingName_CategoriesAndTopics = "categoriesAndTopics";

        /// <summary>
        /// Gets and sets the categories and topics list. If it is null, the control is not initialized or there was 
        /// a problem with the method SetCategoriesList(CategoriesList categoriesList)
        /// 
        /// WARNING:They are stored in the ViewState!
        /// </summary>
        public CategoriesList CategoriesAndTopics
        {
            get
            {
                return this.ViewState[cStrBackingName_CategoriesAndTopics] as CategoriesList;
            }
            private set
            {
                this.ViewState[cStrBackingName_CategoriesAndTopics] = value;
            }
        }

        [
            Browsable(true),
            Category("Behaviour"),
            DefaultValue(0),
            Description("Language to use")
        ]
        public int FormLang
        {
            get
            {
                object o = ViewState["FormLang"];

                if(o != null)
                {
                    try
                    {
                        return (int) o;
                    }
                    catch
                    {
                    }
                }
                return  0;
                
            }
            set
            {
                ViewState["FormLang"] = value;
            }
        }

        /// <summary>
        /// ID of the form, that is the basis for loading the categories and topics. If set to Null, all of them will be shown.
        /// </summary>
        [
            Browsable(true),
            Category("Behaviour"),
            DefaultValue(0),
            Description("ID of the form to use for loading the categories and topics.")
        ]
        public int? FormId
        {
            get
            {
                return ViewState["FormId"] as int?;
            }
            set
            {
                ViewState["FormId"] = value;
            }
        }


        [
            Browsable(true),
            Category("Behaviour"),
            DefaultValue(null),
            Description("Contact to use, fields will be checked based if they are checked for the contact")
        ]
        public int? ContactId
        {
            get
            {
                return ViewState["ContactId"] as int?;
            }
            set
            {
                if ((int?)ViewState["ContactId"] != value)
                {
                    ViewState["ContactId"] = value;
                }
            }
        }

        [
            Browsable(true),
            Category("Behaviour"),
            DefaultValue(true),
            Description("If set to true, the categories-list is loaded automatically on page_load, based on the parameters")
        ]
        public bool AutoLoad
        {
            get;
            set;
        }

        [
            Browsable(true),
            Category("Behaviour"),
            DefaultValue(false),
            Description("If set to true, all controls are read-only")
        ]
        public bool ReadOnly
        {
            get;
            set;
        }
    
        [
            Browsable(true),
            Category("Behaviour"),
            DefaultValue(false),
            Description("Will display button to test control.")
        ]
        public bool ShowTestButton
        {
            get;
            set;
        }

        protected void Page_Load(object sender, EventArgs e)
        {
            //If AutoLoad is set, initialize the CategoriesList with the selected parameters
            if (AutoLoad && !IsPostBack)
            {
                CreateCategoriesListWithCurrentValues();
            }
                //Otherwise, only call the CreateStructure function if it is not the first PostBack (otherwise it will be null).
            else
            {
                CreateStructure();
            }

        }

        /// <summary>
        /// Creates a list with an instance of the CategoriesList Class
        /// </summary>
        public void CreateCategoriesListWithCurrentValues()
        {
            CategoriesAndTopics = new CategoriesList(FormLang, FormId, ContactId, null);
            CreateStructure();
        }


        public void SetCategoriesList(CategoriesList categoriesList)
        {
            CategoriesAndTopics = categoriesList;
            CreateStructure();

        }  

        /// <summary>
        /// Loads the CategoriesAndTopics in the repeater.
        /// </summary>
        private void CreateStructure()
        {
            if (CategoriesAndTopics != null)
            {
                simpleRepeater.ItemTemplate = new CategoryTopicLanguageListItemTemplate(ListItemType.Item, ReadOnly);
                simpleRepeater.AlternatingItemTemplate = new CategoryTopicLanguageListItemTemplate(ListItemType.AlternatingItem, ReadOnly);
                simpleRepeater.HeaderTemplate = new CategoryTopicLanguageListItemTemplate(ListItemType.Header, ReadOnly);
                simpleRepeater.FooterTemplate = new CategoryTopicLanguageListItemTemplate(ListItemType.Footer, ReadOnly);
                simpleRepeater.DataSource = CategoriesAndTopics.HierarchyAsFlatList;
                simpleRepeater.DataBind();
            }
        }

        protected void btnCheckData_Click(object sender, EventArgs e)
        {
            SetCheckedStateOfCategoriesAndTopics();
        }


        /// <summary>
        /// Sets the current values of the CategoriesList from the selected form in the frontend. This function should be run if the values are collected.
        /// The function also can create a test button and test agains the repeater rows, but this only works if the control is not set to read-only.
        /// </summary>
        public void SetCheckedStateOfCategoriesAndTopics()
        {
            foreach (RepeaterItem repeaterItem in this.simpleRepeater.Items)
            {
                if(repeaterItem.ItemType == ListItemType.Item || repeaterItem.ItemType == ListItemType.AlternatingItem) 
                {
                    CheckBox cbToUse = repeaterItem.FindControl(CategoryTopicLanguageListItemTemplate.checkboxToUseIdentifier) as CheckBox;
                    HiddenField hfLanguageOfItem = repeaterItem.FindControl(CategoryTopicLanguageListItemTemplate.hfLanguageIdentifier) as HiddenField;
                    HiddenField hfCategoryTopic = repeaterItem.FindControl(CategoryTopicLanguageListItemTemplate.hfCatTopIdentifier) as HiddenField;
                    HiddenField hfCategory = repeaterItem.FindControl(CategoryTopicLanguageListItemTemplate.hfCategoryIdentifier) as HiddenField;
                    HiddenField hfTopic = repeaterItem.FindControl(CategoryTopicLanguageListItemTemplate.hfTopicIdentifier) as HiddenField;
                    int? categoryTopicId = WebUtility.GetNullableIntFromHiddenfield(hfCategoryTopic);
                    int? topicId = WebUtility.GetNullableIntFromHiddenfield(hfTopic);
                    int? categoryId = WebUtility.GetNullableIntFromHiddenfield(hfCategory);
                    int? language_id = WebUtility.GetNullableIntFromHiddenfield(hfLanguageOfItem);
                    bool IsChecked = cbToUse != null && cbToUse.Checked;
                    if (IsChecked && ShowTestButton) // Wenn der Testbutton eingeschalten wird und das Repeateritem geckeckt ist, sollte der Name des Repeateritem auf den Testbutton geschrieben werden
                    {
                        btnCheckData.Text += "\n Selected: " + (repeaterItem.FindControl("lblTitle") as Label).Text;

                    }

                    if (language_id != null) //bevorzuge die Einstellung des Sprachknotens
                    {
                        CategoriesAndTopics.SetTopicLanguageRecursive(topicId, language_id, categoryTopicId, IsChecked);
                    }
                    else // oder wenn die Sprache nicht gewählt wurde setze das Thema
                    {
                        CategoriesAndTopics.SetTopicRecursive(categoryTopicId, IsChecked);
                    }

                }
            }
        }

        protected void btnCheckData_Load(object sender, EventArgs e)
        {
            btnCheckData.Visible = ShowTestButton;
            btnShowDataFromBackingSource.Visible = ShowTestButton;
        }

        protected void btnShowDataFromBackingSource_Click(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// Will replace all Categories and Topics from the Contact with the values from this categories list if a categoryTopic was checked for it.
        /// If there are dissapeared categoryTopics within the formid in originalList, these are removed from the contact as it has been told.
        /// </summary>
        public void ReplaceCatTopicsOfContactWithThisCategoriesList(int selectedContactId, CategoriesList originalList, int formId)
        {
            {
                Dictionary<int, List<int>> checkedHierarchicCategoryTopicLanguage = CategoriesAndTopics.CheckedCategoryTopicsLanguagesInList;

                Renmenex.Contact.CategoriesTopics.SaveTopicList(checkedHierarchicCategoryTopicLanguage, selectedContactId);

                Dictionary<int, List<int?>> categoryTopicsToSubscribe = CategoriesAndTopics.CompareAndGetValuesOnlyCheckedInThisList(originalList);
                CategoriesTopics.SubscribeCategoryTopicsAndLanguages(categoryTopicsToSubscribe, selectedContactId, formId);
                if ( originalList != null)
                {
                    Dictionary<int, List<int?>> categoryTopicsToUnsubscribe = originalList.CompareAndGetValuesOnlyCheckedInThisList(CategoriesAndTopics);
                    CategoriesTopics.UnsubscribeCategoryTopicsAndLanguages(categoryTopicsToUnsubscribe, selectedContactId, formId);
                }
            } 
        }
    }
}
