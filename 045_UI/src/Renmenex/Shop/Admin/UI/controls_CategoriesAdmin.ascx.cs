/*
 * Provides an admin form for editing shop categories, with status and language drop-downs,
 * captions taken from CULabelling, and two controls_CategoryOverview trees. The main tree is given
 * a semicolon list of this control's field IDs, so picking a category fills the form. The parent
 * tree gets a shorter list naming the parent name box, the hidden parent ID box and its popup.
 * Saving builds a Category from the form fields and saves it, and deleting loads the category
 * before deleting it. The drop-downs are hidden while any popup is open and shown again when it
 * closes.
 */
namespace Renmenex.Shop.Admin.UI
{
    using System;
    using System.Web;
    using System.Web.Security;
    using System.Web.UI;
    using System.Web.UI.WebControls;
    using System.Web.UI.WebControls.WebParts;
    using System.Web.UI.HtmlControls;


    using Renmenex.ContentUpdate;
    using Renmenex.ContentUpdate.Templates;
    using Renmenex.Labelling;

    using Renmenex.Shop;

    public partial class controls_CategoriesAdmin : System.Web.UI.UserControl
    {

        /// <summary>
        /// Loaded from the obj_id query value and assigned only in InitLanguageDropDownList; its
        /// Languages fill the language list.
        /// </summary>
        private Obj mObj;

        private Labelling mCULabelling;

        /// <summary>
        /// Every caption and status text is read from this on the first load, so the host must
        /// assign it before this control's Page_Load runs.
        /// </summary>
        public Labelling CULabelling
        {
            get
            {
                return mCULabelling;
            }
            set
            {
                mCULabelling = value;
            }
        }

        protected void Page_Load(object sender, EventArgs e)
        {
            if (!IsPostBack)
            {
                CategoryOverviewControl.SelectEditCategory = true;
                // The overview's RepeaterCommand reads these IDs by position: number, name,
                // status, parent name, parent ID, language, text. Reordering them puts values into
                // the wrong fields.
                CategoryOverviewControl.CustomAttributes = "CatNrLiteral;CatNameTextBox;StatusDropDownList;ParentCategoryTextBox;CatIDTextBox;LanguageDropDownList;CatTextTextBox";
                // Because 0 is above -1, the overview binds the tree in language 0 rather than
                // falling back to the UI language.
                CategoryOverviewControl.LanguageID = 0;
                CategoryOverviewControl.InitCategoryList();

                InitDropDownLists();

                Labelling();
            }

            // A non-null CategorySelected flag shows the drop-downs once. Clearing it stops later
            // postbacks from doing the same.
            if (ViewState["CategorySelected"] != null)
            {
                ShowDropDowns(true);
                ViewState["CategorySelected"] = null;
            }
        }

        /// <summary>
        /// Languages are bound only when obj_id is present and the list is still empty, so existing
        /// items and the user's choice are not overwritten.
        /// </summary>
        private void InitLanguageDropDownList()
        {
            if (!string.IsNullOrEmpty(Request.QueryString["obj_id"]))
            {
                if (LanguageDropDownList.Items.Count == 0)
                {
                    LanguageDropDownList.Items.Clear();
                    mObj = new Obj(Convert.ToInt32(Request.QueryString["obj_id"]));
                    LanguageDropDownList.DataSource = mObj.Languages;
                    LanguageDropDownList.DataTextField = "Name";
                    LanguageDropDownList.DataValueField = "ID";
                    LanguageDropDownList.DataBind();
                }
            }
        }

        private void InitDropDownLists()
        {
            InitLanguageDropDownList();

            StatusDropDownList.Items.Clear();
            // SaveButton_Click parses the selected value straight into Category.Status: "1" for
            // active and "0" for deactivated.
            StatusDropDownList.Items.Add(new ListItem(CULabelling.getString("ActiveLabel"), "1"));
            StatusDropDownList.Items.Add(new ListItem(CULabelling.getString("DeactivatedLabel"), "0"));
        }

        private void Labelling()
        {
            CatNameLabel.Text = CULabelling.getString("NotationLabel");
            StatusLabel.Text = CULabelling.getString("StatusLabel");
            ParentCategoryLabel.Text = CULabelling.getString("ParentCategorieLabel");
            CatNrLabel.InnerText = CULabelling.getString("NumberLabel");
            LanguageLabel.Text = CULabelling.getString("LanguageLabel");

            SaveButton.Text = CULabelling.getString("SaveButton");
            CancelButton.Text = CULabelling.getString("CancelButton");
            DeleteButton.Text = CULabelling.getString("DeleteButton");
            DeleteOKButton.Text = CULabelling.getString("OKButton");
            DeleteCancelButton.Text = CULabelling.getString("CancelButton");
            DeleteLiteral.Text = CULabelling.getString("DeleteLabel");
            DeleteMessage.Text = CULabelling.getString("DeleteQuestionMessage");

            CategoryHeader.InnerText = CULabelling.getString("CategoryLabel");

            CategoryHeader.InnerText = CULabelling.getString("ManageCategoryLabel");

            CategoryOverviewLabel.InnerText = CULabelling.getString("CategoryOverviewLabel");
        }

        /// <summary>
        /// Switches the second overview into parent-pick mode. Its RepeaterCommand fills
        /// ParentCategoryTextBox and CatIDTextBox, then hides CategoryPopUp.
        /// </summary>
        protected void ShowParentCategoriesPopUp_Click(object sender, ImageClickEventArgs e)
        {
            ParentCategoryOverviewControl.SelectParentCategory = true;
            ParentCategoryOverviewControl.CustomAttributes = "ParentCategoryTextBox;CatIDTextBox;CategoryPopUp";
            ParentCategoryOverviewControl.InitCategoryList();
            // The drop-downs stay hidden while the popup is open. ClosePopup_Click,
            // ParentCategoryTextBox_DataBinding and the delete handlers show them again.
            ShowDropDowns(false);
            CategoryPopUp.Visible = true;

        }

        private void ShowDropDowns(bool visible)
        {
            LanguageDropDownList.Visible = visible;
            StatusDropDownList.Visible = visible;
        }

        protected void ClosePopup_Click(object sender, EventArgs e)
        {
            ShowDropDowns(true);
            CategoryPopUp.Visible = false;
        }

        /// <summary>
        /// An empty category number means a new category, saved with ID 0. Otherwise the shown
        /// number is reused so the existing category is updated.
        /// </summary>
        protected void SaveButton_Click(object sender, EventArgs e)
        {
            Category newCat = new Category();
            Category getCat = new Category();
            if (CatNrLiteral.Text != "")
            {
                newCat.ID = Convert.ToInt32(CatNrLiteral.Text);
            }
            else
            {
                newCat.ID = 0;
            }
            newCat.Name = CatNameTextBox.Text;
            newCat.LanguageID = Convert.ToInt32(LanguageDropDownList.SelectedValue);
            // The parent is loaded in the selected language only when a parent ID was picked.
            // Otherwise ParentCategory is left unset.
            if (CatIDTextBox.Text != "")
            {
                getCat.ID = Convert.ToInt32(CatIDTextBox.Text);
                getCat.LanguageID = Convert.ToInt32(LanguageDropDownList.SelectedValue);
                getCat.Load();
                newCat.ParentCategory = getCat;
            }
            newCat.Status = Convert.ToInt32(StatusDropDownList.SelectedValue);
            newCat.Text = CatTextTextBox.Text;
            newCat.Save();

            // Writes the ID held after Save back to the form, so a following save, language switch
            // or delete acts on that category.
            CatNrLiteral.Text = newCat.ID.ToString();
            CategoryOverviewControl.SelectEditCategory = true;
            CategoryOverviewControl.InitCategoryList();
        }

        /// <summary>
        /// Blanks the form back to a new category, selects the first language and status, and
        /// reloads the tree in that language.
        /// </summary>
        protected void CancelButton_Click(object sender, EventArgs e)
        {
            CatNrLiteral.Text = "";
            LanguageDropDownList.SelectedIndex = 0;
            StatusDropDownList.SelectedIndex = 0;
            CatIDTextBox.Text = "";
            ParentCategoryTextBox.Text = "";
            CatNameTextBox.Text = "";
            CatTextTextBox.Text = "";
            CategoryOverviewControl.LanguageID = Convert.ToInt32(LanguageDropDownList.SelectedValue);
            CategoryOverviewControl.InitCategoryList();            
        }

        protected void DeleteButton_Click(object sender, EventArgs e)
        {
            DeletePopUp.Visible = true;
            ShowDropDowns(false);
        }

        /// <summary>
        /// Raised when the overview's RepeaterCommand calls DataBind on this box after a parent is
        /// picked, which brings the drop-downs back.
        /// </summary>
        protected void ParentCategoryTextBox_DataBinding(object sender, EventArgs e)
        {
            ShowDropDowns(true);
        }

        /// <summary>
        /// When the language changes, the edited category's name and text and the parent's name are
        /// reloaded in the new language, then the tree is rebound in it.
        /// </summary>
        protected void LanguageDropDownList_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (CatNrLiteral.Text != "")
            {
                Category getCat = new Category();
                getCat.ID = Convert.ToInt32(CatNrLiteral.Text);
                getCat.LanguageID = Convert.ToInt32(LanguageDropDownList.SelectedValue);
                getCat.Load();
                CatNameTextBox.Text = getCat.Name;
                CatTextTextBox.Text = getCat.Text;
            }
            if (ParentCategoryTextBox.Text != "")
            {
                Category getParentCat = new Category();
                getParentCat.ID = Convert.ToInt32(CatIDTextBox.Text);
                getParentCat.LanguageID = Convert.ToInt32(LanguageDropDownList.SelectedValue);
                getParentCat.Load();
                ParentCategoryTextBox.Text = getParentCat.Name;
            }
            CategoryOverviewControl.LanguageID = Convert.ToInt32(LanguageDropDownList.SelectedValue);
            CategoryOverviewControl.InitCategoryList();
        }

        /// <summary>
        /// Does nothing unless a category number is shown. The category is loaded in the selected
        /// language before Delete is called.
        /// </summary>
        protected void DeleteOKButton_Click(object sender, EventArgs e)
        {
            if (CatNrLiteral.Text != "")
            {
                Category delCat = new Category();
                delCat.ID = Convert.ToInt32(CatNrLiteral.Text);
                delCat.LanguageID = Convert.ToInt32(LanguageDropDownList.SelectedValue);
                delCat.Load();
                delCat.Delete();
                CategoryOverviewControl.SelectEditCategory = true;
                CategoryOverviewControl.InitCategoryList();
            }
            DeletePopUp.Visible = false;
            ShowDropDowns(true);
        }

        protected void DeleteCancelButton_Click(object sender, EventArgs e)
        {
            DeletePopUp.Visible = false;
            ShowDropDowns(true);
        }

        protected void CloseDeletePopup_Click(object sender, ImageClickEventArgs e)
        {
            DeletePopUp.Visible = false;
            ShowDropDowns(true);
        }
    }
}
