/*
 * Edits the downloads linked to the product open on ProductDetails, using a grid of links and a
 * form for one link. On the first request, Page_Load binds the download type list and the list of
 * existing downloads, and binds the grid through Reload. It then opens the link named by detaid,
 * reading the link and then its download; a negative value opens a blank form, and anything else
 * hides the form. Save either links an existing download picked from the list, or writes a
 * download record and gives a new one its CU link object; it then creates the product link if none
 * is stored yet. Row clicks, the new button, delete and save all hand a link id and a message code
 * to Utility.Redirect.
 */
using System;
using System.Data;
using System.IO;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using Renmenex.Product;

namespace Renmenex.ProductAdmin
{
    /// <summary>
    /// Sub tab 5 of ProductDetails (controls/pd_Download.ascx): the product's downloads in their order. A row opens its
    /// link ("detaid", -1 a new one): either one of the downloads there are already, or a new download with its type
    /// (the download types of ProductSettings tab 0), name in the data language and file; a new download gets its CU
    /// link object (ActsDownload). The page's save button stores it, delete takes the download off the product.
    /// </summary>
    public class pd_Download : UserControl, ICooperate
    {
        protected Label lblMessage;
        protected Button btnNewEntry;
        /// <summary>
        /// Holds the id of the product-to-download link; it is empty while the link is not stored.
        /// </summary>
        protected HiddenField hfProductDownloadID;
        /// <summary>
        /// Holds the download record's own id. It is empty for a download not yet stored, which
        /// Save and IsValidate read as a new download or one picked from the list.
        /// </summary>
        protected HiddenField hfDownloadID;
        protected HtmlGenericControl ulInput;
        protected Literal ltDownloads;
        protected DropDownList ddlDownloads;
        protected Literal ltDownloadType;
        protected DropDownList ddlDownloadType;
        protected Literal ltName;
        protected TextBox txtName;
        protected Literal ltFile;
        protected TextBox txtFile;
        protected Button btnDelete;
        protected GridView gvDownloads;

        protected void Page_Load(object sender, EventArgs e)
        {
            if (!IsPostBack)
            {
                Renmenex.Labelling.Labelling CULabelling = new Renmenex.Labelling.Labelling(Renmenex.ContentUpdate.Identity.UILanguageId);
                btnNewEntry.Text = CULabelling.getString("PROD_NewEntry");
                btnDelete.Text = CULabelling.getString("PROD_Delete");
                ltDownloads.Text = CULabelling.getString("PROD_Select");
                ltDownloadType.Text = CULabelling.getString("PROD_DownloadTypeName");
                ltName.Text = CULabelling.getString("PROD_Download");
                ltFile.Text = CULabelling.getString("PROD_Document");
                gvDownloads.Columns[0].HeaderText = CULabelling.getString("PROD_Pos");
                gvDownloads.Columns[1].HeaderText = CULabelling.getString("PROD_Download");
                gvDownloads.Columns[2].HeaderText = CULabelling.getString("PROD_Type");
                gvDownloads.Columns[3].HeaderText = CULabelling.getString("PROD_Document");
                btnNewEntry.Enabled = ((ProductDetails)Page)._ProductId > 0;

                int langId = ((ProductDetails)Page)._LanguageID;
                ddlDownloadType.DataSource = new ActsProduct().downloadTypes(langId);
                ddlDownloadType.DataTextField = "downloadTypeName";
                ddlDownloadType.DataValueField = "PROD_code_Download_Type_id";
                ddlDownloadType.DataBind();
                ddlDownloads.DataSource = new ActsProduct()._GetAllDownloads(langId);
                ddlDownloads.DataTextField = "Name";
                ddlDownloads.DataValueField = "PROD_base_Download_id";
                ddlDownloads.DataBind();
                // The blank first item, with value "0", means no existing download is picked; Save
                // and IsValidate test for that value.
                ddlDownloads.Items.Insert(0, new ListItem("", "0"));
                // Both lists are bound before the form is filled, so ShowDownload can select the
                // stored type.
                Reload();

                int id = 0;
                int.TryParse(Request.QueryString["detaid"], out id);
                Model_PROD_base_Product_Download link = new Model_PROD_base_Product_Download();
                Model_PROD_base_Download download = new Model_PROD_base_Download();
                download.__fk_language_id = langId;
                // Both reads must succeed, so a link whose download cannot be read hides the form,
                // just as a missing detaid does. A negative detaid shows an unread download with
                // link id 0, which keeps the list of existing downloads enabled.
                if (id > 0 && link._Read(id) && download._Read(link.__fk_PROD_base_download_id))
                    ShowDownload(id, download);
                else if (id < 0)
                    ShowDownload(0, download);
                else
                    Clear();

                switch ((Request.QueryString["msg"] ?? "").ToLower())
                {
                    case "ok":
                        if (id > 0)
                            lblMessage.Text = CULabelling.getString("PROD_Entry") + " " + id + " " + CULabelling.getString("PROD_SavedSuccessfully");
                        break;
                    case "delete":
                        lblMessage.Text = CULabelling.getString("PROD_EntryWasDeleted");
                        break;
                    case "error":
                        lblMessage.Text = CULabelling.getString("PROD_SaveDataError");
                        break;
                }
            }
        }

        protected void btnNewEntry_Click(object sender, EventArgs e)
        {
            Utility.Redirect(Page, "-1", "");
        }

        protected void btnDelete_Click(object sender, EventArgs e)
        {
            Model_PROD_base_Product_Download link = new Model_PROD_base_Product_Download();
            int id = 0;
            int.TryParse(hfProductDownloadID.Value, out id);
            // The delete goes through the link model, keyed by the link id, with the product and
            // the modifying user set.
            link.__PROD_base_Product_Download_id = id;
            link.__fk_PROD_base_Product_id = ((ProductDetails)Page)._ProductId;
            link.__fk_Contact_Id_Modified = Utility.GetLoginUserID(Request);
            if (id > 0 && link._Delete())
                Utility.Redirect(Page, "", "delete");
        }

        protected void gvDownloads_RowDataBound(object sender, GridViewRowEventArgs e)
        {
            // Only data rows, not header or footer rows, become clickable; a click posts back a
            // Select command for that row.
            if (e.Row.DataItemIndex > -1)
                e.Row.Attributes["onclick"] = Page.ClientScript.GetPostBackClientHyperlink(gvDownloads, "Select$" + e.Row.RowIndex.ToString());
        }

        protected void gvDownloads_SelectedIndexChanging(object sender, GridViewSelectEventArgs e)
        {
            // The row's hidden hfID value becomes the redirect id, and Page_Load reads a positive
            // detaid as a link id.
            HiddenField id = (HiddenField)gvDownloads.Rows[e.NewSelectedIndex].FindControl("hfID");
            Utility.Redirect(Page, id.Value, "");
        }

        public bool Clear()
        {
            // With both ids empty and the form hidden, Save and IsValidate treat the tab as having
            // nothing open.
            hfProductDownloadID.Value = "";
            hfDownloadID.Value = "";
            txtName.Text = "";
            txtFile.Text = "";
            ulInput.Visible = false;
            btnDelete.Enabled = false;
            return true;
        }

        public bool Save()
        {
            // Without an open download there is nothing to store.
            if (!ulInput.Visible)
                return true;
            int productId = ((ProductDetails)Page)._ProductId;
            int userId = Utility.GetLoginUserID(Request);
            int linkId = 0, downloadId = 0, chosenId = 0, typeId = 0;
            int.TryParse(hfProductDownloadID.Value, out linkId);
            int.TryParse(hfDownloadID.Value, out downloadId);
            // Unparsable values, and the blank "0" list item, leave these ids at 0.
            int.TryParse(ddlDownloads.SelectedValue, out chosenId);
            int.TryParse(ddlDownloadType.SelectedValue, out typeId);
            bool ok = true;
            // There are three cases. With no stored download and one picked from the list, that
            // download is linked as it is. A stored download is read and overwritten. With no
            // stored download and nothing picked, a new one is written.
            if (downloadId <= 0 && chosenId > 0)
                downloadId = chosenId;
            else
            {
                Model_PROD_base_Download download = new Model_PROD_base_Download();
                download.__fk_language_id = ((ProductDetails)Page)._LanguageID;
                // A stored download is read first so that fields the form does not set keep their
                // values; a new one gets its CU link object before its first save.
                if (downloadId > 0)
                    download._Read(downloadId);
                else
                    download.__link_obj_id = new ActsDownload().CreateObjectLinkWithoutRelation(userId);
                // This is 0 for a new download; the id given by _Save is read back below.
                download.__PROD_base_Download_id = downloadId;
                download.__fk_PROD_code_Download_Type_id = typeId;
                download.__name = txtName.Text.Trim();
                download.__file = txtFile.Text.Trim();
                // The icon is the lower-case extension without its dot, cut to four characters:
                // "Manual.PDF" gives "pdf", "data.backup" gives "back", and a file without an
                // extension gives "".
                download.__icon = Path.GetExtension(download.__file).TrimStart('.').ToLower();
                if (download.__icon.Length > 4)
                    download.__icon = download.__icon.Substring(0, 4);
                download.__fk_Contact_Id_Created = userId;
                download.__fk_Contact_Id_Modified = userId;
                ok = download._Save();
                downloadId = download.__PROD_base_Download_id;
            }
            // A link is created only when none is stored and the download step succeeded. An
            // existing link keeps its download, since the list is disabled for it, so only the
            // download record changes.
            if (ok && linkId <= 0)
            {
                Model_PROD_base_Product_Download link = new Model_PROD_base_Product_Download();
                link.__fk_PROD_base_Product_id = productId;
                link.__fk_PROD_base_download_id = downloadId;
                link.__fk_Contact_Id_Created = userId;
                ok = link._Create();
                linkId = link.__PROD_base_Product_Download_id;
            }
            // The link id goes to the redirect because Page_Load reads detaid as a link id.
            Utility.Redirect(Page, linkId.ToString(), ok ? "ok" : "error");
            return ok;
        }

        public bool Reload()
        {
            Model_PROD_base_Product_Download link = new Model_PROD_base_Product_Download();
            gvDownloads.DataSource = link._GetDownloadsByProductID(((ProductDetails)Page)._ProductId, ((ProductDetails)Page)._LanguageID);
            gvDownloads.DataBind();
            return true;
        }

        /// <summary>A new download needs its file; an existing one chosen from the list needs nothing more.</summary>
        public bool IsValidate()
        {
            // Because && binds tighter than ||, a hidden form passes, and an unstored download
            // passes when a list item other than "0" is picked. Otherwise the file name must not
            // be blank after trimming.
            return !ulInput.Visible || hfDownloadID.Value == "" && ddlDownloads.SelectedValue != "0" || txtFile.Text.Trim() != "";
        }

        private void ShowDownload(int linkId, Model_PROD_base_Download download)
        {
            hfProductDownloadID.Value = linkId > 0 ? linkId.ToString() : "";
            // An unstored download leaves this empty, which sends Save into the list-or-new
            // branch.
            hfDownloadID.Value = download.__PROD_base_Download_id > 0 ? download.__PROD_base_Download_id.ToString() : "";
            // The type list is set by value, so a type id missing from the list leaves the current
            // selection.
            Utility.SelectByValue(ddlDownloadType, download.__fk_PROD_code_Download_Type_id.ToString());
            txtName.Text = download.__name;
            txtFile.Text = download.__file;
            // An existing download is changed in its own form, not swapped for another.
            ddlDownloads.Enabled = linkId <= 0;
            ulInput.Visible = true;
            // Delete is offered only for a stored link.
            btnDelete.Enabled = linkId > 0;
        }
    }
}
