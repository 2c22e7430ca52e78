/*
 * Lists the specification types of the current content language, ordered by a position number, and
 * edits one at a time in a form with name, position and status. Each save, delete or cancel
 * redirects with an id and an outcome word, and the next first load rebuilds the screen. On that
 * load initLabelling sets captions and the ViewState-held StatusList, InitDropDown binds statuses
 * from it, and BindData fills the grid, then either loads the record named by detaid or clears the
 * form, and then shows the msg message. BindData binds the grid before clearing the form because
 * the suggested position is counted from the grid rows. The host page must be ProductSettings.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using Renmenex.Product;
using Renmenex.Labelling;
using System.Collections.Generic;

namespace Renmenex.ProductAdmin
{
    public partial class ps_SpecificationType : System.Web.UI.UserControl
    {
        protected Renmenex.Labelling.Labelling CULabelling;
        /// <summary>
        /// Set from the host page's _LanguageID in initLabelling, which runs only on the first
        /// load.
        /// </summary>
        protected int currentLanguage;

        #region Properties

        /// <summary>
        /// Status text keyed by "True" and "False", kept in ViewState for grid binding on later
        /// requests. It is null until initLabelling fills it.
        /// </summary>
        public Dictionary<String, String> StatusList
        {
            get
            {
                return ViewState["_StatusList"] != null ? (Dictionary<String, String>)ViewState["_StatusList"] : null;
            }
            set
            {
                ViewState["_StatusList"] = value;
            }
        }

        #endregion

        #region Events

            /// <summary>
            /// Setup runs once. Later postbacks rely on ViewState, and each button handler finishes
            /// with a redirect.
            /// </summary>
            protected void Page_Load(object sender, EventArgs e)
            {
                if (!IsPostBack)
                {
                    initLabelling();
                    InitDropDown();
                    BindData();
                }
            }

        #endregion

        #region Button Click Events

            /// <summary>
            /// Exactly one redirect is made, chosen in this order: saved, name already present,
            /// record gone, otherwise error. The error case also covers _Create or _Update
            /// returning false.
            /// </summary>
            protected void btnSave_Click(object sender, EventArgs e)
            {
                CULabelling = new Renmenex.Labelling.Labelling(currentLanguage);
                lblMessage.Attributes.Clear();
                lblMessage.Text = "";
                bool isCreate = false;
                bool isExist = false;
                bool isDelete = false;
                Model_PROD_code_Specification_Type specificationTypeModel = FillTextboxToObject();
                // A true result from _IsExist skips both create and update.
                isExist = specificationTypeModel._IsExist(specificationTypeModel.__PROD_code_Specification_Type_id, specificationTypeModel.__fk_language_id, specificationTypeModel.__specificationTypeName);
                if (!isExist)
                {
                    //Create
                    if (String.IsNullOrEmpty(hfSpecificationTypeID.Value))
                    {
                        isCreate = specificationTypeModel._Create();
                    }
                    //Update
                    else
                    {
                        Model_PROD_code_Specification_Type modelTest = new Model_PROD_code_Specification_Type();
                        // A record that _Read can no longer find is treated as deleted, so nothing
                        // is updated and the delete outcome follows.
                        isDelete = !modelTest._Read(specificationTypeModel.__PROD_code_Specification_Type_id);
                        if (!isDelete)
                        {
                            isCreate = specificationTypeModel._Update();
                        }
                    }
                }
                // The outcome word is one of ok, exist, delete or error, which BindData maps to
                // messages from the msg query value.
                if (isCreate)
                {
                    Utility.Redirect(this.Page, specificationTypeModel.__PROD_code_Specification_Type_id.ToString(), "ok");
                } 
                else if (isExist)
                {
                    Utility.Redirect(this.Page, specificationTypeModel.__PROD_code_Specification_Type_id.ToString(), "exist");
                } 
                else if (isDelete)
                {
                    Utility.Redirect(this.Page, specificationTypeModel.__PROD_code_Specification_Type_id.ToString(), "delete");
                } 
                else
                {
                    Utility.Redirect(this.Page, specificationTypeModel.__PROD_code_Specification_Type_id.ToString(), "error");
                }
            }

            /// <summary>
            /// Only opens the confirmation panel; the delete is done in
            /// btnComfirmDelete_Delete_Click.
            /// </summary>
            protected void btnDelete_Click(object sender, EventArgs e)
            {
                ShowConfirmDeletePanel(true);
            }

            protected void btnReset_Click(object sender, EventArgs e)
            {
                // An empty id and message bring back a cleared form with the next suggested
                // position.
                Utility.Redirect(this.Page, "", "");
            }

        #endregion

        #region GridView Events

            protected void gvSpecificationType_RowDataBound(object sender, GridViewRowEventArgs e)
            {
                if (e.Row.RowType == DataControlRowType.DataRow)
                {
                    DataRowView rowView = (DataRowView)e.Row.DataItem;
                    // An active value of true renders as "True" and shows the PROD_Active text.
                    // Any other rendering has no key, and the lookup throws KeyNotFoundException.
                    String status = StatusList[rowView["active"].ToString()];
                    e.Row.Cells[3].Text = status;
                }
            }

            protected void gvSpecificationType_RowEditing(object sender, GridViewEditEventArgs e)
            {
                try
                {
                    int index = e.NewEditIndex;
                    // Editing a row does not open in-grid editing. It redirects with the row's
                    // hidden id so that BindData fills the form from it. Failures are caught and
                    // ignored, with no redirect.
                    HiddenField hfProdCodeSpecificationTypeId = (HiddenField)gvSpecificationType.Rows[index].FindControl("hfPROD_code_Specification_Type_id");
                    Utility.Redirect(this.Page, hfProdCodeSpecificationTypeId.Value, "");
                }
                catch(Exception)
                {
                }
            }

        #endregion

        #region Private Method

            /// <summary>
            /// 語言取得字串
            /// </summary>
            private void initLabelling()
            {
                // Captions use the UI language, while currentLanguage holds the content language.
                currentLanguage = ((ProductSettings)this.Page)._LanguageID;
                CULabelling = new Renmenex.Labelling.Labelling(Renmenex.ContentUpdate.Identity.UILanguageId);
                lblTypeName.InnerText = CULabelling.getString("PROD_TypeName");
                lblStatus.InnerText = CULabelling.getString("PROD_Status");
                
                // Position is the extra field this form has over a plain type-name form.
                lblPosition.InnerText = CULabelling.getString("PROD_Position");
                btnSave.Text = CULabelling.getString("PROD_Save");
                btnNewEntry.Text = CULabelling.getString("PROD_NewEntry");
                btnReset.Text = CULabelling.getString("PROD_Cancel");
                btnDelete.Text = CULabelling.getString("PROD_Delete");

                // Here column 1 is the position column. Column 3 must stay the status column
                // because RowDataBound writes status text into that cell.
                gvSpecificationType.Columns[1].HeaderText = CULabelling.getString("PROD_Position");
                gvSpecificationType.Columns[2].HeaderText = CULabelling.getString("PROD_SpecificationTypeName");
                gvSpecificationType.Columns[3].HeaderText = CULabelling.getString("PROD_Status");

                rfvTypeName.ErrorMessage = CULabelling.getString("PROD_CorrectVal");
                rfvStatus.ErrorMessage = CULabelling.getString("PROD_CorrectVal");

                // ranPosition is a range validator on the position box; its limits are set in
                // markup.
                ranPosition.ErrorMessage = CULabelling.getString("PROD_CorrectVal");

                lblConfirmDelete.Text = CULabelling.getString("PROD_Delete");
                lblConfirmDeleteEntry.Text = CULabelling.getString("PROD_ConfirmDeleteEntry");
                btnComfirmDelete_Delete.Text = CULabelling.getString("PROD_Delete");
                btnComfirmDelete_Cancel.Text = CULabelling.getString("PROD_Cancel");

                //StatusList
                StatusList = new Dictionary<string, string>();
                // Keys equal bool.ToString output, so they match both the grid's active column and
                // __active.ToString in FillObjectToTextbox.
                StatusList.Add("True", CULabelling.getString("PROD_Active"));
                StatusList.Add("False", CULabelling.getString("PROD_Inactive"));
            }

            /// <summary>
            /// 初始化 DropDownList
            /// </summary>
            private void InitDropDown()
            {
                //Status List
                CULabelling = new Renmenex.Labelling.Labelling((((ProductSettings)this.Page)._LanguageID));
                // Text shows the localized status and the value is "True" or "False". The
                // labelling rebuilt on the line above uses the content language, and BindData's
                // messages use it.
                ddlStatus.DataSource = StatusList;
                ddlStatus.DataTextField = "Value";
                ddlStatus.DataValueField = "Key";
                ddlStatus.DataBind();
            }

            /// <summary>
            /// 將物件放至Textbox
            /// </summary>
            /// <param name="cm">Model_PROD_code_Specification_Type</param>
            private void FillObjectToTextbox(Model_PROD_code_Specification_Type cm)
            {
                // With a null model the form keeps its current values.
                if (cm == null)
                {
                    return;
                }
                lblMessage.Text = "";
                // Holding the id here routes the next save to update rather than create.
                hfSpecificationTypeID.Value = cm.__PROD_code_Specification_Type_id.ToString();
                txtTypeName.Text = cm.__specificationTypeName;

                // Shows the stored position as plain digits.
                txtPosition.Text = cm.__position.ToString();
                Utility.SetValueToDropDown(ddlStatus, cm.__active.ToString());
                btnDelete.Enabled = true;
            }

            /// <summary>
            /// 將表單欄位清除
            /// </summary>
            private void ClearTextbox()
            {
                // Clearing the id routes the next save to create.
                hfSpecificationTypeID.Value = "";
                txtTypeName.Text = "";

                // Suggests the next position after the bound rows. Example: 4 rows in the grid
                // give 5. This needs the grid bound first, which BindData does.
                txtPosition.Text = (gvSpecificationType.Rows.Count + 1).ToString();
                ddlStatus.SelectedIndex = -1;
                lblMessage.Text = "";

                btnDelete.Enabled = false;
                txtTypeName.Focus();
            }

            /// <summary>
            /// 產生DataGrid的資料
            /// </summary>
            private void BindData()
            {
                // The language id limits _ReadAll to the content language. The same model instance
                // is reused for _Read below.
                Model_PROD_code_Specification_Type mes = new Model_PROD_code_Specification_Type();
                mes.__fk_language_id = ((ProductSettings)this.Page)._LanguageID;

                gvSpecificationType.DataSource = mes._ReadAll();
                gvSpecificationType.DataBind();

                int id = 0;
                // A missing or unparsable detaid gives 0, which clears the form. A positive id
                // that _Read cannot load leaves the fields unfilled.
                int.TryParse(Request.QueryString["detaid"], out id);
                if (id > 0)
                {//依 Detail ID 讀取
                    if (mes._Read(id))
                    {
                        FillObjectToTextbox(mes);
                    }
                }
                else if (id <= 0)
                {//將 textbox 清除
                    btnDelete.Enabled = false;
                    ClearTextbox();
                }
                
                string msg = "";
                if (!string.IsNullOrEmpty(Request.QueryString["msg"]))
                {
                    // Lowercased so that msg=OK and msg=ok behave the same.
                    msg = Request.QueryString["msg"].ToLower();
                }
                switch (msg)
                {
                    case "ok": //存檔成功
                        if (id > 0)
                        {
                            // Example: msg=ok with detaid=7 shows the PROD_Entry text, then 7,
                            // then the PROD_SavedSuccessfully text. No positive id means no ok
                            // message.
                            lblMessage.Text = CULabelling.getString("PROD_Entry") + " " + id + " " + CULabelling.getString("PROD_SavedSuccessfully");
                        }
                        break;
                    case "exist": //資料已存在
                        lblMessage.Text = CULabelling.getString("PROD_EntryExist");
                        break;
                    case "delete": //已經被刪除
                        lblMessage.Text = CULabelling.getString("PROD_EntryWasDeleted");
                        // The deleted message is the only one styled red.
                        lblMessage.Attributes.Add("style", "color:red;");
                        break;
                    case "error": //其他錯誤，存檔失敗
                        lblMessage.Text = CULabelling.getString("PROD_SaveDataError");
                        break;
                    default:
                        break;
                }
            }

            /// <summary>
            /// 將 textbox 的資料轉物件
            /// </summary>
            /// <returns></returns>
            private Model_PROD_code_Specification_Type FillTextboxToObject()
            {
                Model_PROD_code_Specification_Type mes = new Model_PROD_code_Specification_Type();
                // Only an existing record gets an id, so a new entry keeps the model's default. A
                // non-numeric hidden value makes Convert.ToInt32 throw.
                if (!String.IsNullOrEmpty(hfSpecificationTypeID.Value))
                {
                    mes.__PROD_code_Specification_Type_id = Convert.ToInt32(hfSpecificationTypeID.Value);
                }
                mes.__specificationTypeName = txtTypeName.Text.Trim();

                int __position = 0;
                // Text that isn't a whole number leaves position at 0.
                int.TryParse(txtPosition.Text, out __position);
                mes.__position = __position;

                if (!String.IsNullOrEmpty(ddlStatus.SelectedValue))
                {
                    // Without a selected status, __active stays at the model's default.
                    mes.__active = Utility.ConvertStringToBoolean(ddlStatus.SelectedValue);
                }
                int loginUserId = Utility.GetLoginUserID(Request);
                mes.__fk_Contact_Id_Created = loginUserId;
                mes.__fk_Contact_Id_Modified = loginUserId;
                mes.__fk_language_id = ((ProductSettings)this.Page)._LanguageID;
                return mes;
            }

        #endregion

        #region Delete Panel

            protected void btnComfirmDelete_Delete_Click(object sender, EventArgs e)
            {
                // Nothing is deleted unless the form holds a record id. An unparsable id becomes
                // 0.
                if (!String.IsNullOrEmpty(hfSpecificationTypeID.Value))
                {
                    Model_PROD_code_Specification_Type mes = new Model_PROD_code_Specification_Type();
                    mes.__fk_Contact_Id_Modified = Renmenex.Product.Utility.GetLoginUserID(Request);
                    int id = 0;
                    int.TryParse(hfSpecificationTypeID.Value, out id);
                    mes.__PROD_code_Specification_Type_id = id;
                    if (mes._Delete())
                    {
                        // After a successful delete, the form comes back cleared with the red
                        // deleted message. Otherwise the panel closes and the form keeps its
                        // values.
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
            /// Switches between the confirmation panel and the four form buttons, which are never
            /// visible together.
            /// </summary>
            private void ShowConfirmDeletePanel(bool isShow)
            {
                pnlComfirmDelete.Visible = isShow;
                btnSave.Visible = !isShow;
                btnReset.Visible = !isShow;
                btnDelete.Visible = !isShow;
                btnNewEntry.Visible = !isShow;
            }

        #endregion
    }
}
