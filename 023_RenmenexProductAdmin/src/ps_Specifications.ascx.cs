/*
 * Admin user control for specification entries, each with a type, a name and an active status,
 * kept per data language. The control casts its host page to ProductSettings to get that language.
 * On the first load it fills the labels and the status list, binds both dropdowns and the grid,
 * and fills the form from the detaid query value. Saving, resetting, editing and deleting all end
 * in Utility.Redirect with an id and a message code. The next first load then reads those codes
 * back in BindData, so the query string carries each outcome between requests. StatusList lives in
 * ViewState and must be built before the dropdowns and grid rows use it.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using Renmenex.Labelling;
using Renmenex.Product;
using Renmenex.ContentUpdate;
using Utility = Renmenex.Product.Utility;

namespace Renmenex.ProductAdmin {
public class ps_Specifications : System.Web.UI.UserControl {
    protected HiddenField hfSpecificationID;
    protected Label lblMessage;
    protected HtmlGenericControl lblType;
    protected DropDownList ddlType;
    protected RequiredFieldValidator rfvType;
    protected HtmlGenericControl lblSpecificationName;
    protected TextBox txtSpecificationName;
    protected RequiredFieldValidator rfvSpecificationName;
    protected HtmlGenericControl lblStatus;
    protected DropDownList ddlStatus;
    protected RequiredFieldValidator rfvStatus;
    protected Button btnSave;
    protected Button btnNewEntry;
    protected Button btnReset;
    protected Button btnDelete;
    protected GridView gvSpecification;
    protected Panel pnlComfirmDelete;
    protected Label lblConfirmDelete;
    protected ImageButton ImageButton4;
    protected Literal lblConfirmDeleteEntry;
    protected Button btnComfirmDelete_Delete;
    protected Button btnComfirmDelete_Cancel;
    protected Renmenex.Labelling.Labelling CULabelling;
    protected int currentLanguage;

    public Dictionary<string, string> StatusList {
        get {
            return ViewState["_StatusList"] != null ? (Dictionary<string, string>)ViewState["_StatusList"] : null;
        }
        set {
            ViewState["_StatusList"] = value;
        }
    }

    protected void Page_Load(object sender, EventArgs e)
    {
        // Runs only on the first request. Postbacks rely on ViewState for StatusList and the
        // control values. initLabelling must run before InitDropDown, because the status dropdown
        // binds StatusList.
        if (!IsPostBack) {
            initLabelling();
            InitDropDown();
            BindData();
        }
    }
    protected void btnSave_Click(object sender, EventArgs e)
    {
        CULabelling = new Renmenex.Labelling.Labelling(currentLanguage);

        lblMessage.Attributes.Clear();
        lblMessage.Text = "";

        bool issaved = false;
        bool isExist = false;
        bool isDeleted = false;

        Model_PROD_code_Specification me = FillTextboxToObject();
        
        // Checks for a clash on id, type, language and name before anything is written. If a clash
        // is found, neither create nor update runs and the outcome is "exist".
        isExist = me._IsExist(me.__PROD_code_Specification_id, me.__fk_PROD_code_Specification_Type_id, me.__fk_language_id, me.__specificationName);

        if (!isExist) {
            // An empty hidden id means the form holds a new entry; otherwise it is an edit of the
            // entry with that id.
            if (String.IsNullOrEmpty(this.hfSpecificationID.Value)) {
                //insert
                issaved = me._Create();
            } else {
                // update
                Model_PROD_code_Specification someOne = new Model_PROD_code_Specification();
                // Reads the record again before updating. If it can no longer be read, it counts
                // as deleted and the update is skipped.
                isDeleted = (!someOne._Read(me.__PROD_code_Specification_id));

                if (!isDeleted) {
                    issaved = me._Update();
                }
            }
        }

        // The outcomes are checked in order: saved, then exist, then deleted, then error. The
        // message code goes back through the redirect to BindData.
        if (issaved) {
            Utility.Redirect(this.Page, me.__PROD_code_Specification_id.ToString(), "ok");

        } else if (isExist) {
            Utility.Redirect(this.Page, me.__PROD_code_Specification_id.ToString(), "exist");

        } else if (isDeleted) {
            Utility.Redirect(this.Page, me.__PROD_code_Specification_id.ToString(), "delete");

        } else {
            Utility.Redirect(this.Page, me.__PROD_code_Specification_id.ToString(), "error");

        }
        
    }
    protected void btnDelete_Click(object sender, EventArgs e)
    {
        ShowConfirmDeletePanel(true);
    }
    protected void btnReset_Click(object sender, EventArgs e)
    {
        Utility.Redirect(this.Page, "", "");
    }
    protected void gvSpecification_RowDataBound(object sender, GridViewRowEventArgs e)
    {
        if (e.Row.RowType == DataControlRowType.DataRow) {

            DataRowView drv = (DataRowView)e.Row.DataItem;

            // StatusList is keyed by "True" and "False", which matches bool.ToString. An active
            // value that gives any other text, such as an empty DBNull, throws
            // KeyNotFoundException.
            string status = StatusList[drv["active"].ToString()];

            // Cell 4 is the Status column whose header is set in initLabelling.
            e.Row.Cells[4].Text = status;
        }
    }
    /// <summary>
    /// The row never goes into grid edit mode. Instead the row's hidden id is sent back through a
    /// redirect, so BindData loads that entry into the form. Any exception is swallowed and the
    /// page stays as it was.
    /// </summary>
    protected void gvSpecification_RowEditing(object sender, GridViewEditEventArgs e)
    {
        try {
            int index = e.NewEditIndex;

            HiddenField hf = (HiddenField)gvSpecification.Rows[index].FindControl("hfPROD_code_Specification_id");

            Utility.Redirect(this.Page, hf.Value, "");
            
        } catch (Exception) {
        }
    }

    private void initLabelling() 
    {
		// currentLanguage is the page's data language, while the labels below use the UI language;
		// these two can differ.
		currentLanguage = ((ProductSettings)this.Page)._LanguageID;
		CULabelling = new Renmenex.Labelling.Labelling(Identity.UILanguageId);
        
        lblType.InnerText           = CULabelling.getString("PROD_Type");
        lblSpecificationName.InnerText = CULabelling.getString("PROD_Specification");
        lblStatus.InnerText         = CULabelling.getString("PROD_Status");

        btnSave.Text                = CULabelling.getString("PROD_Save");
        btnNewEntry.Text            = CULabelling.getString("PROD_NewEntry");
        btnReset.Text               = CULabelling.getString("PROD_Cancel");
        btnDelete.Text              = CULabelling.getString("PROD_Delete");

        // Indices 1 to 4 must match the column order in the grid markup.
        gvSpecification.Columns[1].HeaderText   = CULabelling.getString("PROD_ID");
        gvSpecification.Columns[2].HeaderText   = CULabelling.getString("PROD_Type");
        gvSpecification.Columns[3].HeaderText   = CULabelling.getString("PROD_Specification");
        gvSpecification.Columns[4].HeaderText   = CULabelling.getString("PROD_Status");
        
        rfvType.ErrorMessage   = CULabelling.getString("PROD_CorrectVal");
        rfvSpecificationName.ErrorMessage = CULabelling.getString("PROD_CorrectVal");
        rfvStatus.ErrorMessage = CULabelling.getString("PROD_CorrectVal");

        lblConfirmDelete.Text       = CULabelling.getString("PROD_Delete");
        lblConfirmDeleteEntry.Text  = CULabelling.getString("PROD_ConfirmDeleteEntry");
        btnComfirmDelete_Delete.Text= CULabelling.getString("PROD_Delete");
        btnComfirmDelete_Cancel.Text = CULabelling.getString("PROD_Cancel");


        // Key is the text bool.ToString gives and Value is the localized label. The dropdown posts
        // the key, which FillTextboxToObject turns back into a bool.
        StatusList = new Dictionary<string, string>();
        StatusList.Add("True",  CULabelling.getString("PROD_Active"));
        StatusList.Add("False", CULabelling.getString("PROD_Inactive"));
    }

    private void InitDropDown() 
    {
        CULabelling = new Renmenex.Labelling.Labelling(((ProductSettings)this.Page)._LanguageID);

        //Status
        ddlStatus.DataSource = StatusList;
        // The dictionary is bound as KeyValuePair items, so "Value" becomes the display text and
        // "Key" becomes the value.
        ddlStatus.DataTextField = "Value";
        ddlStatus.DataValueField = "Key";
        ddlStatus.DataBind();

        //Type
        Model_PROD_code_Specification_Type typeMe = new Model_PROD_code_Specification_Type();
        typeMe.__fk_language_id = ((ProductSettings)this.Page)._LanguageID;
        // Lists only the specification types for the page's data language.
        DataTable dtType = typeMe._ReadAll();
        ddlType.DataSource = dtType;
        ddlType.DataTextField = "specificationTypeName";
        ddlType.DataValueField = "PROD_code_Specification_Type_id";
        ddlType.DataBind();
    }

    /// <summary>
    /// A null model leaves the form untouched. Otherwise the id is stored in the hidden field,
    /// which switches a later save from insert to update and enables delete.
    /// </summary>
    private void FillObjectToTextbox(Model_PROD_code_Specification cm) 
    {
        if (cm == null) {
            return;
        }
        lblMessage.Text = "";

        this.hfSpecificationID.Value = cm.__PROD_code_Specification_id.ToString();
        this.txtSpecificationName.Text = cm.__specificationName;

        Utility.SetValueToDropDown(this.ddlType, cm.__fk_PROD_code_Specification_Type_id.ToString());
        Utility.SetValueToDropDown(this.ddlStatus, cm.__active.ToString());

        this.btnDelete.Enabled = true;
    }
    private void ClearTextbox() 
    {
        this.hfSpecificationID.Value = "";
        this.txtSpecificationName.Text = "";
        // A SelectedIndex of -1 clears the selection in each dropdown.
        this.ddlType.SelectedIndex = -1;
        this.ddlStatus.SelectedIndex = -1;
        this.lblMessage.Text = "";
        this.btnDelete.Enabled = false;

        this.ddlType.Focus();
    }
    /// <summary>
    /// Always rebinds the grid. A detaid above 0 loads that entry; a missing or non-numeric detaid
    /// parses to 0 and clears the form. If _Read fails for a positive id, the form is neither
    /// filled nor cleared.
    /// </summary>
    private void BindData() 
    {

        Model_PROD_code_Specification me = new Model_PROD_code_Specification();
        me.__fk_language_id = ((ProductSettings)this.Page)._LanguageID;
        gvSpecification.DataSource = me._ReadAll();
        gvSpecification.DataBind();

        int id = 0;
        Int32.TryParse(Request.QueryString["detaid"], out id);
        if (id > 0) {
            if( me._Read(id) ) {
                FillObjectToTextbox(me);
            }
            
        } else if (id <= 0) {
            this.btnDelete.Enabled = false;
            ClearTextbox();
        }

        string msg = "";
        if (!string.IsNullOrEmpty(Request.QueryString["msg"])) {
            // The code is made lower case, so "OK" and "ok" both match.
            msg = Request.QueryString["msg"].ToLower();
        }

        switch (msg) {
            case "ok":
                if (id > 0) {
                    // For example, detaid=12&msg=ok shows the Entry label, then 12, then the
                    // saved-successfully label. Without a positive id, no message is shown.
                    lblMessage.Text = CULabelling.getString("PROD_Entry") + " " + id.ToString() + " " + CULabelling.getString("PROD_SavedSuccessfully");
                }
                
                break;

            case "exist":
                lblMessage.Text = CULabelling.getString("PROD_EntryExist");
                break;

            case "delete":
                lblMessage.Text = CULabelling.getString("PROD_EntryWasDeleted");
                // Only the deleted message is styled red. Save clears these attributes at its
                // start.
                lblMessage.Attributes.Add("style", "color:red;");
                break;

            case "error":
                lblMessage.Text = CULabelling.getString("PROD_SaveDataError");
                break;

            default:
                break;
        }
    }

    private Model_PROD_code_Specification FillTextboxToObject() 
    {
        Model_PROD_code_Specification me = new Model_PROD_code_Specification();

        if (!string.IsNullOrEmpty(hfSpecificationID.Value)) {
            // Convert.ToInt32 throws FormatException if the hidden field holds anything that is
            // not a number.
            me.__PROD_code_Specification_id = Convert.ToInt32(this.hfSpecificationID.Value);
        }

        me.__specificationName = this.txtSpecificationName.Text.Trim();

        if (!string.IsNullOrEmpty(ddlType.SelectedValue)) {
            int _id = 0;
            // A type value that will not parse leaves the model's type id at its default.
            if (int.TryParse(this.ddlType.SelectedValue, out _id)) {
                me.__fk_PROD_code_Specification_Type_id = _id;
            }
        }

        if (!string.IsNullOrEmpty(ddlStatus.SelectedValue)) {
            me.__active = Utility.ConvertStringToBoolean(ddlStatus.SelectedValue);
        }
        

        // Sets both the creator and the modifier to the logged-in user; the model decides which of
        // them it stores.
        int loginUserId = Utility.GetLoginUserID(Request);
        me.__fk_Contact_Id_Created = loginUserId;
        me.__fk_Contact_Id_Modified = loginUserId;
        me.__fk_language_id = ((ProductSettings)this.Page)._LanguageID;

        return me;
    }

    /// <summary>
    /// Deletes only when an entry is loaded. On success it redirects with an empty id and "delete",
    /// which clears the form and shows the red message. If _Delete returns false, there is no
    /// redirect and the panel closes.
    /// </summary>
    protected void btnComfirmDelete_Delete_Click(object sender, EventArgs e)
    {
        if (!string.IsNullOrEmpty(hfSpecificationID.Value)) {
            Model_PROD_code_Specification me = new Model_PROD_code_Specification();
            me.__fk_Contact_Id_Modified = Utility.GetLoginUserID(Request);

            int id = 0;
            Int32.TryParse(this.hfSpecificationID.Value, out id);
            me.__PROD_code_Specification_id = id;
            if (!string.IsNullOrEmpty(ddlType.SelectedValue)) {
                int _id = 0;
                if (int.TryParse(this.ddlType.SelectedValue, out _id)) {
                    me.__fk_PROD_code_Specification_Type_id = _id;
                }
            }
            if ( me._Delete() ) {
                Utility.Redirect(this.Page, "", "delete");
            }
        }

        ShowConfirmDeletePanel(false);
    }
    protected void btnComfirmDelete_Cancel_Click(object sender, EventArgs e)
    {
        ShowConfirmDeletePanel(false);
    }

    /// <summary>
    /// The confirmation panel and the four main buttons are never shown at the same time.
    /// </summary>
    private void ShowConfirmDeletePanel(bool isShow) 
    {
        pnlComfirmDelete.Visible = isShow;

        btnSave.Visible = !isShow;
        btnReset.Visible = !isShow;
        btnDelete.Visible = !isShow;
        btnNewEntry.Visible = !isShow;
    }
}
}
