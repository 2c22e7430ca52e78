/*
 * Lets an editor manage the specification rows of one product, a type plus a specification text
 * with a position, inside a host page cast to ProductDetails that supplies the product id, content
 * language and selected detail id. On first load it fills the labels, writes the known types and
 * specifications into client script arrays, binds the product's rows to the grid and, depending on
 * the detail id, opens an existing row, an empty form or no form. Saving first creates any typed
 * type or specification that has no id in its hidden field, then writes the row and redirects with
 * a status that initAll turns into a message. Deleting goes through a confirmation panel that
 * disables the other buttons while it is shown.
 */
using System;
using System.Data;
using System.Web;
using System.Web.UI.WebControls;


using Renmenex.ContentUpdate;
using Renmenex.Labelling;
using Renmenex.Product;
using Utility = Renmenex.Product.Utility;

namespace Renmenex.ProductAdmin
{
    public partial class pd_Specifications : System.Web.UI.UserControl, ICooperate
    {
        /// <summary>
        /// Created only in initLabelling on the first request and again in Save, so on other
        /// postbacks it stays null unless Save has run.
        /// </summary>
        protected Renmenex.Labelling.Labelling CULabelling = null;
        /// <summary>
        /// Content language taken from the host page, which differs from the UI language used for
        /// the labels in initLabelling.
        /// </summary>
        protected int currentLanguage;

        /// <summary>
        /// Everything is built on the first request only; on postbacks the controls keep their
        /// values through view state and the button handlers do the work.
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {
            // A postback skips both calls, so labels and script arrays are not rebuilt on
            // postbacks.
            if (!IsPostBack)
            {
                initLabelling();
                initAll();
            }
        }

        /// <summary>
        /// Rebuilds the whole control; Reload and Clear call it too, so it must work on postbacks
        /// and not only on first load.
        /// </summary>
        private void initAll()
        {
            initData();
            // Must run before the position default below, which counts the bound grid rows.
            loadProductSpecificationList();
            ulInput.Visible = false;
            var id = ((ProductDetails)Page)._DetailID;

            // A positive id opens that row, a negative id opens an empty form for a new row, and
            // zero leaves the form hidden.
            if (id > 0)
            {
                LoadDetail(id);
            } else if (id < 0)
            {
                // Proposes the next free position, e.g. with 3 bound rows the field shows 4.
                txtPosition.Text =  (gvSpecification.Rows.Count + 1).ToString();
                ulInput.Visible = true;
                btnSave.Enabled = true;
                btnCancel.Enabled = true;
            }

            string msg = "";
            if (!String.IsNullOrEmpty(Request.QueryString["msg"]))
                msg = Request.QueryString["msg"].ToLower();

            // The three cases match the status strings that Save and the delete handler pass to
            // Utility.Redirect.
            switch (msg)
            {
                case "ok":
                    if (id > 0)
                    {
                        lblMessage.Text = CULabelling.getString("PROD_Entry") + " " + id.ToString() + " " + CULabelling.getString("PROD_SavedSuccessfully");
                        // Returns early so the saved message is kept; with no positive id the ok
                        // status shows nothing.
                        return;
                    }
                    break;
                case "delete":
                    lblMessage.Text = CULabelling.getString("PROD_EntryWasDeleted");
                    lblMessage.Attributes.Add("style", "color:red;");
                    break;
                case "error":
                    lblMessage.Text = CULabelling.getString("PROD_SaveDataError");
                    break;
            }
        }

        /// <summary>
        /// Labels use the UI language from Identity, while currentLanguage keeps the content
        /// language of the host page.
        /// </summary>
        private void initLabelling()
        {
            currentLanguage = ((ProductDetails)Page)._LanguageID;
            CULabelling = new Renmenex.Labelling.Labelling(Identity.UILanguageId);

            ltType.Text = CULabelling.getString("PROD_Type");
            ltSpecification.Text = CULabelling.getString("PROD_Specification");
            ltPosition.Text = CULabelling.getString("PROD_Position");

            btnNewEntry.Text = CULabelling.getString("PROD_NewEntry");
            btnCancel.Text = CULabelling.getString("PROD_Cancel");
            btnDelete.Text = CULabelling.getString("PROD_Delete");
            btnSave.Text = CULabelling.getString("PROD_Save");
            ranPosition.ErrorMessage = CULabelling.getString("PROD_CorrectVal");
            rfvType.ErrorMessage = CULabelling.getString("PROD_CorrectVal");
            rfvSpecification.ErrorMessage = CULabelling.getString("PROD_CorrectVal");

            // The indexes assume the grid's first three columns are position, type and
            // specification, in that order.
            gvSpecification.Columns[0].HeaderText = CULabelling.getString("PROD_Pos");
            gvSpecification.Columns[1].HeaderText = CULabelling.getString("PROD_Type");
            gvSpecification.Columns[2].HeaderText = CULabelling.getString("PROD_Specification");

            lblConfirmDelete.Text = CULabelling.getString("PROD_Delete");
            lblConfirmDeleteEntry.Text = CULabelling.getString("PROD_ConfirmDeleteEntry");
            btnComfirmDelete_Delete.Text = CULabelling.getString("PROD_Delete");
            btnComfirmDelete_Cancel.Text = CULabelling.getString("PROD_Cancel");
        }

        /// <summary>
        /// Writes all specification types of the content language into the literal as a script
        /// assignment, then builds the specification list for the type currently in hfTypeID.
        /// </summary>
        private void initData()
        {
            Model_PROD_code_Specification_Type spectype = new Model_PROD_code_Specification_Type();
            spectype.__fk_language_id = ((ProductDetails)Page)._LanguageID;
            DataTable specTypeList = spectype._ReadAll();
            ltSpecTypeData.Text = "spectypes = [ ";
            foreach (DataRow row in specTypeList.Rows)
            {
                // Each row adds a '{ name: "...", id: "..." },' entry; JavaScriptStringEncode
                // escapes quotes and backslashes so a name cannot end the string early.
                ltSpecTypeData.Text += String.Format("{{ name: \"{0}\", id: \"{1}\" }},", HttpUtility.JavaScriptStringEncode(row["specificationTypeName"].ToString()), HttpUtility.JavaScriptStringEncode(row["PROD_code_Specification_Type_id"].ToString()));
            }
            // Drops the trailing comma; with no rows the dropped character is the space after the
            // bracket, so the result is 'spectypes = [];'.
            ltSpecTypeData.Text = ltSpecTypeData.Text.Substring(0, ltSpecTypeData.Text.Length - 1);
            ltSpecTypeData.Text += "];";

            // On first load this runs before LoadDetail fills hfTypeID, so the specification list
            // starts empty until btnChangeType posts back.
            initSpecificationList();

            
        }

        /// <summary>
        /// Resets the chosen specification, since one picked for a previous type would no longer
        /// match, and rebuilds the specs array for the type id in hfTypeID.
        /// </summary>
        private void initSpecificationList()
        {
            txtSpecification.Text = "";
            hfSpecificationID.Value = "";
            int specType = 0;
            // An empty or non-numeric value leaves specType at 0, which takes the empty-array
            // branch.
            int.TryParse(hfTypeID.Value, out specType);
            if (specType > 0)
            {
                Model_PROD_code_Specification spec = new Model_PROD_code_Specification();
                spec.__fk_language_id = ((ProductDetails)Page)._LanguageID;
                DataTable specList = spec._GetSpecificationByTypeID(specType);
                ltSpecData.Text = "specs = [ ";
                foreach (DataRow row in specList.Rows)
                {
                    ltSpecData.Text += String.Format("{{ name: \"{0}\", id: \"{1}\" }},", HttpUtility.JavaScriptStringEncode(row["specificationName"].ToString()), HttpUtility.JavaScriptStringEncode(row["PROD_code_Specification_id"].ToString()));
                }
                // Same trimming as in initData: the last comma, or the space after the bracket
                // when there are no rows, is removed before closing the array.
                ltSpecData.Text = ltSpecData.Text.Substring(0, ltSpecData.Text.Length - 1);
                ltSpecData.Text += "];";
            }
            else
            {
                ltSpecData.Text = "specs = [];";
            }
        }

        /// <summary>
        /// Puts the form back into its hidden, disabled state, with the position default taken from
        /// the current grid row count.
        /// </summary>
        private void ClearTextbox()
        {
            hfProductSpecificationID.Value = "";
            hfTypeID.Value = "";
            hfSpecificationID.Value = "";
            txtType.Text = "";
            txtSpecification.Text = "";
            txtPosition.Text = (gvSpecification.Rows.Count + 1).ToString();
            ulInput.Visible = false;
            btnSave.Enabled = false;
            btnCancel.Enabled = false;
            btnDelete.Enabled = false;
            pnlComfirmDelete.Visible = false;
            lblMessage.Text = "";
            lblMessage.Attributes.Clear();
        }

        /// <summary>
        /// Binds the grid only when the host page has a product; with an id of 0 or less the grid
        /// stays unbound and the new-entry button keeps its markup state.
        /// </summary>
        private void loadProductSpecificationList()
        {
            int productID = ((ProductDetails)Page)._ProductId;

            if (productID > 0)
            {
                btnNewEntry.Enabled = true;
                Model_PROD_base_Product_Specification productSpec = new Model_PROD_base_Product_Specification();
                productSpec.__fk_language_id = ((ProductDetails)Page)._LanguageID;
                gvSpecification.DataSource = productSpec._GetSpecificationByProductID(productID);
                gvSpecification.DataBind();
            }
        }

        /// <summary>
        /// Fills the hidden ids and text boxes from the stored row; if _Read fails, nothing changes
        /// and the form stays hidden as set in initAll.
        /// </summary>
        private void LoadDetail(int id)
        {
            Model_PROD_base_Product_Specification productSpec = new Model_PROD_base_Product_Specification();
            productSpec.__fk_language_id = ((ProductDetails)Page)._LanguageID;
            if (productSpec._Read(id))
            {
                hfProductSpecificationID.Value = productSpec.__PROD_base_Product_Specification_id.ToString();
                hfTypeID.Value = productSpec.__fk_PROD_code_Specification_Type_id.ToString();
                txtType.Text = productSpec.__specificationTypeName;
                hfSpecificationID.Value = productSpec.__fk_PROD_code_Specification_id.ToString();
                txtSpecification.Text = productSpec.__specificationName;
                txtPosition.Text = productSpec.__position.ToString();

                ulInput.Visible = true;
                btnSave.Enabled = true;
                btnCancel.Enabled = true;
                btnDelete.Enabled = true;
                pnlComfirmDelete.Visible = false;
            }
        }
        #region Button

        protected void btnSave_Click(object sender, EventArgs e)
        {
            Save();
        }

        /// <summary>
        /// Posts back when the type changes so the specs array is rebuilt for the newly chosen
        /// type.
        /// </summary>
        protected void btnChangeType_Click(object sender, EventArgs e)
        {
            initSpecificationList();
        }

        protected void btnNewEntry_Click(object sender, EventArgs e)
        {
            // Passes -1 as the detail argument; a negative detail id is what initAll treats as a
            // new entry.
            Utility.Redirect(Page, "-1", "");
        }

        protected void btnCancel_Click(object sender, EventArgs e)
        {
            Utility.Redirect(Page, "", "");
        }

        protected void btnDelete_Click(object sender, EventArgs e)
        {
            ShowConfirmDeletePanel(true);
        }

        /// <summary>
        /// Makes the whole row clickable by giving it a client postback that raises the grid's
        /// Select command for this row index.
        /// </summary>
        protected void gvSpecification_RowDataBound(object sender, GridViewRowEventArgs e)
        {
            // Header and footer rows have a DataItemIndex of -1, so only data rows get the click
            // handler.
            if (e.Row.DataItemIndex > -1)
            {
                e.Row.Attributes["onclick"] = Page.ClientScript.GetPostBackClientHyperlink(gvSpecification, "Select$" + e.Row.RowIndex.ToString());
            }
        }

        protected void gvSpecification_SelectedIndexChanging(object sender, GridViewSelectEventArgs e)
        {
            // The row template holds the row's database id in a hidden field named hfID; the grid
            // index alone would not identify the record.
            HiddenField id = (HiddenField)gvSpecification.Rows[e.NewSelectedIndex].FindControl("hfID");
            
            Utility.Redirect(Page, id.Value,"");
        }
        #endregion

        #region ICooperate Member
        /// <summary>
        /// Accepts a hidden form as valid; otherwise type and specification must be non-blank and
        /// the position an integer from 1 to 999, e.g. "0" and "1000" fail and "999" passes.
        /// </summary>
        public bool IsValidate()
        {
            if (!ulInput.Visible) return true;

            if (txtType.Text.Trim() == "" || txtSpecification.Text.Trim() == "")
                return false;

            int position = 0;
            if (!int.TryParse(txtPosition.Text.Trim(), out position))
                return false;

            return ((position > 0) && (position < 1000));
        }

        /// <summary>
        /// Returns true without writing when the form is hidden, so a host saving all its parts
        /// sees this one as succeeded.
        /// </summary>
        public bool Save()
        {
            if (!ulInput.Visible) return true;

            bool isSave = false;
            bool isHide = false;

            currentLanguage = ((ProductDetails)Page)._LanguageID;

            // Reassigned because CULabelling is null on postbacks, where initLabelling does not
            // run.
            CULabelling = new Renmenex.Labelling.Labelling(currentLanguage);


            lblMessage.Text = "";
            lblMessage.Attributes.Clear();
            Model_PROD_base_Product_Specification model = new Model_PROD_base_Product_Specification();
            model.__fk_PROD_base_Product_id = ((ProductDetails)Page)._ProductId;
            model.__active = true;
            model.__fk_Contact_Id_Created = Utility.GetLoginUserID(Request);
            model.__fk_Contact_Id_Modified = Utility.GetLoginUserID(Request);
            model.__fk_language_id = ((ProductDetails)Page)._LanguageID;

            int position = 0;
            // A non-numeric position leaves 0 in the model.
            int.TryParse(txtPosition.Text,out position);
            model.__position = position;

            int productSpecificationId = 0;
            int.TryParse(hfProductSpecificationID.Value, out productSpecificationId);
            model.__PROD_base_Product_Specification_id = productSpecificationId;

            int specTypeId = 0;
            int.TryParse(hfTypeID.Value, out specTypeId);
            // Text typed without picking an existing type creates a new type and stores its id;
            // blank text with no id stops the save with false and no redirect.
            if (txtType.Text.Trim() != "" && specTypeId <= 0)
            {
                Model_PROD_code_Specification_Type specType = new Model_PROD_code_Specification_Type();
                specType.__active = true;
                specType.__fk_Contact_Id_Created = Utility.GetLoginUserID(Request);
                specType.__fk_Contact_Id_Modified = Utility.GetLoginUserID(Request);
                specType.__fk_language_id = ((ProductDetails)Page)._LanguageID;
                specType.__fk_PROD_code_Specification_Main_Type_id = int.MinValue;
                specType.__specificationTypeName = txtType.Text.Trim();
                if (specType._Create())
                {
                    specTypeId = specType.__PROD_code_Specification_Type_id;
                    hfTypeID.Value = specTypeId.ToString();
                }
            } else if (specTypeId <= 0)
            {
                return isSave;
            }

            int specId = 0;
            int.TryParse(hfSpecificationID.Value, out specId);
            // Same rule for the specification: a new one is created under specTypeId when none was
            // picked, and no text and no id returns false.
            if (txtSpecification.Text.Trim() != "" && specId <= 0)
            {
                Model_PROD_code_Specification spec = new Model_PROD_code_Specification();
                spec.__active = true;
                spec.__fk_Contact_Id_Created = Utility.GetLoginUserID(Request);
                spec.__fk_Contact_Id_Modified = Utility.GetLoginUserID(Request);
                spec.__fk_language_id = ((ProductDetails)Page)._LanguageID;
                spec.__fk_PROD_code_Specification_Type_id = specTypeId;
                spec.__specificationName = txtSpecification.Text.Trim();
                if (spec._Create())
                {
                    specId = spec.__PROD_code_Specification_id;
                    hfSpecificationID.Value = specId.ToString();
                }

            } else if (specId <= 0)
            {
                return isSave;
            }
            
            model.__fk_PROD_code_Specification_id = specId;

            // For an existing row, a hidden flag on the stored record, or a failed read, blocks
            // the save and routes to the delete status below.
            if (productSpecificationId > 0)
            {
                Model_PROD_base_Product_Specification x = new Model_PROD_base_Product_Specification();
                x.__PROD_base_Product_Specification_id =productSpecificationId;
                x.__fk_language_id = ((ProductDetails)Page)._LanguageID;
                if (x._Read(productSpecificationId))
                {

                    isHide = x.__hide;
                }
                else
                {
                    isHide = true;
                }
            }
            if (!isHide)
            {
                isSave = model._Save();
                // Keeps the id the model holds after _Save in the hidden field so later postbacks
                // address the same row.
                hfProductSpecificationID.Value = model.__PROD_base_Product_Specification_id.ToString();
            }
            
            // The three outcomes map to the ok, delete and error statuses that initAll shows as
            // messages after the redirect.
            if (isSave)
            {
                Utility.Redirect(Page, model.__PROD_base_Product_Specification_id.ToString(), "ok");
            } else if (isHide)
            {
                Utility.Redirect(Page, model.__PROD_base_Product_Specification_id.ToString(), "delete");
            }
            else
            {
                Utility.Redirect(Page, model.__PROD_base_Product_Specification_id.ToString(), "error");
            }
            return isSave;
        }

        /// <summary>
        /// Reload and Clear both rebuild from the host page's current ids rather than resetting
        /// fields one by one.
        /// </summary>
        public bool Reload()
        {
            initAll();
            return true;
        }

        public bool Clear()
        {
            initAll();
            return true;
        }

        /// <summary>
        /// Deletes the row in hfProductSpecificationID for the current product and redirects with
        /// the delete status on success; otherwise only the confirmation panel is hidden.
        /// </summary>
        protected void btnComfirmDelete_Delete_Click(object sender, EventArgs e)
        {
            if (!String.IsNullOrEmpty(hfProductSpecificationID.Value))
            {
                Model_PROD_base_Product_Specification model = new Model_PROD_base_Product_Specification();
                
                model.__fk_Contact_Id_Modified = Utility.GetLoginUserID(Request);
                model.__fk_language_id = ((ProductDetails)Page)._LanguageID;
                int productSpecificationId = 0;
                // A non-numeric value leaves the id at 0.
                int.TryParse(hfProductSpecificationID.Value, out productSpecificationId);
                model.__PROD_base_Product_Specification_id = productSpecificationId;
                model.__fk_PROD_base_Product_id = ((ProductDetails)Page)._ProductId;
                
                if (model._Delete())
                {
                    Renmenex.Product.Utility.Redirect(Page, "", "delete");
                }
            }

            pnlComfirmDelete.Visible = false;
        }

        protected void btnComfirmDelete_Cancel_Click(object sender, EventArgs e)
        {
            ShowConfirmDeletePanel(false);
        }

        /// <summary>
        /// Buttons are the inverse of the panel, so save, cancel and delete cannot be pressed while
        /// the confirmation is open.
        /// </summary>
        private void ShowConfirmDeletePanel(bool isShow)
        {
            pnlComfirmDelete.Visible = isShow;
            btnSave.Enabled = !isShow;
            btnCancel.Enabled = !isShow;
            btnDelete.Enabled = !isShow;
        }
        #endregion
    }
}
