/*
 * Lists the download types of the current content language in a grid and edits one of them in a
 * form. Save, delete and cancel each end in a Utility.Redirect carrying an id and an outcome word,
 * which the next first load turns back into a form state and a message. On that load initLabelling
 * sets captions and StatusList, InitDropDown binds the status list from it, and BindData fills the
 * grid, loads the record named by detaid and shows the message named by msg. StatusList sits in
 * ViewState so later grid binding can still map the active flag to text, and the host page must be
 * ProductSettings.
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
    public partial class ps_DownloadTypes : System.Web.UI.UserControl
    {
        protected Renmenex.Labelling.Labelling CULabelling;
        /// <summary>
        /// Content language id, assigned only in initLabelling, which runs on the first load.
        /// </summary>
        protected int currentLanguage;

        #region Properties

        /// <summary>
        /// Maps "True" and "False" to localized status text. It is kept in ViewState so it survives
        /// postbacks, and it is null until initLabelling assigns it.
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

            protected void Page_Load(object sender, EventArgs e)
            {
                // All setup runs only on the first request. On postbacks the controls keep their
                // state through ViewState, and the handlers end in redirects.
                if (!IsPostBack)
                {
                    initLabelling();
                    InitDropDown();
                    BindData();
                    txtTypeName.Focus();
                }
            }

        #endregion

        #region Button Click Events

            /// <summary>
            /// Outcome order: a successful create or update comes first, then exist, then delete.
            /// Anything else, including a false result from _Create or _Update, becomes error.
            /// </summary>
            protected void btnSave_Click(object sender, EventArgs e)
            {
                CULabelling = new Renmenex.Labelling.Labelling(currentLanguage);
                lblMessage.Attributes.Clear();
                lblMessage.Text = "";
                bool isCreate = false;
                bool isExist = false;
                bool isDelete = false;
                Model_PROD_code_Download_Type downloadTypeModel = FillTextboxToObject();
                // When _IsExist reports true, nothing is written and the exist outcome is chosen.
                isExist = downloadTypeModel._IsExist(downloadTypeModel.__PROD_code_Download_Type_id, downloadTypeModel.__fk_language_id, downloadTypeModel.__downloadTypeName);
                if (!isExist)
                {
                    //Create
                    if (String.IsNullOrEmpty(hfDownloadTypeID.Value))
                    {
                        isCreate = downloadTypeModel._Create();
                    }
                    //Update
                    else
                    {
                        Model_PROD_code_Download_Type modelTest = new Model_PROD_code_Download_Type();
                        // Update path: if the stored record can no longer be read, it counts as
                        // deleted and the update is skipped. Example: saving an edit of id 8 after
                        // that record was removed redirects with delete.
                        isDelete = !modelTest._Read(downloadTypeModel.__PROD_code_Download_Type_id);
                        if (!isDelete)
                        {
                            isCreate = downloadTypeModel._Update();
                        }
                    }
                }
                if (isCreate)
                {
                    // The outcome word is one of the four that BindData turns into a message when
                    // it comes back as the msg query value.
                    Utility.Redirect(this.Page, downloadTypeModel.__PROD_code_Download_Type_id.ToString(), "ok");
                } 
                else if (isExist)
                {
                    Utility.Redirect(this.Page, downloadTypeModel.__PROD_code_Download_Type_id.ToString(), "exist");
                } 
                else if (isDelete)
                {
                    Utility.Redirect(this.Page, downloadTypeModel.__PROD_code_Download_Type_id.ToString(), "delete");
                } 
                else
                {
                    Utility.Redirect(this.Page, downloadTypeModel.__PROD_code_Download_Type_id.ToString(), "error");
                }
            }

            /// <summary>
            /// Only shows the confirmation panel; the actual delete runs in
            /// btnComfirmDelete_Delete_Click.
            /// </summary>
            protected void btnDelete_Click(object sender, EventArgs e)
            {
                ShowConfirmDeletePanel(true);
            }

            protected void btnReset_Click(object sender, EventArgs e)
            {
                // An empty id and message make BindData clear the form with no message.
                Utility.Redirect(this.Page, "", "");
            }

        #endregion

        #region GridView Events

            protected void gvDownloadType_RowDataBound(object sender, GridViewRowEventArgs e)
            {
                if (e.Row.RowType == DataControlRowType.DataRow)
                {
                    DataRowView rowView = (DataRowView)e.Row.DataItem;
                    // Keys come from bool.ToString, so a true active column reads as "True" and
                    // shows the PROD_Active text. A value that renders as neither key makes the
                    // indexer throw KeyNotFoundException.
                    String status = StatusList[rowView["active"].ToString()];
                    e.Row.Cells[3].Text = status;
                }
            }

            protected void gvDownloadType_RowEditing(object sender, GridViewEditEventArgs e)
            {
                try
                {
                    int index = e.NewEditIndex;
                    // Editing a row does not put the grid into edit mode. It reads the row's
                    // hidden id and redirects so that BindData loads that record into the form.
                    // Any exception here is swallowed and the page stays as it was.
                    HiddenField hfProdCodeDownloadTypeId = (HiddenField)gvDownloadType.Rows[index].FindControl("hfPROD_code_Download_Type_id");
                    Utility.Redirect(this.Page, hfProdCodeDownloadTypeId.Value, "");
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
                // Captions use the UI language, while currentLanguage keeps the content language
                // taken from the host page.
                currentLanguage = ((ProductSettings)this.Page)._LanguageID;
                CULabelling = new Renmenex.Labelling.Labelling(Renmenex.ContentUpdate.Identity.UILanguageId);
                lblTypeName.InnerText = CULabelling.getString("PROD_TypeName");
                lblStatus.InnerText = CULabelling.getString("PROD_Status");
                
                btnSave.Text = CULabelling.getString("PROD_Save");
                btnNewEntry.Text = CULabelling.getString("PROD_NewEntry");
                btnReset.Text = CULabelling.getString("PROD_Cancel");
                btnDelete.Text = CULabelling.getString("PROD_Delete");

                // These indexes must match the grid's column order in markup. Index 3 is also the
                // cell that RowDataBound overwrites with status text.
                gvDownloadType.Columns[1].HeaderText = CULabelling.getString("PROD_ID");
                gvDownloadType.Columns[2].HeaderText = CULabelling.getString("PROD_DownloadTypeName");
                gvDownloadType.Columns[3].HeaderText = CULabelling.getString("PROD_Status");

                rfvTypeName.ErrorMessage = CULabelling.getString("PROD_CorrectVal");
                rfvStatus.ErrorMessage = CULabelling.getString("PROD_CorrectVal");

                lblConfirmDelete.Text = CULabelling.getString("PROD_Delete");
                lblConfirmDeleteEntry.Text = CULabelling.getString("PROD_ConfirmDeleteEntry");
                btnComfirmDelete_Delete.Text = CULabelling.getString("PROD_Delete");
                btnComfirmDelete_Cancel.Text = CULabelling.getString("PROD_Cancel");

                //StatusList
                StatusList = new Dictionary<string, string>();
                // The keys match bool.ToString output, which RowDataBound and FillObjectToTextbox
                // both rely on.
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
                // Items show the localized text and carry "True" or "False" as their value, which
                // FillTextboxToObject converts back to a bool. The labelling built just above
                // replaces the UI-language one, so BindData's messages use the content language.
                ddlStatus.DataSource = StatusList;
                ddlStatus.DataTextField = "Value";
                ddlStatus.DataValueField = "Key";
                ddlStatus.DataBind();
            }

            /// <summary>
            /// 將物件放至Textbox
            /// </summary>
            /// <param name="cm">Model_PROD_code_Download_Type</param>
            private void FillObjectToTextbox(Model_PROD_code_Download_Type cm)
            {
                // A null model leaves the form untouched.
                if (cm == null)
                {
                    return;
                }
                lblMessage.Text = "";
                // A non-empty hidden id makes the next save an update of this record instead of a
                // create.
                hfDownloadTypeID.Value = cm.__PROD_code_Download_Type_id.ToString();
                txtTypeName.Text = cm.__downloadTypeName;
                // Selects the item whose value is "True" or "False", matching the StatusList keys.
                Utility.SetValueToDropDown(ddlStatus, cm.__active.ToString());
                btnDelete.Enabled = true;
            }

            /// <summary>
            /// 將表單欄位清除
            /// </summary>
            private void ClearTextbox()
            {
                // An empty hidden id makes the next save a create.
                hfDownloadTypeID.Value = "";
                txtTypeName.Text = "";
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
                // The language id set on the model scopes _ReadAll to the content language. The
                // same object is later filled by _Read for the form.
                Model_PROD_code_Download_Type mes = new Model_PROD_code_Download_Type();
                mes.__fk_language_id = ((ProductSettings)this.Page)._LanguageID;

                gvDownloadType.DataSource = mes._ReadAll();
                gvDownloadType.DataBind();

                int id = 0;
                // A missing or non-numeric detaid leaves id at 0, so the form is cleared. A
                // positive id that _Read cannot find puts nothing into the form.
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
                    // Lowercasing lets values such as OK match the cases below.
                    msg = Request.QueryString["msg"].ToLower();
                }
                switch (msg)
                {
                    case "ok": //存檔成功
                        if (id > 0)
                        {
                            // Example: msg=ok with detaid=12 shows the PROD_Entry text, then 12,
                            // then the PROD_SavedSuccessfully text. Without a positive id, the ok
                            // message is skipped.
                            lblMessage.Text = CULabelling.getString("PROD_Entry") + " " + id + " " + CULabelling.getString("PROD_SavedSuccessfully");
                        }
                        break;
                    case "exist": //資料已存在
                        lblMessage.Text = CULabelling.getString("PROD_EntryExist");
                        break;
                    case "delete": //已經被刪除
                        lblMessage.Text = CULabelling.getString("PROD_EntryWasDeleted");
                        // Only the deleted message gets the red style.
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
            private Model_PROD_code_Download_Type FillTextboxToObject()
            {
                Model_PROD_code_Download_Type mes = new Model_PROD_code_Download_Type();
                // The id is set only for an existing record, so a new entry keeps the model's
                // default id. Convert.ToInt32 throws if the hidden value isn't a number.
                if (!String.IsNullOrEmpty(hfDownloadTypeID.Value))
                {
                    mes.__PROD_code_Download_Type_id = Convert.ToInt32(hfDownloadTypeID.Value);
                }
                mes.__downloadTypeName = txtTypeName.Text.Trim();
                // With no status selected, __active keeps the model's default value.
                if (!String.IsNullOrEmpty(ddlStatus.SelectedValue))
                {
                    mes.__active = Utility.ConvertStringToBoolean(ddlStatus.SelectedValue);
                }
                int loginUserId = Utility.GetLoginUserID(Request);
                // The logged-in user is set as both creator and modifier.
                mes.__fk_Contact_Id_Created = loginUserId;
                mes.__fk_Contact_Id_Modified = loginUserId;
                mes.__fk_language_id = ((ProductSettings)this.Page)._LanguageID;
                return mes;
            }

        #endregion

        #region Delete Panel

            protected void btnComfirmDelete_Delete_Click(object sender, EventArgs e)
            {
                // Deletes only when the form holds a record id. A non-numeric id parses to 0.
                if (!String.IsNullOrEmpty(hfDownloadTypeID.Value))
                {
                    Model_PROD_code_Download_Type mes = new Model_PROD_code_Download_Type();
                    mes.__fk_Contact_Id_Modified = Renmenex.Product.Utility.GetLoginUserID(Request);
                    int id = 0;
                    int.TryParse(hfDownloadTypeID.Value, out id);
                    mes.__PROD_code_Download_Type_id = id;
                    if (mes._Delete())
                    {
                        // On success, the empty id and the delete word make BindData clear the
                        // form and show the red deleted message. On failure, the panel closes and
                        // the form keeps its values.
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
            /// The confirmation panel and the four form buttons are shown in turn, never together.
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
