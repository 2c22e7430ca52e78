/*
 * Provides an edit form and a grid for certificate entries in the language of the host
 * ProductSettings page. On the first request Page_Load runs initLabelling, InitDropDown and
 * BindData in that order. The first builds the status dictionary and the default image URL. The
 * second binds that dictionary to the status list and stores the image sizes and folder, and the
 * third fills the grid and then either loads one entry into the form from the query string or
 * clears the form. Save, reset and row edit end with Utility.Redirect, as does a successful
 * delete, and the message words they pass (ok, exist, delete, error or empty) are the cases
 * BindData turns into label text. ViewState-backed properties carry these settings across
 * postbacks, because they are computed only on the first request.
 */
namespace Renmenex.ProductAdmin.tool.Product.controls
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.IO;
    using File = System.IO.File;
    using System.Web.UI.HtmlControls;
    using System.Web.UI.WebControls;
    using Renmenex.ContentUpdate;
    using Renmenex.Labelling;
    using Renmenex.MultiText;
    using Renmenex.ProductAdmin.tool.Product.controls;
    using Renmenex.Product;
    using Utility = Renmenex.Product.Utility;

    /// <summary>
    /// The ps_ Certificates.
    /// </summary>
    public class ps_Certificates : System.Web.UI.UserControl
    {
        /// <summary>
        /// Holds the ID of the entry loaded into the form. Empty means a new entry, which decides
        /// create versus update in btnSave_Click and whether a confirmed delete does anything.
        /// </summary>
        protected HiddenField hfCertificateID;
        protected Label lblMessage;
        protected Literal ltImage;
        protected System.Web.UI.WebControls.Image imgImage;
        protected RequiredFieldValidator rfvImageName;
        protected TextBox txtImageName;
        protected HtmlGenericControl lblCertificateName;
        protected TextBox txtCertificateName;
        protected RequiredFieldValidator rfvCertificateName;
        protected HtmlGenericControl lblStatus;
        protected DropDownList ddlStatus;
        protected RequiredFieldValidator rfvStatus;
        protected HtmlGenericControl lblPosition;
        protected TextBox txtPosition;
        protected RangeValidator ranPosition;
        protected Button btnSave;
        protected Button btnNewEntry;
        protected Button btnReset;
        protected Button btnDelete;
        protected GridView gvCertificate;
        protected Panel pnlComfirmDelete;
        protected Label lblConfirmDelete;
        protected ImageButton ImageButton4;
        protected Literal lblConfirmDeleteEntry;
        protected Button btnComfirmDelete_Delete;
        protected Button btnComfirmDelete_Cancel;
        protected Labelling CULabelling;

        /// <summary>
        /// Refreshed from the host page's _LanguageID on every Page_Load, including postbacks, so
        /// event handlers see the current language.
        /// </summary>
        protected int currentLanguage = 0;

        // ReSharper disable once InconsistentNaming
        public Dictionary<string, string> StatusList
        {
            get
            {
                // Returns null until initLabelling has stored the dictionary. ViewState keeps it
                // across postbacks.
                if (this.ViewState["_StatusList"] != null)
                {
                    return (Dictionary<string, string>)this.ViewState["_StatusList"];
                }

                return null;
            }

            set
            {
                this.ViewState["_StatusList"] = value;
            }
        }

        // ReSharper disable once InconsistentNaming
        public Int32 _DefaultWidth
        {
            get
            {
                // Reads 0 until InitDropDown stores a size.
                if (this.ViewState["_DefaultWidth"] != null)
                {
                    return Convert.ToInt32(this.ViewState["_DefaultWidth"]);
                }

                return 0;
            }

            set
            {
                this.ViewState["_DefaultWidth"] = value;
            }
        }

        // ReSharper disable once InconsistentNaming
        public int _DefaultHeight
        {
            get
            {
                if (this.ViewState["_DefaultHeight"] != null)
                {
                    return Convert.ToInt32(this.ViewState["_DefaultHeight"]);
                }

                return 0;
            }

            set
            {
                this.ViewState["_DefaultHeight"] = value;
            }
        }

        // ReSharper disable once InconsistentNaming
        public string _DefaultImagePath
        {
            get
            {
                // An unset path reads as an empty string rather than null.
                if (this.ViewState["_DefaultImagePath"] != null)
                {
                    return this.ViewState["_DefaultImagePath"].ToString();
                }

                return "";
            }

            set
            {
                this.ViewState["_DefaultImagePath"] = value.ToString();
            }
        }

        // ReSharper disable once InconsistentNaming
        public string _DefaultImageURL
        {
            get
            {
                if (this.ViewState["_DefaultImageURL"] != null)
                {
                    return this.ViewState["_DefaultImageURL"].ToString();
                }

                return "";
            }

            set
            {
                this.ViewState["_DefaultImageURL"] = value.ToString();
            }
        }


        #region event
        /// <summary>
        /// The page_ load.
        /// </summary>
        /// <param name="sender">
        /// The sender.
        /// </param>
        /// <param name="e">
        /// The e.
        /// </param>
        protected void Page_Load(object sender, EventArgs e)
        {
            // The cast requires the control to sit on a ProductSettings page; any other host
            // throws InvalidCastException here.
            currentLanguage = ((ProductSettings)this.Page)._LanguageID;
            

            // The order matters. InitDropDown binds the StatusList that initLabelling builds.
            // BindData relies on the sizes, image path and default URL set by the two calls before
            // it, and on the CULabelling instance that InitDropDown leaves.
            if (!IsPostBack)
            {
                this.initLabelling();
                this.InitDropDown();
                this.BindData();
                imgImage.Focus();
            }
        }

        /// <summary>
        /// The btn_ save_ click.
        /// </summary>
        /// <param name="sender">
        /// The sender.
        /// </param>
        /// <param name="e">
        /// The e.
        /// </param>
        protected void btnSave_Click(object sender, EventArgs e)
        {
            CULabelling = new Labelling(currentLanguage);
            // The message is cleared before the outcome is decided, and the outcome is reported
            // only through the redirect.
            lblMessage.Attributes.Clear();
            lblMessage.Text = "";
            bool hasData = false;
            bool isExist = false;
            bool isDeleted = false;
            Model_PROD_code_Certificate cm = FillTextboxToObject();
            // The duplicate check on ID, language and name runs before any write. When it reports
            // a match, nothing is saved.
            isExist = cm._IsExist(cm.__PROD_code_Certificate_id, cm.__fk_language_id, cm.__certificateName);

            if (isExist == false)
            {
                // An empty hidden ID means the form holds a new entry, so it is created; otherwise
                // the stored entry is read again before updating.
                if (string.IsNullOrEmpty(hfCertificateID.Value))
                {
                    hasData = cm._Create();
                }
                else
                {
                    Model_PROD_code_Certificate updateModel = new Model_PROD_code_Certificate();
                    // If the entry can no longer be read, for example because ID 5 was deleted
                    // while it was open here, isDeleted becomes true and no update is attempted.
                    isDeleted = !updateModel._Read(cm.__PROD_code_Certificate_id);

                    if (isDeleted == false)
                    {
                        hasData = cm._Update();
                    }
                }
            }

            // Outcome precedence: a successful write gives ok, then a duplicate gives exist, then
            // a vanished entry gives delete. Anything else, including a failed create or update,
            // gives error.
            if (hasData)
            {
                Utility.Redirect(this.Page, cm.__PROD_code_Certificate_id.ToString(), "ok");
            }
            else
            {
                if (isExist)
                {
                    Utility.Redirect(this.Page, cm.__PROD_code_Certificate_id.ToString(), "exist");
                }
                else
                {
                    if (isDeleted)
                    {
                        Utility.Redirect(this.Page, cm.__PROD_code_Certificate_id.ToString(), "delete");
                    }
                    else
                    {
                        Utility.Redirect(this.Page, cm.__PROD_code_Certificate_id.ToString(), "error");
                    }
                }
            }
        }

        /// <summary>
        /// The btn_ delete_ click.
        /// </summary>
        /// <param name="sender">
        /// The sender.
        /// </param>
        /// <param name="e">
        /// The e.
        /// </param>
        protected void btnDelete_Click(object sender, EventArgs e)
        {
            // Only shows the confirmation panel; the deletion itself happens in
            // btnComfirmDelete_Delete_Click.
            this.ShowConfirmDeletePanel(true);
        }

        /// <summary>
        /// The btn_ reset_ click.
        /// </summary>
        /// <param name="sender">
        /// The sender.
        /// </param>
        /// <param name="e">
        /// The e.
        /// </param>
        protected void btnReset_Click(object sender, EventArgs e)
        {
            // Passes an empty ID and an empty message to Utility.Redirect. With no positive detaid
            // in the query string, BindData clears the form.
            Utility.Redirect(this.Page, "", "");
        }

        #endregion

        #region GridView

        /// <summary>
        /// The gv certificate_ row data bound.
        /// </summary>
        /// <param name="sender">
        /// The sender.
        /// </param>
        /// <param name="e">
        /// The e.
        /// </param>
        protected void gvCertificate_RowDataBound(object sender, GridViewRowEventArgs e)
        {
            // Header, footer and pager rows carry no DataRowView, so only data rows are processed.
            if (e.Row.RowType == DataControlRowType.DataRow)
            {
                DataRowView rowView = (DataRowView)e.Row.DataItem;

                System.Web.UI.WebControls.Image img = (System.Web.UI.WebControls.Image)e.Row.FindControl("imgDetail");

                // Thumbnails are shown at half the stored size using integer division, so height
                // 75 and width 120 display as 37 by 60.
                img.Height =new Unit(this._DefaultHeight/2);

                img.Width = new Unit(this._DefaultWidth/2);

                string tmpPath;

                // Rows without an image name keep whatever ImageUrl the row template gives the
                // image control.
                if (rowView["ImageName"] != DBNull.Value)
                {
                    // The file name is adjusted with the full default height and width, not with
                    // the halved display size set above.
                    tmpPath = Utility.ConCatPath(this._DefaultImagePath, Utility.AddHeightWidthToFileName(rowView["imageName"].ToString(), this._DefaultHeight, this._DefaultWidth));
                    // Backslashes produced by path joining are turned into forward slashes so the
                    // value works as a URL.
                    img.ImageUrl = tmpPath.Replace('\\', '/');
                }

                // The active column's text must be True or False, the only keys StatusList holds.
                // Cells[4] is the Status column whose header initLabelling sets.
                string strStatus = this.StatusList[rowView["active"].ToString()];
                e.Row.Cells[4].Text = strStatus;
            }
        }

        /// <summary>
        /// The grv certificate_ row editing.
        /// </summary>
        /// <param name="sender">
        /// The sender.
        /// </param>
        /// <param name="e">
        /// The e.
        /// </param>
        protected void gvCertificate_RowEditing(object sender, GridViewEditEventArgs e)
        {
            // Any failure, such as a missing hidden field in the row, ends the handler without a
            // redirect.
            try
            {
                int row = e.NewEditIndex;

                // The grid's inline edit mode is not used. The handler redirects with the clicked
                // row's hidden ID instead.
                HiddenField hfCertificateId = (HiddenField)gvCertificate.Rows[row].FindControl("hfPROD_code_Certificate_id");

                Utility.Redirect(this.Page, hfCertificateId.Value, "");
            }
            catch (Exception)
            {
            }
        }
        #endregion

        #region Fill Data

        /// <summary>
        /// The init labelling.
        /// </summary>
        private void initLabelling()
        {
            currentLanguage = ((ProductSettings)this.Page)._LanguageID;
            // Labels use the user's interface language from Identity, while the placeholder image
            // uses the page's content language.
            CULabelling = new Labelling(Identity.UILanguageId);
            lblCertificateName.InnerText = CULabelling.getString("PROD_LabelOfCertificate");
            lblStatus.InnerText = CULabelling.getString("PROD_Status");
            lblPosition.InnerText = CULabelling.getString("PROD_Position");
            ltImage.Text = CULabelling.getString("PROD_Image");
            btnSave.Text = CULabelling.getString("PROD_Save");
            btnNewEntry.Text =CULabelling.getString("PROD_NewEntry");
            btnReset.Text = CULabelling.getString("PROD_Cancel");
            btnDelete.Text = CULabelling.getString("PROD_Delete");
            gvCertificate.Columns[1].HeaderText = CULabelling.getString("PROD_Pos");
            gvCertificate.Columns[2].HeaderText =CULabelling.getString("PROD_Certificate");
            gvCertificate.Columns[3].HeaderText = CULabelling.getString("PROD_LabelOfCertificate");
            gvCertificate.Columns[4].HeaderText = CULabelling.getString("PROD_Status");
            rfvImageName.ErrorMessage = CULabelling.getString("PROD_CorrectVal");
            rfvCertificateName.ErrorMessage = CULabelling.getString("PROD_CorrectVal");
            rfvStatus.ErrorMessage = CULabelling.getString("PROD_CorrectVal");

            lblConfirmDelete.Text = CULabelling.getString("PROD_Delete");
            lblConfirmDeleteEntry.Text = CULabelling.getString("PROD_ConfirmDeleteEntry");
            btnComfirmDelete_Delete.Text = CULabelling.getString("PROD_Delete");
            btnComfirmDelete_Cancel.Text = CULabelling.getString("PROD_Cancel");
            // The keys match bool.ToString() output, so model values and grid data map onto them
            // directly, while ddlStatus shows the localized texts.
            this.StatusList = new Dictionary<string, string>();
            this.StatusList.Add("True", CULabelling.getString("PROD_Active"));
            this.StatusList.Add("False", CULabelling.getString("PROD_Inactive"));
            string _LanguageKey = Utility.GetLanguageKey(currentLanguage).Trim();
            // An empty language key falls back to de, which gives ../../img/uploadimage_de.gif as
            // the placeholder image.
            if (_LanguageKey == "")
                _LanguageKey = "de";
            _DefaultImageURL = "../../img/uploadimage_" + _LanguageKey + ".gif";
            imgImage.ImageUrl = _DefaultImageURL;
        }
        /// <summary>
        /// The init drop down.
        /// </summary>
        private void InitDropDown()
        {
            // This Labelling, built for the page language, replaces the one from initLabelling and
            // is the one BindData uses for its messages.
            CULabelling = new Labelling(((ProductSettings)this.Page)._LanguageID);
            this.ddlStatus.DataSource = this.StatusList;
            // Key and Value are KeyValuePair properties, so the list shows the localized text and
            // posts back True or False.
            this.ddlStatus.DataTextField = "Value";
            this.ddlStatus.DataValueField = "Key";
            this.ddlStatus.DataBind();

            int intHeight = 0;
            int intWidth = 0;
            // Fills the two ref variables, which start at 0, from the configured certificate size
            // setting.
            Utility.GetHeightWidth("PROD_Certificate_Size_ProductMnt", ref intWidth, ref intHeight);
            _DefaultHeight = intWidth;
            _DefaultWidth = intHeight;
            _DefaultImagePath = Utility.GetSettingValue("PROD_Certificate_Path_ProductMnt");
            // Grid URLs are built relative to the page with a ../../../ prefix, while
            // FillObjectToTextbox builds an app-relative ~ path from the same setting.
            _DefaultImagePath = Utility.ConCatPath("../../../", _DefaultImagePath);
        }

        /// <summary>
        /// The fill object to textbox.
        /// </summary>
        /// <param name="cm">
        /// The cm.
        /// </param>
        private void FillObjectToTextbox(Model_PROD_code_Certificate cm)
        {
            // A null model leaves the form untouched.
            if (cm == null)
                return;

            lblMessage.Text = "";
            hfCertificateID.Value = cm.__PROD_code_Certificate_id.ToString();
            txtCertificateName.Text = cm.__certificateName;
            txtPosition.Text = cm.__position.ToString();
            // bool.ToString() yields True or False, which are the value keys bound into ddlStatus.
            Utility.SetValueToDropDown(ddlStatus, cm.__active.ToString());

            string tmpFileFullName;
            string tmpImagePath;
            string tmpFullPath;

            // With no image name the placeholder is shown, and the image name box keeps its
            // current text.
            if (string.IsNullOrEmpty(cm.__imageName))
            {
                imgImage.ImageUrl = _DefaultImageURL;
            }
            else
            {
                tmpImagePath = Utility.GetSettingValue("PROD_Certificate_Path_ProductMnt");
                tmpImagePath = Utility.ConCatPath("~", tmpImagePath);
                tmpFileFullName = Utility.AddHeightWidthToFileName(cm.__imageName, _DefaultHeight, _DefaultWidth);
                tmpImagePath = Utility.ConCatPath(tmpImagePath, tmpFileFullName);
                // MapPath resolves the app-relative path so that the file's presence on disk can
                // be checked before it is shown.
                tmpFullPath = Server.MapPath(tmpImagePath);

                if (File.Exists(tmpFullPath))
                {
                    this.imgImage.ImageUrl = tmpImagePath;
                }
                else
                {
                    this.imgImage.ImageUrl = _DefaultImageURL;
                }

                // The stored image name fills the box even when the sized file is missing and the
                // placeholder is displayed.
                txtImageName.Text = cm.__imageName;
            }

            this.btnDelete.Enabled = true;
        }

        /// <summary>
        /// The clear textbox.
        /// </summary>
        private void ClearTextbox()
        {
            // An empty hidden ID marks the form as a new entry for the next save.
            hfCertificateID.Value = "";
            txtCertificateName.Text = "";
            txtImageName.Text = "";
            // Suggests the position after the grid's rendered rows, so 3 rows give 4. BindData
            // therefore binds the grid before calling this.
            this.txtPosition.Text = (this.gvCertificate.Rows.Count + 1).ToString();
            // Setting -1 clears the status selection.
            ddlStatus.SelectedIndex = -1;
            imgImage.ImageUrl = _DefaultImageURL;
            lblMessage.Text = "";
            btnDelete.Enabled = false;
            txtCertificateName.Focus();
        }

        /// <summary>
        /// The bind data.
        /// </summary>
        private void BindData()
        {
            //1. 綁定Grid
            Model_PROD_code_Certificate cm = new Model_PROD_code_Certificate();
            cm.__fk_language_id = ((ProductSettings)this.Page)._LanguageID;
            // The grid lists all certificates for the page language, which is set on the model
            // before _ReadAll.
            gvCertificate.DataSource = cm._ReadAll();
            gvCertificate.DataBind();

            //2.綁定選取的檔次
        
            int tmpCertificateID = 0;
            // A missing or non-numeric detaid parses to 0.
            int.TryParse(Request.QueryString["detaid"], out tmpCertificateID);
            
            if (tmpCertificateID > 0)
            {
                // A positive ID that cannot be read leaves the form neither filled nor cleared.
                if (cm._Read(tmpCertificateID))
                {
                    FillObjectToTextbox(cm);
                }
            }
            else
            {
                if (tmpCertificateID <= 0)
                {
                    // With no selected ID, the form is reset for a new entry with delete disabled.
                    this.btnDelete.Enabled = false; this.ClearTextbox();
                }
            }

            //3.說明
            string strMsg = "";

            if (string.IsNullOrEmpty(Request.QueryString["msg"]) == false)
            {
                // Lower-casing makes the message match regardless of case. Unknown values fall
                // through the switch and show nothing.
                strMsg = Request.QueryString["msg"].ToLower();
            }

            switch (strMsg)
            {
                case "ok":
                    // The success text appears only with a positive ID, so detaid=7&msg=ok names
                    // entry 7, while msg=ok alone shows nothing.
                    if (tmpCertificateID > 0)
                    {
                        lblMessage.Text = this.CULabelling.getString("PROD_Entry") + " " + tmpCertificateID.ToString() + " " + CULabelling.getString("PROD_SavedSuccessfully");
                    }

                    break;
                case "exist":
                    this.lblMessage.Text = this.CULabelling.getString("PROD_EntryExist");
                    break;
                case "delete":
                    lblMessage.Text = CULabelling.getString("PROD_EntryWasDeleted");
                    // Only the deleted message is styled red.
                    this.lblMessage.Attributes.Add("style", "color:red;");
                    break;
                case "error":
                    this.lblMessage.Text = this.CULabelling.getString("PROD_SaveDataError");
                    break;
            }
        }

        /// <summary>
        /// The fill textbox to object.
        /// </summary>
        /// <returns>
        /// The Renmenex.Product.Model_PROD_code_Certificate.
        /// </returns>
        private Model_PROD_code_Certificate FillTextboxToObject()
        {
            Model_PROD_code_Certificate cm = new Model_PROD_code_Certificate();
            if (string.IsNullOrEmpty(hfCertificateID.Value) == false)
            {
                // The model ID is set only when editing, and Convert.ToInt32 throws on non-numeric
                // text.
                cm.__PROD_code_Certificate_id = Convert.ToInt32(hfCertificateID.Value);
            }

            cm.__certificateName = txtCertificateName.Text.Trim();
            cm.__imageName = txtImageName.Text.Trim();

            if (string.IsNullOrEmpty(ddlStatus.SelectedValue) == false)
            {
                // Without a selected status, __active keeps the model's default value.
                cm.__active = Utility.ConvertStringToBoolean(ddlStatus.SelectedValue);
            }

            int intPosition = 0;
            // Non-numeric position text becomes 0.
            int.TryParse(txtPosition.Text, out intPosition);
            cm.__position = intPosition;
            // The logged-in user is set as both creator and modifier on every save.
            int intUserID = Utility.GetLoginUserID(Request);
            cm.__fk_Contact_Id_Created = intUserID;
            cm.__fk_Contact_Id_Modified = intUserID;

            cm.__fk_language_id = ((ProductSettings)this.Page)._LanguageID;
            return cm;
        }
        #endregion

        #region Confirm Delete Panel

        /// <summary>
        /// The btn_ comfirm delete_ delete_ click.
        /// </summary>
        /// <param name="sender">
        /// The sender.
        /// </param>
        /// <param name="e">
        /// The e.
        /// </param>
        protected void btnComfirmDelete_Delete_Click(object sender, EventArgs e)
        {
            // Nothing is deleted unless an entry is loaded; either way the panel is closed at the
            // end.
            if (string.IsNullOrEmpty(hfCertificateID.Value) == false)
            {
                Model_PROD_code_Certificate cm = new Model_PROD_code_Certificate();
                cm.__fk_Contact_Id_Modified = Utility.GetLoginUserID(Request);
                int tmpCertificateID = 0;
                // A hidden ID that fails to parse becomes 0 and is still passed to _Delete.
                int.TryParse(hfCertificateID.Value, out tmpCertificateID);
                cm.__PROD_code_Certificate_id = tmpCertificateID;
                bool boolSuccess = false;
                //Deleting certificate entry.
                boolSuccess = cm._Delete();
                
                if (boolSuccess)
                {
                    // On success the page redirects with the delete message. On failure the panel
                    // simply closes and the form stays as it is.
                    Utility.Redirect(this.Page, "", "delete");
                }
            }

            this.ShowConfirmDeletePanel(false);
        }

        /// <summary>
        /// The btn_ comfirm delete_ cancel_ click.
        /// </summary>
        /// <param name="sender">
        /// The sender.
        /// </param>
        /// <param name="e">
        /// The e.
        /// </param>
        protected void btnComfirmDelete_Cancel_Click(object sender, EventArgs e)
        {
            this.ShowConfirmDeletePanel(false);
        }

        /// <summary>
        /// The show confirm delete panel.
        /// </summary>
        /// <param name="isShow">
        /// The is show.
        /// </param>
        private void ShowConfirmDeletePanel(bool isShow)
        {
            // While the panel is visible, the save, reset, delete and new-entry buttons are
            // hidden, so only the confirm and cancel buttons can act.
            pnlComfirmDelete.Visible = isShow; //自訂刪除功能 
            btnSave.Visible = !isShow;
            btnReset.Visible = !isShow;
            btnDelete.Visible = !isShow;
            btnNewEntry.Visible = !isShow;
        }
        #endregion
    }
}
