//----------  System  ----------------------------------------------//
using System;
using System.Collections.Generic;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Data;
using System.Data.SqlClient;
using System.IO;

//----------  Backoffice Components ---------------------------------//
using Renmenex.Labelling;
using Renmenex.Product;


namespace Renmenex.ProductAdmin
{
    /// <summary>
    /// Edits the certificates linked to one product inside the ProductDetails page, reading
    /// product, language and detail id from that page. gvCertificates lists the links, ulInput
    /// edits one, and pnlSearchCertificate/gvAddCertificate let the user pick a certificate. Save,
    /// delete, new and cancel all end in Utility.Redirect with a detail id and a msg value, which
    /// initAll reads back on the next first load.
    /// </summary>
    public class pd_Certificates : System.Web.UI.UserControl, ICooperate
    {
        /// <summary>
        /// Fields do not survive postbacks, so this is null after the first request; Save, the
        /// pager and the search recreate it before use.
        /// </summary>
        protected Renmenex.Labelling.Labelling CULabelling;

        //--------  ICooperate Properties --------------//
        public int currentLanguage;
        /// <summary>
        /// Set from the host page in Page_Load; loadCertificateList declares a local of the same
        /// name instead of using this field.
        /// </summary>
        public int currentProductID;

        //--------  Controls --------------//
        protected Label lblMessage;
        protected Button btnNewEntry;
        protected Panel pnFields;
        protected HiddenField hfProductCertificateID;
        protected TextBox txtCertificateID;
        protected HtmlGenericControl ulInput;
        protected Literal ltImage;
        protected LinkButton lnkSelectCertificate;
        protected Image imgImage;
        protected RequiredFieldValidator rfvCertificateID;
        protected Literal ltDescription;
        protected TextBox txtDescription;
        protected Literal ltPosition;
        protected TextBox txtPosition;
        protected RangeValidator ranPosition;
        protected Button btnSave;
        protected Button btnCancel;
        protected Button btnDelete;
        protected GridView gvCertificates;
        protected Panel pnlComfirmDelete;
        protected Label lblConfirmDelete;
        protected ImageButton ImageButton4;
        protected Literal lblConfirmDeleteEntry;
        protected Button btnComfirmDelete_Delete;
        protected Button btnComfirmDelete_Cancel;
        protected Panel pnlSearchCertificate;
        protected ImageButton ImageButton1;
        protected Label lblCertificateSearch;
        protected Literal lblAddCertificate_FoundEntries;
        protected GridView gvAddCertificate;
        protected Button btnSearchCertificateCancel;

        //--------  ICooperate Properties As Public Variable--------------//
        public int _DefaultWidth
        {
            // Kept in ViewState so the certificate image size set in initAll survives postbacks; 0
            // when never set.
            get
            {
                if (this.ViewState["_DefaultWidth"] != null)
                    return Convert.ToInt32(this.ViewState["_DefaultWidth"]);
                return 0;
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
                    return Convert.ToInt32(this.ViewState["_DefaultHeight"]);
                return 0;
            }
            set
            {
                this.ViewState["_DefaultHeight"] = value;
            }
        }
        public string _DefaultImagePath
        {
            // Relative folder for grid thumbnails, built in initAll with a "../../../" prefix;
            // empty string when unset.
            get
            {
                if (this.ViewState["_DefaultImagePath"] != null)
                    return this.ViewState["_DefaultImagePath"].ToString();
                return "";
            }
            set
            {
                this.ViewState["_DefaultImagePath"] = value.ToString();
            }
        }
        public string _DefaultImageURL
        {
            // Placeholder image URL set in initLabelling; used whenever a certificate has no image
            // or its file is missing.
            get
            {
                if (this.ViewState["_DefaultImageURL"] != null)
                    return this.ViewState["_DefaultImageURL"].ToString();
                return "";
            }
            set
            {
                this.ViewState["_DefaultImageURL"] = value.ToString();
            }
        }

        //-------- Page Events  Load ------------//
        protected void Page_Load(object sender, EventArgs e)
        {
            // Hard casts to ProductDetails, so hosting this control on any other page throws
            // InvalidCastException.
            currentProductID = ((ProductDetails)Page)._ProductId;
            currentLanguage = ((ProductDetails)Page)._LanguageID;

            // Labels and data are bound only on the first request; on postbacks the controls keep
            // their values from ViewState.
            if (!this.IsPostBack)
            {
                // initLabelling must run before initAll, because initAll writes messages through
                // CULabelling.
                initLabelling();
                initAll();
            }
        }

        //--------  initLabelling --------//
        private void initLabelling()
        {
            // Labels use the logged-in user's UI language, not the product content language held
            // in currentLanguage.
            CULabelling = new Renmenex.Labelling.Labelling(ContentUpdate.Identity.UILanguageId);
            //---------  Certificates ------//
            ltImage.Text = CULabelling.getString("PROD_Image");
            ltDescription.Text = CULabelling.getString("PROD_Document");
            ltPosition.Text = CULabelling.getString("PROD_Position");
            //------  Buttons -------//
            btnNewEntry.Text = CULabelling.getString("PROD_NewEntry");
            btnCancel.Text = CULabelling.getString("PROD_Cancel");
            btnDelete.Text = CULabelling.getString("PROD_Delete");
            btnSave.Text = CULabelling.getString("PROD_Save");
            //------  Validator ------//
            ranPosition.ErrorMessage = CULabelling.getString("PROD_CorrectVal");
            rfvCertificateID.ErrorMessage = CULabelling.getString("PROD_CorrectVal");
            //-------  GridView -------//
            gvCertificates.Columns[0].HeaderText = CULabelling.getString("PROD_Pos");
            gvCertificates.Columns[1].HeaderText = CULabelling.getString("PROD_Certificate");
            gvCertificates.Columns[2].HeaderText = CULabelling.getString("PROD_LabelOfCertificate");
            //-------  ConfirmDelete -------//
            lblConfirmDelete.Text = CULabelling.getString("PROD_Delete");
            lblConfirmDeleteEntry.Text = CULabelling.getString("PROD_ConfirmDeleteEntry");
            btnComfirmDelete_Delete.Text = CULabelling.getString("PROD_Delete");
            btnComfirmDelete_Cancel.Text = CULabelling.getString("PROD_Cancel");

            //------- Search Certificates ------//
            btnSearchCertificateCancel.Text = " " + CULabelling.getString("PROD_Cancel") + " ";
            lblCertificateSearch.Text = CULabelling.getString("PROD_Certificate");
            gvAddCertificate.Columns[0].HeaderText = "ID";
            gvAddCertificate.Columns[1].HeaderText = CULabelling.getString("PROD_Certificate");
            gvAddCertificate.Columns[2].HeaderText = CULabelling.getString("PROD_LabelOfCertificate");

            //-------  Initial Path ---------//
            string langkey = Utility.GetLanguageKey(currentLanguage).Trim();
            if (langkey == "")
                langkey = "de";
            _DefaultImageURL = "../../img/uploadimage_" + langkey + ".gif";
            imgImage.ImageUrl = _DefaultImageURL;
        }

        //---------  initAll ---------//
        private void initAll()
        {
            int defaultWidth = 0;
            int defaultHeight = 0;

            // Fills both values by ref from the "PROD_Certificate_Size_ProductMnt" setting; they
            // are stored in ViewState for the thumbnail code.
            Utility.GetHeightWidth("PROD_Certificate_Size_ProductMnt", ref defaultHeight, ref defaultWidth);
            this._DefaultHeight = defaultHeight;
            this._DefaultWidth = defaultWidth;

            _DefaultImagePath = Utility.GetSettingValue("PROD_Certificate_Path_ProductMnt");
            // Prefixes the configured folder with "../../../" so grid image URLs resolve relative
            // to this page.
            _DefaultImagePath = Utility.ConCatPath("../../../", _DefaultImagePath);

            //-------  load List
            loadCertificateList();

            //------- Input panel ------//
            ulInput.Visible = false;

            //--------  Load detailID
            int detailID = ((ProductDetails)Page)._DetailID;
            // A positive id loads that link into the form. A negative id, such as the "-1" sent by
            // btnNewEntry, opens an empty form. Zero leaves the form hidden.
            if (detailID > 0)
            {
                LoadDetail(detailID);
            }
            else if (detailID < 0)
            {
                // Suggests the next position after the listed rows: with 3 links listed, the new
                // entry gets 4.
                txtPosition.Text = (gvCertificates.Rows.Count + 1).ToString();
                ulInput.Visible = true;
                btnSave.Enabled = true;
                btnCancel.Enabled = true;
            }

            string msg = "";
            // The msg query value is lowercased, so "OK" and "ok" behave the same; unknown values
            // show nothing.
            if (!String.IsNullOrEmpty((Request.QueryString["msg"])))
                msg = Request.QueryString["msg"].ToLower();

            if (msg == "ok")
            {
                // The success text names the saved entry, e.g. "… 17 …", and is shown only when an
                // id came back.
                if (detailID > 0)
                    lblMessage.Text = CULabelling.getString("PROD_Entry") + " " + detailID.ToString() + " " + CULabelling.getString("PROD_SavedSuccessfully");
            }
            else if (msg == "delete")
            {
                lblMessage.Text = CULabelling.getString("PROD_EntryWasDeleted");
                lblMessage.Attributes.Add("style", "color:red;");

            }
            else if (msg == "error")
                lblMessage.Text = CULabelling.getString("PROD_SaveDataError");
        }

        //-------- loadCertificateList ---------//
        private void loadCertificateList()
        {
            // This local shadows the field. With no positive product id, the grid stays unbound
            // and btnNewEntry is not enabled here.
            int currentProductID = ((ProductDetails)Page)._ProductId;

            if (currentProductID > 0)
            {
                btnNewEntry.Enabled = true;
                Model_PROD_base_Product_Certificate relation = new Model_PROD_base_Product_Certificate();
                relation.__fk_language_id =((ProductDetails)Page)._LanguageID;
                gvCertificates.DataSource = relation._GetCertificatesByProductID(currentProductID);
                gvCertificates.DataBind();
            }
        }

        //--------  ClearTextbox ---------//
        private void ClearTextbox()
        {
            // Resets the form to the new-entry state: next position, placeholder image, hidden
            // input, disabled buttons and an unstyled message.
            hfProductCertificateID.Value = "";
            txtCertificateID.Text = "";
            imgImage.ImageUrl = this._DefaultImageURL;
            txtDescription.Text = "";
            txtPosition.Text = (gvCertificates.Rows.Count + 1).ToString();

            ulInput.Visible = false;
            btnSave.Enabled = false;
            btnCancel.Enabled = false;
            btnDelete.Enabled = false;
            pnlComfirmDelete.Visible = false;

            lblMessage.Text = "";
            lblMessage.Attributes.Clear();
        }

        //------- SetImageObject ---------//
        private void SetImageObject(string realFileName)
        {
            // With no file name, shows the placeholder.
            if (String.IsNullOrEmpty(realFileName))
            {
                imgImage.ImageUrl = _DefaultImageURL;
                return;
            }

            // Builds a "~"-rooted path with the size-suffixed file name. Server.MapPath resolves
            // it to disk, and the placeholder is used when that file does not exist.
            string imgpath = Utility.GetSettingValue("PROD_Certificate_Path_ProductMnt");
            imgpath = Utility.ConCatPath("~", imgpath);
            imgpath = Utility.ConCatPath(imgpath, Utility.AddHeightWidthToFileName(realFileName,this._DefaultHeight, this._DefaultWidth));

            string checkpath = Server.MapPath(imgpath);
            if (File.Exists(checkpath))
            {
                imgImage.ImageUrl = imgpath;
            }
            else
                imgImage.ImageUrl = this._DefaultImageURL;
        }

        //------- LoadDetail -----------//
        private void LoadDetail(int id)
        {
            Model_PROD_base_Product_Certificate relation = new Model_PROD_base_Product_Certificate();
            relation.__fk_language_id = ((ProductDetails)Page)._LanguageID;

            // If the read fails, the form stays hidden as initAll left it.
            if (relation._Read(id) == true)
            {
                hfProductCertificateID.Value = relation.__PROD_base_Product_Certificate_id.ToString();
                txtCertificateID.Text = relation.__fk_PROD_code_Certificate_id.ToString();
                SetImageObject(relation.__imageName);

                txtDescription.Text = relation.__certificateName;
                txtPosition.Text = relation.__position.ToString();

                //--------- Select  > panel input --------//
                ulInput.Visible = true;
                btnSave.Enabled = true;
                btnCancel.Enabled = true;
                btnDelete.Enabled = true;
                pnlComfirmDelete.Visible = false;
            }
        }

        //--------  btnSave_Click ------//
        protected void btnSave_Click(object sender, EventArgs e)
        {
            Save();
        }

        //------  New Entry  ---------//
        protected void btnNewEntry_Click(object sender, EventArgs e)
        {
            // Redirecting with detail id "-1" makes initAll open the empty new-entry form.
            Utility.Redirect(this.Page, "-1", "");
        }

        //------- Cancel ----------//
            protected void btnCancel_Click(object sender, EventArgs e)
        {
            // An empty detail id reloads the control with only the list shown.
            Utility.Redirect(this.Page, "", "");
        }


        //----- Show ConfirmDelete Panel ---------//
        protected void btnDelete_Click(object sender, EventArgs e)
        {
           ShowConfirmDeletePanel(true);
        }

        //------- gvCertificates_RowDataBound -------//
        protected void gvCertificates_RowDataBound(object sender, GridViewRowEventArgs e)
        {
            DataRowView drv;
            if (e.Row.RowType == DataControlRowType.DataRow)
            {
                drv = (DataRowView)e.Row.DataItem;
                Image img = (Image)e.Row.FindControl("imgDetail");

                // Thumbnails are half the configured size with integer division, e.g. 201×100
                // becomes 100×50.
                img.Height = _DefaultHeight / 2;
                img.Width = _DefaultWidth / 2;

                // "ImageName" and "imageName" name the same column, because DataTable column
                // lookup falls back to a case-insensitive match.
                if (drv["ImageName"] != DBNull.Value)
                {
                    string fname = Utility.ConCatPath(this._DefaultImagePath, Utility.AddHeightWidthToFileName(drv["imageName"].ToString(), this._DefaultHeight, this._DefaultWidth));
                    // Backslashes from path joining are turned into forward slashes so the value
                    // works as a URL.
                    img.ImageUrl = fname.Replace('\\', '/');
                }
            }

            // DataItemIndex is -1 for header and footer rows, so only data rows become clickable.
            // Their onclick posts "Select$rowIndex", which raises SelectedIndexChanging.
            if (e.Row.DataItemIndex > -1)
            {
                e.Row.Attributes["onclick"] = Page.ClientScript.GetPostBackClientHyperlink(gvCertificates, "Select$" + e.Row.RowIndex.ToString());
            }
        }

        protected void gvCertificates_SelectedIndexChanging(object sender, GridViewSelectEventArgs e)
        {
            // Instead of loading the row in this postback, it redirects with the row's relation
            // id, so LoadDetail fills the form on the next load.
            HiddenField hidValue = (HiddenField)gvCertificates.Rows[e.NewSelectedIndex].FindControl("hfPROD_base_Product_Certificate_id");
            Utility.Redirect(this.Page, hidValue.Value, "");
        }

        //--------  Validate ---------//
        public bool IsValidate()
        {
            // A hidden form counts as valid. Otherwise a certificate id is required and the
            // position must be an integer from 1 to 999, so "0", "1000" or "abc" fail.
            if (!ulInput.Visible)
                return true;

            if (txtCertificateID.Text.Trim() == "")
            {
                return false;
            }

            int i = 0;
            if (int.TryParse(txtPosition.Text.Trim(), out i) == false)
                return false;

            if (i <= 0 || i >= 1000)
                return false;

            return true;
        }

        //----------  Save --------//
        public bool Save()
        {
            // With the form hidden there is nothing to save, and true is returned without touching
            // the database.
            if (!ulInput.Visible)
                return true;
         
            bool blnResult = false;
            bool blnHide = false;

            currentLanguage = ((ProductDetails)Page)._LanguageID;
            // Labels are recreated with the product's content language, because CULabelling is
            // null on postbacks.
            CULabelling = new Renmenex.Labelling.Labelling(currentLanguage);

            lblMessage.Text = "";
            lblMessage.Attributes.Clear();

            //--------  step0 define model -------- //
            Model_PROD_base_Product_Certificate relation = new Model_PROD_base_Product_Certificate();

            //--------  step1 prepare fkeys -------- //
            relation.__fk_PROD_base_Product_id = ((ProductDetails)Page)._ProductId;
            relation.__active = true;
            relation.__fk_Contact_Id_Created = Utility.GetLoginUserID(Request);
            relation.__fk_Contact_Id_Modified = Utility.GetLoginUserID(Request);

            int iPos = 0;
            // An unparsable position leaves 0. The same applies to the id and certificate fields
            // below.
            int.TryParse(txtPosition.Text, out iPos);
            relation.__position = iPos;

            int itemID = 0;
            // An empty hidden field gives 0, which marks a new link; a positive value targets an
            // existing one.
            int.TryParse(hfProductCertificateID.Value, out itemID);
            relation.__PROD_base_Product_Certificate_id = itemID;

            int certificateTypeID = 0;
            int.TryParse(txtCertificateID.Text, out certificateTypeID);
            relation.__fk_PROD_code_Certificate_id = certificateTypeID;
      
            //----- check hide -------------//
            if (itemID > 0)
            {
                Model_PROD_base_Product_Certificate checkModel = new  Model_PROD_base_Product_Certificate();
                checkModel.__PROD_base_Product_Certificate_id = itemID;
                if (checkModel._Read(itemID))
                    blnHide = checkModel.__hide;
                else
                    blnHide = true;
            }

            if(!blnHide)
            {
                blnResult = relation._Save();
                // Writes back the id the model holds after _Save, so the redirect below carries
                // the stored record's id.
                hfProductCertificateID.Value = relation.__PROD_base_Product_Certificate_id.ToString();
            }

            // The redirect's msg becomes "ok", "delete" or "error", which initAll turns into the
            // matching message after reload.
            if (blnResult == true)
                Utility.Redirect(this.Page, relation.__PROD_base_Product_Certificate_id.ToString(), "ok");
            else if (blnHide)
                Utility.Redirect(this.Page, relation.__PROD_base_Product_Certificate_id.ToString(), "delete");
            else
                Utility.Redirect(this.Page, relation.__PROD_base_Product_Certificate_id.ToString(), "error");

            return blnResult;
        }

        //---------  Reload --------//
        public bool Reload()
        {
            // Reload and Clear both just rerun initAll, which rebinds the list and reapplies the
            // detail id from the page.
            initAll();
            return true;
        }

        //---------Clear ---------//
        public bool Clear()
        {
            initAll();
            return true;
        }

        //--------  btnComfirmDelete_Delete_Click  ----------// 
        protected void btnComfirmDelete_Delete_Click(object sender, EventArgs e)
        {
            // Deletes only when a link is loaded in the form. On success it redirects with
            // "delete"; otherwise the confirm panel is simply hidden.
            if (!String.IsNullOrEmpty(hfProductCertificateID.Value))
            {
                Model_PROD_base_Product_Certificate  relation = new Model_PROD_base_Product_Certificate();
                relation.__fk_Contact_Id_Modified = Utility.GetLoginUserID(Request);

                int itemID = 0;
                int.TryParse(hfProductCertificateID.Value, out itemID);
                relation.__PROD_base_Product_Certificate_id = itemID;
                // The product id is set alongside the link id, so the delete can be tied to the
                // current product.
                relation.__fk_PROD_base_Product_id = ((ProductDetails)Page)._ProductId;

                if (relation._Delete() == true)
                    Utility.Redirect(this.Page, "", "delete");
            }

            pnlComfirmDelete.Visible = false;
        }       

        
        //----------  btnComfirmDelete_Cancel_Click ----- //
        protected void btnComfirmDelete_Cancel_Click(object sender, EventArgs e)
        {
            ShowConfirmDeletePanel(false);
        }

        //---------- ShowConfirmDeletePanel ------// 
        private void ShowConfirmDeletePanel(bool isShow)
        {
            // The confirm panel and the edit buttons are mutually exclusive, so Save cannot be
            // clicked while a delete awaits confirmation.
            pnlComfirmDelete.Visible = isShow;
            btnSave.Enabled = !isShow;
            btnCancel.Enabled = !isShow;
            btnDelete.Enabled = !isShow;
        }

        //--------- lnkSelectCertificate_Click (SearchPanel)--------/
        protected void lnkSelectCertificate_Click(object sender, EventArgs e)
        {
            // Clears the current certificate choice and restarts the picker on its first page
            // before opening it.
            txtCertificateID.Text = "";
            gvAddCertificate.PageIndex = 0;
            SearchCertificateForAddRelation();
        } 
       
        
        //--------- btnSearchCertificateCancel_Click (SearchPanel)-------------//
        protected void btnSearchCertificateCancel_Click(object sender, EventArgs e)
        {
            pnlSearchCertificate.Visible = false; 
        }

        //---------- gvAddCertificate_RowDataBound --------- //
        protected void gvAddCertificate_RowDataBound(object sender, GridViewRowEventArgs e)
        {
            //-------- Row Select -----//
            if (e.Row.DataItemIndex > -1)
            {
                // Each data row posts "Select$rowIndex" when clicked, the same way the product
                // list does.
                e.Row.Attributes["onclick"] = Page.ClientScript.GetPostBackClientHyperlink(gvAddCertificate, "Select$" + e.Row.RowIndex.ToString());
            }

            if (e.Row.RowType == DataControlRowType.Pager)
            {
                // Recreated because CULabelling does not survive postbacks; the "PageLabel" text
                // is inserted before the pager links.
                this.CULabelling = new Renmenex.Labelling.Labelling(currentLanguage);
                Label l = new Label();
                l.Text = this.CULabelling.getString("PageLabel");
                l.CssClass = "GridPagerText";
                e.Row.Controls[0].Controls.AddAt(0, l);
            }

            DataRowView drv;
            if (e.Row.RowType == DataControlRowType.DataRow)
            {
                drv = (DataRowView)e.Row.DataItem;
                Image img = (Image)e.Row.FindControl("imgCertificate");

                img.Height = _DefaultHeight / 2;
                img.Width = _DefaultWidth / 2;

                if (drv["ImageName"] != DBNull.Value)
                {
                    string fname = Utility.ConCatPath(_DefaultImagePath, Utility.AddHeightWidthToFileName(drv["imageName"].ToString(), _DefaultHeight, _DefaultWidth));
                    img.ImageUrl = fname.Replace('\\', '/');
                }
                else
                {
                    // Unlike the product list, certificates without an image get the placeholder
                    // explicitly.
                    img.ImageUrl = _DefaultImageURL;
                }
            }
        }

        //------- SelectCertificateFromList -------//
        protected void gvAddCertificate_SelectedIndexChanging(object sender, GridViewSelectEventArgs e)
        {
            // Copies the picked certificate's id, name and image from hidden fields into the edit
            // form. Nothing is saved until Save runs.
            HiddenField hidValue = (HiddenField)gvAddCertificate.Rows[e.NewSelectedIndex].FindControl("hidCertificateID");
            txtCertificateID.Text = hidValue.Value;

            hidValue = (HiddenField)gvAddCertificate.Rows[e.NewSelectedIndex].FindControl("hidCertificateName");
            txtDescription.Text = hidValue.Value;

            hidValue = (HiddenField)gvAddCertificate.Rows[e.NewSelectedIndex].FindControl("hidImageName");
            SetImageObject(hidValue.Value);

            pnlSearchCertificate.Visible = false;
        }

        //------ gvAddCertificate_PageIndexChanging -------//
        protected void gvAddCertificate_PageIndexChanging(object sender, GridViewPageEventArgs e)
        {
            // Paging rebinds from a full re-read, because the grid's data is not kept between
            // postbacks.
            this.gvAddCertificate.PageIndex = e.NewPageIndex;
            SearchCertificateForAddRelation();
        }

        //--------  SearchCertificateForAddRelation (SearchPanel)--------/
        private void SearchCertificateForAddRelation()
        {
            Model_PROD_code_Certificate formats = new Model_PROD_code_Certificate();

            // Reads every certificate with no filter; the count shown is the total number of rows.
            DataTable tab =  formats._ReadAll();
            this.CULabelling = new Renmenex.Labelling.Labelling(currentLanguage);
            this.lblAddCertificate_FoundEntries.Text = this.CULabelling.getString("PROD_FoundEntries") + ": " + tab.Rows.Count.ToString();

            this.gvAddCertificate.DataSource = tab;
            this.gvAddCertificate.DataBind();

            this.pnlSearchCertificate.Visible = true;
        } 
        

    }//class
}
