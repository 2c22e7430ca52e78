/*
 * Manages the images of one product: a grid lists the images for the current language, and a
 * detail form edits or creates one image record. The product, language and detail ID are read from
 * the hosting ProductDetails page. Size and path settings are kept in ViewState so they survive
 * postbacks. Save and delete pass a status word ("ok", "exist", "delete", "error") to
 * Utility.Redirect, and initAll turns the "msg" query value into a message on the next first load.
 * The visibility of ulInput acts as the "form open" flag that IsValidate and Save check before
 * doing anything.
 */
namespace Renmenex.ProductAdmin
{
    using Renmenex.ContentUpdate;
    using Renmenex.Product;
    using Utility = Renmenex.Product.Utility;
    using System;
    using System.Data;
    using System.IO;
    using File = System.IO.File;
    using System.Web.UI;
    using System.Web.UI.HtmlControls;
    using System.Web.UI.WebControls;
    using Image = System.Web.UI.WebControls.Image;
    
    public class pd_Images : UserControl, ICooperate
    {
        protected Label lblMessage;
        protected Button btnNewEntry;
        protected Panel pnFields;
        /// <summary>
        /// Holds the ID of the image record being edited between postbacks; Save and the confirmed
        /// delete both read the ID from here.
        /// </summary>
        protected TextBox txtProductImageID;
        protected TextBox txtImageName;
        /// <summary>
        /// Wraps the detail form; when it is hidden, IsValidate and Save treat the control as
        /// having nothing to do.
        /// </summary>
        protected HtmlGenericControl ulInput;
        protected Literal ltImage;
        protected Image imgImage;
        protected RequiredFieldValidator rfvProductImageID;
        protected Literal ltDescription;
        protected TextBox txtDescription;
        protected Literal ltLanguage;
        protected DropDownList ddlLanguage;
        protected Literal ltPosition;
        protected TextBox txtPosition;
        protected RangeValidator ranPosition;
        protected Button btnSave;
        protected Button btnCancel;
        protected Button btnDelete;
        protected Button btnRefresh;
        protected GridView gvImages;
        protected Panel pnlComfirmDelete;
        protected Label lblConfirmDelete;
        protected ImageButton ImageButton4;
        protected Literal lblConfirmDeleteEntry;
        protected Button btnComfirmDelete_Delete;
        protected Button btnComfirmDelete_Cancel;

        /// <summary>
        /// Only set in initLabelling on the first load and in Save, so other postback paths see no
        /// instance unless one of these ran in the same request.
        /// </summary>
        protected Renmenex.Labelling.Labelling CULabelling;
        /// <summary>
        /// Refreshed from the hosting page on every load and again in loadImageList and Save.
        /// </summary>
        public int currentLanguage;
        public int currentProductID;

        /// <summary>
        /// Thumbnail width read from the "PROD_Image_Size_ProductMnt" setting; 0 until initAll has
        /// stored a value.
        /// </summary>
        public int _DefaultWidth
        {
            get
            {
                if (this.ViewState["_DefaultWidth"] != null)
                {
                    return Convert.ToInt32(this.ViewState["_DefaultWidth"]);
                }
                else
                {
                    return 0;
                }
            }
            set
            {
                this.ViewState["_DefaultWidth"] = value;
            }
        }

        public int _DefaultHeight
        {
            get
            {
                if (this.ViewState["_DefaultHeight"] != null)
                {
                    return Convert.ToInt32(this.ViewState["_DefaultHeight"]);
                }
                else
                {
                    return 0;
                }
            }
            set
            {
                this.ViewState["_DefaultHeight"] = value;
            }
        }

        /// <summary>
        /// Relative base path used for grid thumbnail URLs, built in initAll by prefixing the
        /// configured path with "../../../"; empty until set.
        /// </summary>
        public string _DefaultImagePath
        {
            get
            {
                if (this.ViewState["_DefaultImagePath"] != null)
                {
                    return this.ViewState["_DefaultImagePath"].ToString();
                }
                else
                {
                    return "";
                }
            }
            set
            {
                this.ViewState["_DefaultImagePath"] = value.ToString();
            }
        }

        /// <summary>
        /// Placeholder image URL shown when no image file is chosen or found; set per language in
        /// initLabelling.
        /// </summary>
        public string _DefaultImageURL
        {
            get
            {
                if (this.ViewState["_DefaultImageURL"] != null)
                {
                    return this.ViewState["_DefaultImageURL"].ToString();
                }
                else
                {
                    return "";
                }
            }
            set
            {
                this.ViewState["_DefaultImageURL"] = value.ToString();
            }
        }

        /// <summary>
        /// True only when a stored true value exists; LoadDetail sets it when the loaded record
        /// belongs to another language and must be saved as a separate record.
        /// </summary>
        public bool _SaveAsNewRecord
        {
            get
            {
                if (this.ViewState["_SaveAsNewRecord"] != null && Convert.ToBoolean(this.ViewState["_SaveAsNewRecord"]) == true)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
            set
            {
                this.ViewState["_SaveAsNewRecord"] = value;
            }
        }

        protected void Page_Load(object sender, EventArgs e)
        {
            // The casts require the control to sit on a ProductDetails page; any other host page
            // makes them throw InvalidCastException.
            currentProductID = ((ProductDetails)(this.Page))._ProductId;
            currentLanguage = ((ProductDetails)(this.Page))._LanguageID;

            // Labels and lists are built only on the first request; on postbacks the controls and
            // ViewState keep their state.
            if (!this.IsPostBack)
            {
                this.initLabelling();

                this.initAll();
            }
        }

        private void initLabelling()
        {
            CULabelling = new Renmenex.Labelling.Labelling(Identity.UILanguageId);
            ltImage.Text = CULabelling.getString("PROD_Image");
            ltDescription.Text = CULabelling.getString("PROD_Caption");
            ltPosition.Text = CULabelling.getString("PROD_Position");
            ltLanguage.Text = CULabelling.getString("PROD_Language");
            btnNewEntry.Text = CULabelling.getString("PROD_NewEntry");
            btnCancel.Text = CULabelling.getString("PROD_Cancel");
            btnDelete.Text = CULabelling.getString("PROD_Delete");
            btnSave.Text = CULabelling.getString("PROD_Save");
            ranPosition.ErrorMessage = CULabelling.getString("PROD_CorrectVal");
            rfvProductImageID.ErrorMessage = CULabelling.getString("PROD_CorrectVal");
            // The indices must match the order of the grid's columns in markup; reordering columns
            // would put headers on the wrong columns.
            gvImages.Columns[0].HeaderText = CULabelling.getString("PROD_Pos");
            gvImages.Columns[1].HeaderText = CULabelling.getString("PROD_Image");
            gvImages.Columns[2].HeaderText = CULabelling.getString("PROD_ImageCaption");
            gvImages.Columns[3].HeaderText = CULabelling.getString("PROD_Image");
            lblConfirmDelete.Text = CULabelling.getString("PROD_Delete");
            this.lblConfirmDeleteEntry.Text = CULabelling.getString("PROD_ConfirmDeleteEntry");
            this.btnComfirmDelete_Delete.Text = CULabelling.getString("PROD_Delete");
            this.btnComfirmDelete_Cancel.Text = CULabelling.getString("PROD_Cancel");

            string defaultLanguage = Utility.GetLanguageKey(currentLanguage).Trim();
            // Falls back to "de" when no key is found, so with key "en" the URL is
            // "../../img/uploadimage_en.gif" and with an empty key it is
            // "../../img/uploadimage_de.gif".
            if (defaultLanguage == "")
            {
                defaultLanguage = "de";
            }

            this._DefaultImageURL = "../../img/uploadimage_" + defaultLanguage + ".gif";
            imgImage.ImageUrl = this._DefaultImageURL;
        }

        private void initAll()
        {
            int height = 0;
            int width = 0;
            // Fills width and height through the ref parameters; they stay 0 if the setting gives
            // nothing.
            Utility.GetHeightWidth("PROD_Image_Size_ProductMnt", ref width, ref height);
            _DefaultHeight = height;
            _DefaultWidth = width;
            this._DefaultImagePath = Utility.GetSettingValue("PROD_Image_Path_ProductMnt");
            this._DefaultImagePath = Utility.ConCatPath("../../../", this._DefaultImagePath);

            // The language-setting options are read for the page's language and feed the dropdown
            // whose value Save stores on the record.
            Model_PROD_code_ImageLangSetting langItem = new Model_PROD_code_ImageLangSetting();
            langItem.__fk_language_id = ((ProductDetails)(this.Page))._LanguageID;
            ddlLanguage.DataSource = langItem._ReadAll();
            ddlLanguage.DataTextField = "ImageLangSetting_Name";
            ddlLanguage.DataValueField = "PROD_code_ImageLangSetting_id";
            ddlLanguage.DataBind();

            // The grid must be bound before the detail branch, because a new entry takes its
            // default position from the row count: with 3 rows the new position is 4.
            this.loadImageList();

            ulInput.Visible = false;
            this._SaveAsNewRecord = false;

            // A positive detail ID loads that record, a negative one opens an empty form for a new
            // entry, and 0 leaves the form hidden.
            int detailId = ((ProductDetails)(this.Page))._DetailID;
            if (detailId > 0)
            {
                this.LoadDetail(detailId, langItem.__fk_language_id);
            }
            else if (detailId < 0)
            {
                this.txtPosition.Text = (this.gvImages.Rows.Count + 1).ToString();
                ulInput.Visible = true;
                btnSave.Enabled = true;
                btnCancel.Enabled = true;
            }

            //--Show message--
            string msg = "";
            if (!string.IsNullOrEmpty(Request.QueryString["msg"]))
            {
                // Lowercased so "OK" and "ok" select the same case.
                msg = Request.QueryString["msg"].ToLower();
            }
            switch (msg)
            {
                case "ok":
                    // The success message names the entry, so it is only shown when a detail ID is
                    // present.
                    if (detailId > 0)
                    {
                        lblMessage.Text = CULabelling.getString("PROD_Entry") + " " + detailId.ToString() + " " + CULabelling.getString("PROD_SavedSuccessfully");
                    }
                    break;
                case "exist":
                    lblMessage.Text = CULabelling.getString("PROD_EntryExist");
                    break;
                case "delete":
                    lblMessage.Text = CULabelling.getString("PROD_EntryWasDeleted");
                    // Only the deletion message is coloured red; ClearTextbox and Save clear these
                    // attributes again.
                    this.lblMessage.Attributes.Add("style", "color:red;");
                    break;
                case "error":
                    lblMessage.Text = CULabelling.getString("PROD_SaveDataError");
                    break;
                default:
                    break;
            }
        }

        private void loadImageList()
        {
            int productId = ((ProductDetails)(this.Page))._ProductId;
            this.currentLanguage = ((ProductDetails)(this.Page))._LanguageID;
            // Without a product ID the grid is not bound and the new-entry button keeps its markup
            // state.
            if (productId > 0)
            {
                btnNewEntry.Enabled = true;
                Model_PROD_base_Product_Image item = new Model_PROD_base_Product_Image();
                gvImages.DataSource = item._GetImageByProductID(productId, currentLanguage);
                gvImages.DataBind();
            }
        }

        /// <summary>
        /// Resets the form to an empty, hidden state with the placeholder image and the next free
        /// position, and clears any message.
        /// </summary>
        private void ClearTextbox()
        {
            txtProductImageID.Text = "";
            txtImageName.Text = "";
            imgImage.ImageUrl = this._DefaultImageURL;
            txtDescription.Text = "";
            txtPosition.Text = (this.gvImages.Rows.Count + 1).ToString();
            ulInput.Visible = false;
            btnSave.Enabled = false;
            btnCancel.Enabled = false;
            btnDelete.Enabled = false;
            pnlComfirmDelete.Visible = false;

            lblMessage.Text = "";
            this.lblMessage.Attributes.Clear();
        }

        /// <summary>
        /// Shows the thumbnail for a stored file name, or the placeholder when the name is empty or
        /// the sized file is missing on disk.
        /// </summary>
        private void SetImageObject(string realFileName)
        {
            if (string.IsNullOrEmpty(realFileName))
            {
                imgImage.ImageUrl = this._DefaultImageURL;
                return;
            }
            string imgPath = Utility.GetSettingValue("PROD_Image_Path_ProductMnt");
            imgPath = Utility.ConCatPath("~", imgPath);
            // The file name gets the default height and width added, the same order the grid uses,
            // so both point to the same sized file.
            imgPath = Utility.ConCatPath(imgPath, Utility.AddHeightWidthToFileName(realFileName, this._DefaultHeight, this._DefaultWidth));
            // The app-relative path is mapped to a physical path only to test that the file
            // exists; the ImageUrl keeps the "~" form.
            string pathIns = Server.MapPath(imgPath);
            if (File.Exists(pathIns))
            {
                imgImage.ImageUrl = imgPath;
            }
            else
            {
                imgImage.ImageUrl = this._DefaultImageURL;
            }
        }

        private void LoadDetail(int id, int languageID)
        {
            Model_PROD_base_Product_Image item = new Model_PROD_base_Product_Image();
            // When the read fails nothing changes and the form stays hidden.
            if (item._Read(id, languageID))
            {
                txtProductImageID.Text = item.__PROD_base_Product_Image_id.ToString();
                txtImageName.Text = item.__ImageName;
                this.SetImageObject(txtImageName.Text);
                txtDescription.Text = item.__Description;
                txtPosition.Text = item.__position.ToString();
                Utility.SetValueToDropDown(ddlLanguage, item.__fk_PROD_code_ImageLangSetting_id.ToString());
                ulInput.Visible = true;
                btnSave.Enabled = true;
                btnCancel.Enabled = true;
                btnDelete.Enabled = true;
                pnlComfirmDelete.Visible = false;

                // A record stored for another language with the LANGUAGE_ONLY setting is not
                // overwritten: Save then skips copying the ID from the text box, so a separate
                // record is saved for the current language.
                if (item.__fk_language_id != ((ProductDetails)(this.Page))._LanguageID
                    && item.__fk_PROD_code_ImageLangSetting_id == Setting.LANGUAGE_ONLY)
                {
                    _SaveAsNewRecord = true;
                }
            }
        }

        protected void btnSave_Click(object sender, EventArgs e)
        {
            this.Save();
        }

        protected void btnNewEntry_Click(object sender, EventArgs e)
        {
            Utility.Redirect(this.Page, "-1", "");
        }

        protected void btnCancel_Click(object sender, EventArgs e)
        {
            Utility.Redirect(this.Page, "", "");
        }

        protected void btnDelete_Click(object sender, EventArgs e)
        {
            this.ShowConfirmDeletePanel(true);
        }


        protected void btnRefresh_Click(object sender, EventArgs e)
        {
            this.SetImageObject(this.txtImageName.Text);
        }

        protected void gvImages_RowDataBound(object sender, GridViewRowEventArgs e)
        {
            // Header and footer rows have no data item, so only data rows get a thumbnail.
            if (e.Row.RowType == DataControlRowType.DataRow)
            {
                DataRowView row = (DataRowView)e.Row.DataItem;

                Image img = (Image)e.Row.FindControl("imgDetail");
                img.Height = _DefaultHeight;
                img.Width = _DefaultWidth;
                if (row["ImageName"] != DBNull.Value)
                {
                    string path = Utility.ConCatPath(_DefaultImagePath, Utility.AddHeightWidthToFileName(row["ImageName"].ToString(), _DefaultHeight, _DefaultWidth));
                    // Backslashes from path joining are turned into forward slashes so the result
                    // works as a URL.
                    img.ImageUrl = path.Replace('\\', '/');
                }
            }
            if (e.Row.DataItemIndex > -1)
            {
                // Clicking anywhere in a row posts back "Select$<row index>", which raises
                // gvImages_SelectedIndexChanging for that row.
                e.Row.Attributes["onclick"] = Page.ClientScript.GetPostBackClientHyperlink(this.gvImages, "Select$" + e.Row.RowIndex);
            }
        }

        protected void gvImages_SelectedIndexChanging(object sender, GridViewSelectEventArgs e)
        {
            // The record ID comes from the hidden field in the selected row and is passed to
            // Utility.Redirect as the detail ID.
            HiddenField hf = ((HiddenField)gvImages.Rows[e.NewSelectedIndex].FindControl("hfID"));
            Utility.Redirect(this.Page, hf.Value, "");
            this.txtProductImageID.Text = hf.Value;
        }

        //--ICooperate--
        public bool IsValidate()
        {
            // A hidden form has nothing to check and counts as valid.
            if (ulInput.Visible == false)
            {
                return true;
            }
            if (txtImageName.Text.Trim() == "")
            {
                return false;
            }
            int pos = 0;
            if (!int.TryParse(txtPosition.Text.Trim(), out pos))
            {
                return false;
            }
            // Position must be 1 to 999: "0" and "1000" fail, "999" passes, and non-numeric text
            // already failed above.
            if (pos <= 0 || pos >= 1000)
            {
                return false;
            }
            else
            {
                return true;
            }
        }

        public bool Save()
        {
            // Returns true without saving when the form is hidden, so a caller saving several
            // controls is not blocked by this one.
            if (ulInput.Visible == false)
            {
                return true;
            }

            bool result = false;
            bool deleted = false;
            bool exist = false;

            this.currentLanguage = ((ProductDetails)(this.Page))._LanguageID;
            // Messages here use the product's language, unlike initLabelling, which uses the UI
            // language.
            CULabelling = new Renmenex.Labelling.Labelling(currentLanguage);

            lblMessage.Text = "";
            this.lblMessage.Attributes.Clear();

            Model_PROD_base_Product_Image item = new Model_PROD_base_Product_Image();

            item.__fk_PROD_base_Product_id = ((ProductDetails)(this.Page))._ProductId;
            item.__fk_PROD_code_ImageLangSetting_id = Utility.ToInt32(ddlLanguage, Setting.LANGUAGE_ONLY);
            item.__fk_Contact_Id_Created = Utility.GetLoginUserID(Request);
            item.__fk_Contact_Id_Modified = Utility.GetLoginUserID(Request);
            item.__ImageName = txtImageName.Text;
            item.__Description = txtDescription.Text.Trim();
            // With LANGUAGE_IDENTICAL the record is stored under the default language setting; any
            // other choice stores it under the page's current language.
            item.__fk_language_id = (item.__fk_PROD_code_ImageLangSetting_id == Setting.LANGUAGE_IDENTICAL ? UtilCommon.GetSettingDefaultLanguage() : currentLanguage);
            int pos = 0;
            // A position that fails to parse is saved as 0.
            int.TryParse(txtPosition.Text, out pos);
            item.__position = pos;

            int productImageId = 0;
            if (_SaveAsNewRecord == false)
            {
                int.TryParse(txtProductImageID.Text, out productImageId);
                item.__PROD_base_Product_Image_id = productImageId;
            }

            // Checks for another record of this product with the same image name, passing the
            // record's own ID along.
            exist = item._IsExist(item.__PROD_base_Product_Image_id, item.__fk_PROD_base_Product_id, item.__ImageName);
            // For an existing record, a re-read that finds it hidden or missing marks it deleted,
            // so the save is refused.
            if (!exist && productImageId > 0)
            {
                Model_PROD_base_Product_Image _item = new Model_PROD_base_Product_Image();
                _item.__PROD_base_Product_Image_id = productImageId;
                if (_item._Read(productImageId))
                {
                    deleted = _item.__hide;
                }
                else
                {
                    deleted = true;
                }
            }
            // Saving happens only when no duplicate and no deletion were found; the ID box then
            // holds the saved record's ID.
            if (!exist && !deleted)
            {
                result = item._Save();
                txtProductImageID.Text = item.__PROD_base_Product_Image_id.ToString();
            }
            // The outcome order is success, duplicate, deleted, then generic error; each passes
            // the matching status word to Utility.Redirect.
            if (result)
            {
                Utility.Redirect(this.Page, item.__PROD_base_Product_Image_id.ToString(), "ok");
            }
            else if (exist)
            {
                Utility.Redirect(this.Page, item.__PROD_base_Product_Image_id.ToString(), "exist");
            }
            else if (deleted)
            {
                Utility.Redirect(this.Page, item.__PROD_base_Product_Image_id.ToString(), "delete");
            }
            else
            {
                Utility.Redirect(this.Page, item.__PROD_base_Product_Image_id.ToString(), "error");
            }
            
            return result;
        }

        /// <summary>
        /// Reload and Clear both rebuild the whole control through initAll and always report
        /// success.
        /// </summary>
        public bool Reload()
        {
            this.initAll();
            return true;
        }

        public bool Clear()
        {
            this.initAll();
            return true;
        }

        protected void btnComfirmDelete_Delete_Click(object sender, EventArgs e)
        {
            // Nothing is deleted when no record is loaded; the panel is still hidden at the end.
            if (!string.IsNullOrEmpty(this.txtProductImageID.Text))
            {
                Model_PROD_base_Product_Image item = new Model_PROD_base_Product_Image();
                // The delete call is given the record ID, the product ID and the modifying user
                // from the login.
                item.__fk_Contact_Id_Modified = Utility.GetLoginUserID(Request);
                int productImageId = 0;
                int.TryParse(this.txtProductImageID.Text, out productImageId);
                item.__PROD_base_Product_Image_id = productImageId;
                item.__fk_PROD_base_Product_id = ((ProductDetails)(this.Page))._ProductId;
                if (item._Delete())
                {
                    Utility.Redirect(this.Page, "", "delete");
                }
                // The grid is rebound and the form reset so the removed image disappears from
                // both.
                this.loadImageList();
                this.ClearTextbox();
            }
            this.pnlComfirmDelete.Visible = false;
        }

        protected void btnComfirmDelete_Cancel_Click(object sender, EventArgs e)
        {
            this.ShowConfirmDeletePanel(false);
        }

        /// <summary>
        /// While the confirmation panel is shown, Save, Cancel and Delete are disabled so only the
        /// confirm buttons can act; hiding it enables them again.
        /// </summary>
        private void ShowConfirmDeletePanel(bool isShow)
        {
            pnlComfirmDelete.Visible = isShow;

            //--Disable Buttons--
            this.btnSave.Enabled = !isShow;
            this.btnCancel.Enabled = !isShow;
            this.btnDelete.Enabled = !isShow;
        }
    }
}
