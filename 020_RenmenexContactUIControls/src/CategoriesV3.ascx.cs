/*
 * A user control that keeps its language, form ID and contact ID in ViewState and builds a
 * CategoriesList from them on the first request only. It stores that list in ViewState too, so
 * postbacks reuse the stored list instead of building it again. The three properties must be set
 * before the first Page_Load for the list to reflect them. A button click walks the control's
 * direct children looking for one with ID divControl and its checkbox and hidden fields.
 */
using System;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Renmenex.Contact.UI.Controls
{
    [ToolboxData("<{0}:CategoriesV3 runat=server></{0}:CategoriesV3>")]
    public class CategoriesV3 : System.Web.UI.UserControl
    {
        protected Repeater simpleRepeater;
        protected Button btnCheckData;

        /// <summary>
        /// Returns null when nothing is stored or the stored value is not a CategoriesList; the
        /// value must be serializable for ViewState to persist it.
        /// </summary>
        protected CategoriesList CategoriesAndTopics
        {
            get { return ViewState["categoriesAndTopics"] as CategoriesList; }
            private set { ViewState["categoriesAndTopics"] = value; }
        }

        /// <summary>
        /// Language to use
        /// </summary>
        [System.ComponentModel.Browsable(true)]
        [System.ComponentModel.Category ("Behaviour")]
        [System.ComponentModel.DefaultValue(0)]
        [System.ComponentModel.Description("Language to use")]
        public int FormLang
        {
            get
            {
                // If nothing is stored, or the stored value is not a boxed int, the getter returns
                // 0.
                object formLanguage = this.ViewState["FormLang"];
                int retValue = 0;

                if (formLanguage != null)
                {
                    try
                    {
                        retValue = (int)formLanguage;
                    }
                    catch { }
                }

                return retValue;
            }
            set
            {
                this.ViewState["FormLang"] = value;
            }

        }

        /// <summary>
        /// ID of the form to use for loading the categories and topics.
        /// </summary>
        [System.ComponentModel.Browsable(true)]
        [System.ComponentModel.Category ("Behaviour")]
        [System.ComponentModel.DefaultValue(0)]
        [System.ComponentModel.Description("ID of the form to use for loading the categories and topics.")]
        public int? FormId
        {
            // Returns null when unset or when the stored value is not an int.
            get { return ViewState["FormId"] as int?; }
            set { ViewState["FormId"] = value; }
        }

        /// <summary>
        /// Contact to use, fields will be checked based if they are checked for the contact
        /// </summary>
        [System.ComponentModel.Browsable(true)]
        [System.ComponentModel.Category("Behaviour")]
        [System.ComponentModel.DefaultValue(null)]
        [System.ComponentModel.Description("Contact to use, fields will be checked based if they are checked for the contact")]
        public int? ContactId
        {
            get { return ViewState["ContactId"] as int?; }
            set { ViewState["ContactId"] = value; }
        }

        #region Page Events

        protected void Page_Load(object sender, EventArgs e)
        {
            // Changing FormLang, FormId or ContactId on a postback does not rebuild the list,
            // because the stored one is kept.
            if (!IsPostBack)
            {
                CategoriesAndTopics = new CategoriesList(FormLang, FormId, ContactId);
            }
            CreateStructure();
        }

        #endregion

        private void CreateStructure()
        {
            Repeater repeater = simpleRepeater;
        }
        protected void btnCheckData_Click(object sender, EventArgs e)
        {
            // Only direct children are checked, so a divControl nested deeper is not reached;
            // FindControl then searches inside it.
            foreach (var control in Controls)
            {
                if (control is WebControl)
                {
                    var control2 = control as WebControl;
                    if (control2.ID == "divControl")
                    {
                        var checkBox = control2.FindControl("checkboxToUse");
                        var hfLanguage = control2.FindControl("hfLanguageId");
                        var hfTopic = control2.FindControl("hfTopicId");
                    }
                }
            }
        }
    }
}
