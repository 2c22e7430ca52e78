/*
 * Runs a pop-up page where users upload, browse, preview, choose and delete certificate images
 * kept in the folder named by the PROD_Certificate_Path_Origin setting. The first request stores
 * the selected name from the "fi" query value in ViewState, together with the thumbnail folder and
 * thumbnail size from settings, and SetView then picks the upload tab or the change tab. An upload
 * is saved at once unless a file with that name exists. In that case its bytes wait in Session and
 * an overwrite dialog finishes the save, either under the same name or under a numbered one.
 * SaveFile writes the original plus three derived copies and DeleteFile removes the same four.
 * Choosing a file goes through SaveData into the change tab, and Save or Delete there report the
 * choice to the opener window by script.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.IO;
using File = System.IO.File;
using Renmenex.Labelling;
using System.Web.UI.WebControls;
using Utility = Renmenex.Product.Utility;
using System.Drawing;
using System.Drawing.Imaging;
using System.Web.UI.HtmlControls;
using Renmenex.ContentUpdate;

namespace Renmenex.ProductAdmin
{
    public class product_certificateupload : System.Web.UI.Page
    {
        #region Controls

        protected Renmenex.Labelling.Labelling CULabelling;
        protected DirectoryInfo folder;
        protected HtmlHead Head1;
        protected HtmlForm form1;
        protected HtmlTableCell ChooseTab;
        protected LinkButton ChooseTabLink;
        protected HtmlTableCell ChangeTab;
        protected LinkButton ChangeTabLink;
        protected MultiView Views;
        protected View ChooseView;
        protected Label lblMessage;
        protected HtmlGenericControl UploadPart;
        protected HtmlGenericControl ltImageUpload;
        protected FileUpload fuImageUpload;
        protected Button btnUpload;
        protected RequiredFieldValidator rfvImageUpload;
        protected HtmlGenericControl UpdateFieldset;
        protected HtmlGenericControl UpdateLegend;
        protected Button btnShowImages;
        protected Button btnShowImagesList;
        protected Repeater rptPager;
        protected Repeater rptImageList;
        protected Repeater rptImageNameList;
        protected View ChangeView;
        protected HtmlGenericControl ChangeFieldset;
        protected HtmlGenericControl ChangeLegend;
        protected System.Web.UI.WebControls.Image imgCurrentImage;
        protected Literal ChosenFilename;
        protected Literal ChosenSize;
        protected Literal ChosenResolution;
        protected Literal ChosenDPI;
        protected Button btnSave;
        protected Button btnDelete;
        protected HtmlGenericControl divPreviewPopUp;
        protected LinkButton lnkClosePreview;
        protected System.Web.UI.WebControls.Image imgClosePreview;
        protected Label lbClosePreview;
        protected System.Web.UI.WebControls.Image imgPreviewImage;
        protected Literal ltPreviewFilename;
        protected Literal ltPreviewSize;
        protected Literal ltPreviewResolution;
        protected Literal ltPreviewDPI;
        protected LinkButton btnPreviewChoose;
        protected LinkButton btnPreviewDelete;
        protected HyperLink lnkPreviewDownload;
        protected HtmlGenericControl divDeletePopUp;
        protected HtmlGenericControl lbDeleteConfirmText;
        protected ImageButton DeleteCloseImage;
        protected HtmlGenericControl OverwriteQuestionLabel;
        protected Button btnOKDelete;
        protected Button btnCancelDelete;
        protected HtmlGenericControl divOverwrite;
        protected HtmlGenericControl lbOverwrite;
        protected ImageButton imgOverwriteClose;
        protected System.Web.UI.WebControls.Image imgOldImageTemp;
        protected System.Web.UI.WebControls.Image imgOldImage;
        protected Button btnOverwrite;
        protected Button btnNewName;
        protected Button btnCancelOverwrite;

        #endregion

        #region Property

        /// <summary>
        /// Kept in Session under PROD_LanguageID as a string and parsed back on each read; a
        /// missing or unparsable value yields 0.
        /// </summary>
        public int _LanguageID
        {
            get
            {
                int result = 0;
                if (Session["PROD_LanguageID"] != null)
                {
                    int.TryParse(Session["PROD_LanguageID"].ToString(), out result);
                }
                return result;
            }
            set
            {
                Session["PROD_LanguageID"] = value.ToString();
            }
        }

        /// <summary>
        /// Image files found by InitImages in the originals folder; the list is filled anew in each
        /// request, so InitImagePager must run after InitImages has filled it.
        /// </summary>
        protected List<FileInfo> files = new List<FileInfo>();
        /// <summary>
        /// Page size shared by the thumbnail grid and the name list; InitImages and InitImagePager
        /// both divide by it, so it must stay above zero.
        /// </summary>
        private int imagePerPage = 15;
        /// <summary>
        /// Read once per page instance; the grid appends it as a tail to each file name to address
        /// that file's thumbnail.
        /// </summary>
        private string PROD_Certificate_Size_ProductMnt = Utility.GetSettingValue("PROD_Certificate_Size_ProductMnt").Trim();

        #region _SelectedFileName
        /// <summary>
        /// Name of the chosen certificate file, kept in ViewState across postbacks; an empty string
        /// means nothing is chosen, and SetView then keeps the change view hidden.
        /// </summary>
        public string _SelectedFileName
        {
            get
            {
                if (ViewState["_SelectedFileName"] != null)
                {

                    return ViewState["_SelectedFileName"].ToString();
                }
                return "";
            }
            set
            {
                ViewState["_SelectedFileName"] = value;
            }
        }
        #endregion

        #region _DefaultImagePath
        /// <summary>
        /// App-relative thumbnail folder computed on the first request; the grid and
        /// loadImageDetail join it with derived file names to build image URLs.
        /// </summary>
        public string _DefaultImagePath
        {
            get
            {
                if (ViewState["_DefaultImagePath"] != null)
                {
                    return ViewState["_DefaultImagePath"].ToString();
                }
                return "";
            }
            set
            {
                ViewState["_DefaultImagePath"] = value.ToString();
            }
        }
        #endregion

        #region _DefaultImageHeight
        /// <summary>
        /// Thumbnail height from the size setting, stored in ViewState as a string so rptImageList
        /// can size cells on later postbacks; an unreadable value gives 0.
        /// </summary>
        public int _DefaultImageHeight
        {
            get
            {
                int result = 0;
                if (ViewState["_DefaultImageHeight"] != null)
                {
                    int.TryParse(ViewState["_DefaultImageHeight"].ToString(), out result);

                }
                return result;
            }
            set
            {
                ViewState["_DefaultImageHeight"] = value.ToString();
            }
        }
        #endregion

        #region _DefaultImageWidth
        /// <summary>
        /// Width partner of _DefaultImageHeight, set with it on the first request and used for the
        /// grid cell width.
        /// </summary>
        public int _DefaultImageWidth
        {
            get
            {
                int result = 0;
                if (ViewState["_DefaultImageWidth"] != null)
                {
                    int.TryParse(ViewState["_DefaultImageWidth"].ToString(), out result);

                }
                return result;
            }
            set
            {
                ViewState["_DefaultImageWidth"] = value.ToString();
            }
        }
        #endregion

        #endregion

        #region Event

        #region page_load
        protected void Page_Load(object sender, EventArgs e)
        {
            // Settings are read only on the first request; postbacks rely on the values already
            // stored in ViewState.
            if (!IsPostBack)
            {
                initLabelling();

                // A missing "fi" value stores null, which the getter turns into an empty string,
                // so the upload tab opens.
                _SelectedFileName = Request.QueryString["fi"];
                _DefaultImagePath = Utility.GetSettingValue("PROD_Certificate_Path_ProductMnt");
                _DefaultImagePath = Utility.ConCatPath("~", _DefaultImagePath);
                string jpgFallBackImagePath = Utility.GetSettingValue("PROD_Certificate_Path_Origin");
                jpgFallBackImagePath = Utility.ConCatPath("~", jpgFallBackImagePath);
                // imgOldImageTemp gets the URL of the originals folder itself, not of a file.
                imgOldImageTemp.ImageUrl = jpgFallBackImagePath;
                int h = 0;
                int w = 0;

                // h and w are filled by reference from the size setting and kept for the grid cell
                // sizes.
                Utility.GetHeightWidth("PROD_Certificate_Size_ProductMnt", ref h, ref w);
                _DefaultImageHeight = h;
                _DefaultImageWidth = w;


                // A preselected name opens the change tab; SetView still falls back to the upload
                // tab if the name ends up empty.
                if (_SelectedFileName != "")
                {
                    SetView(1);
                }
                else
                {
                    SetView(0);
                }
            }
        }
        #endregion

        #region ChooseTabLink_Click
        /// <summary>
        /// Handles both tab links: the sender's ID picks the view, so any link other than
        /// ChooseTabLink wired here opens the change tab.
        /// </summary>
        protected void ChooseTabLink_Click(object sender, EventArgs e)
        {
            if ((sender as LinkButton).ID == "ChooseTabLink")
            {
                SetView(0);
            }
            else
            {
                SetView(1);
            }
        }
        #endregion

        #region btnUpload_Click
        /// <summary>
        /// Saves a new upload at once, or parks it and shows the overwrite dialog when a file with
        /// that name already exists in the originals folder.
        /// </summary>
        protected void btnUpload_Click(object sender, EventArgs e)
        {
            try
            {
                if (fuImageUpload.HasFile)
                {
                    string sourcePath = Utility.GetSettingValue("PROD_Certificate_Path_Origin");
                    sourcePath = Utility.ConCatPath("~", sourcePath);
                    string folderPath = sourcePath;
                    sourcePath = Utility.ConCatPath(sourcePath, fuImageUpload.FileName);
                    string serverpath = Server.MapPath(sourcePath);
                    // Stops silently when the uploaded name resolves outside the originals folder,
                    // for example a name carrying ..\ segments.
                    if (!IsInFolder(folderPath, serverpath))
                    {
                        return;
                    }
                    if (File.Exists(serverpath))
                    {
                        // The FileUpload control holds no file on the dialog's later postback, so
                        // the bytes go to Session and the name to ViewState for btnOverwrite_Click
                        // or btnNewName_Click.
                        Session["PROD_CertificateUploadBytes"] = fuImageUpload.FileBytes;
                        ViewState["_UploadFileName"] = fuImageUpload.FileName;
                        // Shows the existing file at a fixed 200 x 100 so the user can compare it
                        // before deciding.
                        imgOldImage.ImageUrl = sourcePath;
                        imgOldImage.Width = 200;
                        imgOldImage.Height = 100;
                        // An empty display value replaces the display:none that SetView adds,
                        // which reveals the dialog.
                        divOverwrite.Style.Add("display", "");
                    }
                    else
                    {
                        // SaveFile cleans the name with ReplaceCharacter itself, and SaveData gets
                        // the same cleaned name, so the selection matches the file written.
                        SaveFile(fuImageUpload.FileName);
                        SaveData(Renmenex.ContentUpdate.Utility.ReplaceCharacter(fuImageUpload.FileName));
                    }
                }
            }
            catch (Exception ex)
            {
                // Any exception is shown as text on the page instead of reaching the error page.
                lblMessage.Text = ex.Message;
            }

        }
        #endregion

        #region btnSave_Click
        protected void btnSave_Click(object sender, EventArgs e)
        {
            // Only pushes the current choice to the opener window; nothing is written on the
            // server here.
            CloseWindow();
        }
        #endregion

        #region btnDelete_Click
        /// <summary>
        /// Clears the selection without deleting any file, returns to the upload tab and tells the
        /// opener to empty its image.
        /// </summary>
        protected void btnDelete_Click(object sender, EventArgs e)
        {
            _SelectedFileName = "";
            SetView(0);
            ClearImageInParentForm();
        }
        #endregion

        #region btnShowImages_Click
        protected void btnShowImages_Click(object sender, EventArgs e)
        {
            // Thumbnail grid, always starting at page 1.
            InitImages(1, false);
        }
        #endregion

        #region btnShowImagesList_Click
        protected void btnShowImagesList_Click(object sender, EventArgs e)
        {
            // Same listing shown as a table of names, dates and sizes, starting at page 1.
            InitImages(1, true);
        }
        #endregion

        #region btnPreview_Click
        /// <summary>
        /// Opens the preview pop-up for a thumbnail or a name-list row; CommandArgument holds the
        /// listed file name.
        /// </summary>
        protected void btnPreview_Click(object sender, EventArgs e)
        {
            ImageButton btn = (ImageButton)sender;

            string sourcePath = Utility.GetSettingValue("PROD_Certificate_Path_Origin");
            string sizeTail = Utility.GetSettingValue("PROD_Certificate_Size_ProductMnt");

            // Removes the size setting text from the name, so the original is looked up rather
            // than a derived copy.
            string noTailName = btn.CommandArgument.Replace(sizeTail, "");
            sourcePath = Utility.ConCatPath("~", sourcePath);
            string folderPath = sourcePath;
            sourcePath = Utility.ConCatPath(sourcePath, noTailName);
            string serverpath = Server.MapPath(sourcePath);

            // Missing files and names outside the folder leave the pop-up closed with no message.
            if (IsInFolder(folderPath, serverpath) && File.Exists(serverpath))
            {
                FileStream dFile = new System.IO.FileStream(serverpath, System.IO.FileMode.Open, System.IO.FileAccess.Read);
                Bitmap img = new Bitmap(dFile);
                dFile.Close();
                FileInfo fi = new FileInfo(serverpath);
                imgPreviewImage.Height = 200;
                imgPreviewImage.Width = 400;
                imgPreviewImage.ImageUrl = sourcePath;
                ltPreviewFilename.Text = btn.CommandArgument;
                // Integer division by 1000: 2,500 bytes shows as "2 kb" and anything under 1,000
                // bytes shows as "0 kb".
                ltPreviewSize.Text = (fi.Length / 1000).ToString() + " kb";
                ltPreviewResolution.Text = img.Size.Width + " x " + img.Size.Height;
                ltPreviewDPI.Text = img.HorizontalResolution.ToString() + " dpi";
                // The download link carries the full physical path, URL-encoded, as the file
                // parameter of filedownload.ashx.
                lnkPreviewDownload.NavigateUrl = "filedownload.ashx?file=" + Server.UrlEncode(fi.FullName);
                btnPreviewDelete.Visible = true;
                // Both the choose and the delete buttons act on the stripped original name.
                btnPreviewDelete.CommandArgument = noTailName;

                btnPreviewChoose.CommandArgument = noTailName;
                divPreviewPopUp.Visible = true;
            }

        }
        #endregion

        #region rptImageList_ItemDataBound
        /// <summary>
        /// Fills one thumbnail cell and repeats the extension filter of InitImages. A non-image
        /// item stays visible but unfilled, and a null item is hidden.
        /// </summary>
        protected void rptImageList_ItemDataBound(object sender, RepeaterItemEventArgs e)
        {
            if (e.Item.ItemType == ListItemType.AlternatingItem || e.Item.ItemType == ListItemType.Item)
            {
                FileInfo fi = (FileInfo)e.Item.DataItem;
                if (fi != null)
                {
                    if (fi.Extension.ToLower() == ".jpg"
                        || fi.Extension.ToLower() == ".gif"
                        || fi.Extension.ToLower() == ".bmp"
                        || fi.Extension.ToLower() == ".jpeg"
                        || fi.Extension.ToLower() == ".png"
                        )
                    {
                        ImageButton btnPreview = (ImageButton)e.Item.FindControl("btnPreview");
                        // The image URL is the thumbnail folder plus the name with the size
                        // setting appended by AddTailToFileName, while the argument keeps the
                        // plain name.
                        btnPreview.ImageUrl = Utility.ConCatPath(_DefaultImagePath, Utility.AddTailToFileName(fi.Name, PROD_Certificate_Size_ProductMnt));
                        btnPreview.CommandArgument = fi.Name;
                        HtmlGenericControl li = (HtmlGenericControl)e.Item.FindControl("li");
                        // Cell size comes from the stored values; for example, 120 and 90 give
                        // width:120px and height:90px.
                        li.Style.Add("width", _DefaultImageWidth.ToString() + "px");
                        li.Style.Add("height", _DefaultImageHeight.ToString() + "px");
                    }
                }
                else
                {
                    e.Item.Visible = false;
                }
            }
        }
        #endregion

        #region rptImageNameList_ItemDataBound
        /// <summary>
        /// Fills a data row of the name list from its FileInfo, or the header row with translated
        /// column titles.
        /// </summary>
        protected void rptImageNameList_ItemDataBound(object sender, RepeaterItemEventArgs e)
        {
            if (e.Item.ItemType == ListItemType.AlternatingItem || e.Item.ItemType == ListItemType.Item)
            {
                FileInfo fi = (FileInfo)e.Item.DataItem;
                ImageButton btnPreview = (ImageButton)e.Item.FindControl("btnPreview");
                Literal ltImagename = (Literal)e.Item.FindControl("ltImagename");
                Literal ltDate = (Literal)e.Item.FindControl("ltDate");
                Literal ltSize = (Literal)e.Item.FindControl("ltSize");
                HtmlTableRow imagerow = (HtmlTableRow)e.Item.FindControl("imagerow");

                ltImagename.Text = fi.Name;
                // Shows creation time, not modification time, as day.month.year with a 24-hour
                // clock.
                ltDate.Text = fi.CreationTime.ToString("dd.MM.yyyy HH:mm:ss");
                // Same integer kilobyte rounding as the preview, so 999 bytes shows as "0 kb".
                ltSize.Text = (fi.Length / 1000).ToString() + " kb";
                btnPreview.CommandArgument = fi.Name;
                // Clicking anywhere on the row posts back as if btnPreview were clicked, which
                // runs btnPreview_Click with this file's name.
                imagerow.Attributes.Add("onclick", ClientScript.GetPostBackClientHyperlink(btnPreview, "click"));

            }
            else if (e.Item.ItemType == ListItemType.Header)
            {
                // Header texts use _LanguageID from Session, whereas initLabelling builds its
                // labels for Identity.UILanguageId.
                CULabelling = new Renmenex.Labelling.Labelling(_LanguageID);
                Literal ltImagenameHeader = (Literal)e.Item.FindControl("ltImagenameHeader");
                Literal ltDateHeader = (Literal)e.Item.FindControl("ltDateHeader");
                Literal ltSizeHeader = (Literal)e.Item.FindControl("ltSizeHeader");
                ltImagenameHeader.Text = CULabelling.getString("PROD_ImageName");
                ltDateHeader.Text = CULabelling.getString("PROD_Date");
                ltSizeHeader.Text = CULabelling.getString("PROD_Size");
            }
        }
        #endregion

        #region rptPager_ItemDataBound
        /// <summary>
        /// The pager's data is an int array whose values are ignored; the item index plus one
        /// becomes the page number, so index 0 links to page 1.
        /// </summary>
        protected void rptPager_ItemDataBound(object sender, RepeaterItemEventArgs e)
        {
            if (e.Item.ItemType == ListItemType.AlternatingItem || e.Item.ItemType == ListItemType.Item)
            {
                LinkButton lnkPager = (LinkButton)e.Item.FindControl("lnkPager");
                lnkPager.Text = (e.Item.ItemIndex + 1).ToString();
                lnkPager.CommandArgument = (e.Item.ItemIndex + 1).ToString();

            }
        }
        #endregion

        #region rptPager_ItemCommand
        protected void rptPager_ItemCommand(object sender, RepeaterCommandEventArgs e)
        {
            if (e.CommandName == "paging")
            {
                // Keeps the current display mode by checking which list is visible.
                InitImages(Convert.ToInt32(e.CommandArgument), rptImageNameList.Visible);
            }
        }
        #endregion

        #region lnkClosePreview_Click
        protected void lnkClosePreview_Click(object sender, EventArgs e)
        {
            divPreviewPopUp.Visible = false;
        }
        #endregion

        #region btnPreviewChoose_Click
        /// <summary>
        /// Makes the previewed file the selection and moves to the change tab through SaveData.
        /// </summary>
        protected void btnPreviewChoose_Click(object sender, EventArgs e)
        {
            divPreviewPopUp.Visible = false;
            divDeletePopUp.Visible = false;
            SaveData(btnPreviewChoose.CommandArgument);
        }
        #endregion

        #region btnPreviewDelete_Click
        /// <summary>
        /// Hands the file name to the confirm button; nothing is deleted until btnOKDelete_Click
        /// runs.
        /// </summary>
        protected void btnPreviewDelete_Click(object sender, EventArgs e)
        {
            btnOKDelete.CommandArgument = btnPreviewDelete.CommandArgument;
            divDeletePopUp.Visible = true;
        }
        #endregion

        #region imgDeleteClose_Click
        protected void imgDeleteClose_Click(object sender, EventArgs e)
        {
            divDeletePopUp.Visible = false;
        }
        #endregion

        #region btnOKDelete_Click
        /// <summary>
        /// Deletes the confirmed file and its copies, then redraws the listing with the page and
        /// mode that InitImages last stored.
        /// </summary>
        protected void btnOKDelete_Click(object sender, EventArgs e)
        {
            Button btn = (Button)sender;
            DeleteFile(btn.CommandArgument);
            int pageid = 1;
            bool showNameList = false;
            if (ViewState["pageid"] != null)
            {
                // Without stored values, the listing falls back to page 1 in grid mode.
                int.TryParse(ViewState["pageid"].ToString(), out pageid);
            }
            if (ViewState["showNameList"] != null)
            {
                bool.TryParse(ViewState["showNameList"].ToString(), out showNameList);
            }
            InitImages(pageid, showNameList);
            divPreviewPopUp.Visible = false;
            divDeletePopUp.Visible = false;
        }
        #endregion

        #region btnCancelDelete_Click
        protected void btnCancelDelete_Click(object sender, EventArgs e)
        {
            divDeletePopUp.Visible = false;
        }
        #endregion

        #region btnOverwrite_Click
        /// <summary>
        /// Writes the pending upload over the existing file; SaveFile uses a file still present in
        /// the control first and otherwise the Session bytes.
        /// </summary>
        protected void btnOverwrite_Click(object sender, EventArgs e)
        {
            // Falls back to the control's file name when no pending name is in ViewState.
            string uploadName = ViewState["_UploadFileName"] != null ? ViewState["_UploadFileName"].ToString() : fuImageUpload.FileName;
            SaveFile(uploadName);
            SaveData(Renmenex.ContentUpdate.Utility.ReplaceCharacter(uploadName));
            divOverwrite.Style.Add("display", "none");
        }
        #endregion

        #region btnNewName_Click
        /// <summary>
        /// Keeps both files by saving the upload under a new name with a counter tail.
        /// </summary>
        protected void btnNewName_Click(object sender, EventArgs e)
        {
            string uploadName = ViewState["_UploadFileName"] != null ? ViewState["_UploadFileName"].ToString() : fuImageUpload.FileName;
            string noOverwrite = uploadName;
            string sourcePath = Utility.GetSettingValue("PROD_Certificate_Path_Origin");
            sourcePath = Utility.ConCatPath("~", sourcePath);
            string serverpath = "";
            int i = 1;
            // Tries the name with tail "1", then "2", and so on, until no file with that name
            // exists in the originals folder; that name is then saved.
            do
            {
                noOverwrite = Utility.AddTailToFileName(uploadName, i.ToString());
                serverpath = Server.MapPath(Utility.ConCatPath(sourcePath, noOverwrite));
                i++;
            } while (File.Exists(serverpath));

            SaveFile(noOverwrite);
            SaveData(Renmenex.ContentUpdate.Utility.ReplaceCharacter(noOverwrite));
            divOverwrite.Style.Add("display", "none");
        }
        #endregion

        #endregion

        #region Methods
        #region initLabelling
        /// <summary>
        /// Stores a "lang" query value in Session (an unparsable one as 0), then sets the fixed
        /// captions from labels for Identity.UILanguageId.
        /// </summary>
        private void initLabelling()
        {
            if (Request.QueryString["lang"] != null && Request.QueryString["lang"] != "")
            {
                int l = 0;
                int.TryParse(Request.QueryString["lang"], out l);
                // Writes to Session only when the value changes.
                if (_LanguageID != l)
                {
                    _LanguageID = l;
                }
            }
            CULabelling = new Renmenex.Labelling.Labelling(Identity.UILanguageId);
            ChooseTabLink.Text = CULabelling.getString("PROD_Select");
            ChangeTabLink.Text = CULabelling.getString("PROD_EditImage");
            ltImageUpload.InnerText = CULabelling.getString("PROD_ImageUpload");
            btnUpload.Text = CULabelling.getString("PROD_Upload");
            btnShowImages.Text = CULabelling.getString("PROD_ShowImages");
            btnShowImagesList.Text = CULabelling.getString("PROD_ShowImagesName");
            btnDelete.Text = CULabelling.getString("PROD_Delete");
            btnSave.Text = CULabelling.getString("PROD_Save");
            rfvImageUpload.ErrorMessage = CULabelling.getString("PROD_CorrectVal");
            btnPreviewChoose.Text = CULabelling.getString("PROD_Choose");
            btnPreviewDelete.Text = CULabelling.getString("PROD_Delete");
            lnkPreviewDownload.Text = CULabelling.getString("PROD_Download");
            lbDeleteConfirmText.InnerText = CULabelling.getString("PROD_DeleteImageConfirm");
            btnOKDelete.Text = CULabelling.getString("PROD_OK");
            btnCancelDelete.Text = CULabelling.getString("PROD_Cancel");
            lbOverwrite.InnerText = CULabelling.getString("PROD_OverwriteImageConfirm");
            btnOverwrite.Text = CULabelling.getString("PROD_Overwrite");
            btnNewName.Text = CULabelling.getString("PROD_NewName");
            btnCancelOverwrite.Text = CULabelling.getString("PROD_Cancel");
        }
        #endregion

        #region loadImageDetail
        /// <summary>
        /// Fills the change tab for _SelectedFileName from the original file; if the file is
        /// outside the folder or missing, the fields keep their previous values.
        /// </summary>
        private void loadImageDetail()
        {

            string FileName = _SelectedFileName;
            string ServerPath = "";

            string sourcePath = Utility.GetSettingValue("PROD_Certificate_Path_Origin");
            string editingImagePath = "";
            int h = 0;
            int w = 0;

            sourcePath = Utility.ConCatPath("~", sourcePath);
            string folderPath = sourcePath;
            sourcePath = Utility.ConCatPath(sourcePath, FileName);
            ServerPath = Server.MapPath(sourcePath);
            if (IsInFolder(folderPath, ServerPath) && System.IO.File.Exists(ServerPath))
            {
                FileStream dFile = new System.IO.FileStream(ServerPath, System.IO.FileMode.Open, System.IO.FileAccess.Read);
                Bitmap img = new Bitmap(dFile);
                dFile.Close();
                FileInfo fi = new FileInfo(ServerPath);
                ChosenFilename.Text = FileName;
                // Kilobytes by integer division, as in the preview.
                ChosenSize.Text = (fi.Length / 1000).ToString() + " kb";
                ChosenResolution.Text = img.Size.Width + " x " + img.Size.Height;
                ChosenDPI.Text = img.HorizontalResolution.ToString() + " dpi";

                Utility.GetHeightWidth("PROD_Certificate_Size_ProductMnt", ref h, ref w);
                // Points the preview at the copy named by AddHeightWidthToFileName with the same
                // size setting SaveFile uses for its first copy, so the names match.
                editingImagePath = Utility.ConCatPath(_DefaultImagePath, Utility.AddHeightWidthToFileName(FileName, h, w));
                // Backslashes become forward slashes so the path works as a URL.
                imgCurrentImage.ImageUrl = editingImagePath.Replace('\\', '/');

            }
        }
        #endregion

        #region SetView
        /// <summary>
        /// Tab 1 runs loadImageDetail first and shows the change view only when a file is selected;
        /// otherwise it acts like tab 0.
        /// </summary>
        private void SetView(int tab)
        {
            //0 upload
            //1 change
            if (tab == 0)
            {
                Views.ActiveViewIndex = 0;
                ChangeTab.Attributes["class"] = "passivetab";
                ChooseTab.Attributes["class"] = "activetab";
            }
            else
            {
                loadImageDetail();
                if (string.IsNullOrEmpty(_SelectedFileName))
                {
                    Views.ActiveViewIndex = 0;
                    ChangeTab.Attributes["class"] = "passivetab";
                    ChooseTab.Attributes["class"] = "activetab";
                }
                else
                {
                    Views.ActiveViewIndex = 1;
                    ChangeTab.Attributes["class"] = "activetab";
                    ChooseTab.Attributes["class"] = "passivetab";
                }
            }
            // With no selection the change tab link is disabled; this method does not enable it
            // again.
            if (string.IsNullOrEmpty(_SelectedFileName))
            {
                ChangeTabLink.Enabled = false;
            }
            //always hide divOverwrite;
            divOverwrite.Style.Add("display", "none");
            // Every view switch also closes the preview and delete pop-ups.
            divPreviewPopUp.Visible = false;
            divDeletePopUp.Visible = false;

        }
        #endregion

        #region SaveFile
        /// <summary>
        /// Writes the original into the originals folder, then builds three copies with
        /// Utility.CreateImage for the ProductMnt, Size1 and Size2 size settings. Each copy goes
        /// into its own configured folder, which is created when missing.
        /// </summary>
        private void SaveFile(string filename)
        {
            try
            {
                // The cleaned name is used for the original and all three copies, so DeleteFile
                // must clean the same way to find them.
                filename = Renmenex.ContentUpdate.Utility.ReplaceCharacter(filename);
                string ServerPath = "";
                string sourcePath = Utility.GetSettingValue("PROD_Certificate_Path_Origin");
                string editingImagePath = Utility.GetSettingValue("PROD_Certificate_Path_ProductMnt");
                string imageSize1Path = Utility.GetSettingValue("PROD_Certificate_Path_Size1");
                string imageSize2Path = Utility.GetSettingValue("PROD_Certificate_Path_Size2");
                int h = 0;
                int w = 0;
                // Only names ending in gif get Gif; every other name, png and bmp included, gets
                // Jpeg for the copies.
                ImageFormat format = ImageFormat.Jpeg;
                if (filename.ToLower().EndsWith("gif"))
                {
                    format = ImageFormat.Gif;
                }
                sourcePath = Utility.ConCatPath("~", sourcePath);
                string folderPath = sourcePath;
                sourcePath = Utility.ConCatPath(sourcePath, filename);
                ServerPath = Server.MapPath(sourcePath);
                // Returns before anything is written if the cleaned name resolves outside the
                // originals folder.
                if (!IsInFolder(folderPath, ServerPath))
                {
                    return;
                }
                string serverDir = Utility.GetDirectoryPath(ServerPath);
                if (!Directory.Exists(serverDir))
                {
                    Directory.CreateDirectory(serverDir);
                }
                // A direct upload saves from the control. The overwrite and new-name paths find
                // the control empty, so they write the Session bytes and then drop them.
                if (fuImageUpload.HasFile)
                {
                    fuImageUpload.SaveAs(ServerPath);
                }
                else if (Session["PROD_CertificateUploadBytes"] is byte[])
                {
                    File.WriteAllBytes(ServerPath, (byte[])Session["PROD_CertificateUploadBytes"]);
                    Session.Remove("PROD_CertificateUploadBytes");
                }

                // h and w are reused by reference for each size setting in turn.
                Utility.GetHeightWidth("PROD_Certificate_Size_ProductMnt", ref h, ref w);
                editingImagePath = Utility.ConCatPath("~", editingImagePath);
                editingImagePath = Utility.ConCatPath(editingImagePath, Utility.AddHeightWidthToFileName(filename, h, w));
                editingImagePath = Server.MapPath(editingImagePath);
                serverDir = Utility.GetDirectoryPath(editingImagePath);
                if (!Directory.Exists(serverDir))
                {
                    Directory.CreateDirectory(serverDir);
                }
                // Copies are built from the original just written at ServerPath, so the original
                // must be saved first.
                Utility.CreateImage(ServerPath, editingImagePath, format, w, h, true);

                Utility.GetHeightWidth("PROD_Certificate_Size_Size1", ref h, ref w);
                imageSize1Path = Utility.ConCatPath("~", imageSize1Path);
                imageSize1Path = Utility.ConCatPath(imageSize1Path, Utility.AddHeightWidthToFileName(filename, h, w));
                imageSize1Path = Server.MapPath(imageSize1Path);
                serverDir = Utility.GetDirectoryPath(imageSize1Path);
                if (!Directory.Exists(serverDir))
                {
                    Directory.CreateDirectory(serverDir);
                }
                Utility.CreateImage(ServerPath, imageSize1Path, format, w, h, true);

                Utility.GetHeightWidth("PROD_Certificate_Size_Size2", ref h, ref w);
                imageSize2Path = Utility.ConCatPath("~", imageSize2Path);
                imageSize2Path = Utility.ConCatPath(imageSize2Path, Utility.AddHeightWidthToFileName(filename, h, w));
                imageSize2Path = Server.MapPath(imageSize2Path);
                serverDir = Utility.GetDirectoryPath(imageSize2Path);
                if (!Directory.Exists(serverDir))
                {
                    Directory.CreateDirectory(serverDir);
                }

                Utility.CreateImage(ServerPath, imageSize2Path, format, w, h, true);
            }
            catch (Exception ex)
            {
                // A failure partway through is shown on the page; files written before it stay in
                // place.
                lblMessage.Text = ex.Message;

            }
            finally
            {
                // Runs whether the save succeeded or failed.
                GC.Collect();
            }
        }
        #endregion

        #region DeleteFile
        /// <summary>
        /// Removes the original and the three copies, rebuilding their names exactly as SaveFile
        /// builds them; a delete is skipped when that file does not exist.
        /// </summary>
        private void DeleteFile(string filename)
        {
            try
            {
                filename = Renmenex.ContentUpdate.Utility.ReplaceCharacter(filename);
                string sourcePath = Utility.GetSettingValue("PROD_Certificate_Path_Origin");
                string ServerPath = "";
                string editingImagePath = Utility.GetSettingValue("PROD_Certificate_Path_ProductMnt");
                string imageSize1Path = Utility.GetSettingValue("PROD_Certificate_Path_Size1");
                string imageSize2Path = Utility.GetSettingValue("PROD_Certificate_Path_Size2");

                int h = 0;
                int w = 0;
         
                sourcePath = Utility.ConCatPath("~", sourcePath);
                string folderPath = sourcePath;
                sourcePath = Utility.ConCatPath(sourcePath, filename);
                ServerPath = Server.MapPath(sourcePath);
                // If the name resolves outside the originals folder, nothing is deleted, not even
                // the copies.
                if (!IsInFolder(folderPath, ServerPath))
                {
                    return;
                }
                if (File.Exists(ServerPath))
                {
                    File.Delete(ServerPath);
                }

                Utility.GetHeightWidth("PROD_Certificate_Size_ProductMnt", ref h, ref w);
                editingImagePath = Utility.ConCatPath("~", editingImagePath);
                editingImagePath = Utility.ConCatPath(editingImagePath, Utility.AddHeightWidthToFileName(filename, h, w));
                editingImagePath = Server.MapPath(editingImagePath);
                if (File.Exists(editingImagePath))
                {
                    File.Delete(editingImagePath);
                }

                Utility.GetHeightWidth("PROD_Certificate_Size_Size1", ref h, ref w);
                imageSize1Path = Utility.ConCatPath("~", imageSize1Path);
                imageSize1Path = Utility.ConCatPath(imageSize1Path, Utility.AddHeightWidthToFileName(filename, h, w));
                imageSize1Path = Server.MapPath(imageSize1Path);
                if (File.Exists(imageSize1Path))
                {
                    File.Delete(imageSize1Path);
                }

                Utility.GetHeightWidth("PROD_Certificate_Size_Size2", ref h, ref w);
                imageSize2Path = Utility.ConCatPath("~", imageSize2Path);
                imageSize2Path = Utility.ConCatPath(imageSize2Path, Utility.AddHeightWidthToFileName(filename, h, w));
                imageSize2Path = Server.MapPath(imageSize2Path);
                if (File.Exists(imageSize2Path))
                {
                    File.Delete(imageSize2Path);
                }
            
            }
            catch (Exception ex)
            {
                // Errors are shown on the page; btnOKDelete_Click still redraws the listing
                // afterwards.
                lblMessage.Text = ex.Message;

            }
        }
        #endregion

        #region CloseWindow
        /// <summary>
        /// Registers a script that passes the copy's URL and the file name to opener.UpdateImage
        /// and closes the pop-up; without an open opener the script does nothing.
        /// </summary>
        private void CloseWindow()
        {
            string strScript =
            @"
if (opener && !opener.closed)
{{
    opener.UpdateImage('{0}','{1}');
    self.close();
}}
";
            // Doubled braces survive string.Format as literal braces. "~/" becomes "../../" to
            // give the opener a relative URL, and both values are JavaScript-escaped to sit inside
            // single quotes.
            strScript = string.Format(strScript, HttpUtility.JavaScriptStringEncode(imgCurrentImage.ImageUrl.Replace("~/", "../../")), HttpUtility.JavaScriptStringEncode(ChosenFilename.Text));
            ClientScript.RegisterClientScriptBlock(this.GetType(), "CloseScript", strScript, true);
        }
        #endregion
    
        #region ClearImageInParentForm
        /// <summary>
        /// Calls opener.UpdateImage with two empty strings to clear the parent's image, and leaves
        /// this window open.
        /// </summary>
        private void ClearImageInParentForm()
        {
            string strScript =
            @"
if (opener && !opener.closed)
{{
    opener.UpdateImage('','');    
}}
";
            // Shares the "CloseScript" key with CloseWindow, so within one request only the first
            // of the two registrations takes effect.
            ClientScript.RegisterClientScriptBlock(this.GetType(), "CloseScript", strScript, true);
        }
        #endregion

        #region InitImages
        /// <summary>
        /// Lists the images in the originals folder and binds one page of them to the grid or the
        /// name list. It stores the page and mode in ViewState for btnOKDelete_Click; if the folder
        /// is missing, nothing is bound.
        /// </summary>
        private void InitImages(int pageindex, bool showNameList)
        {
            ViewState["pageid"] = pageindex;
            ViewState["showNameList"] = showNameList;
            string imagePath = Utility.GetSettingValue("PROD_Certificate_Path_Origin");
            imagePath = Utility.ConCatPath("~", imagePath);
            imagePath = Server.MapPath(imagePath);
            if (Directory.Exists(imagePath))
            {

                folder = new DirectoryInfo(imagePath);
                FileInfo[] temp = folder.GetFiles();
                // Cleared before refilling, so the list reflects the folder as it is now.
                files.Clear();
                foreach (FileInfo f in temp)
                {
                    // Keeps only jpg, gif, bmp, jpeg and png files, compared case-insensitively.
                    if (f.Extension.ToLower() == ".jpg"
                        || f.Extension.ToLower() == ".gif"
                        || f.Extension.ToLower() == ".bmp"
                        || f.Extension.ToLower() == ".jpeg"
                        || f.Extension.ToLower() == ".png"
                        )
                    {
                        files.Add(f);
                    }
                }
                int length = imagePerPage;
                // Example with 15 per page and 32 images: page 3 starts at index 30, and 30 + 15
                // exceeds 32, so length is 32 - 30 = 2.
                if ((pageindex - 1) * imagePerPage + imagePerPage > files.Count)
                {
                    length = files.Count - ((pageindex - 1) * imagePerPage);
                }
                FileInfo[] images = new FileInfo[length];
                // Copies only the slice for the requested page into the array that gets bound.
                files.CopyTo((pageindex - 1) * imagePerPage, images, 0, length);
                if (showNameList)
                {
                    rptImageList.Visible = false;
                    rptImageNameList.Visible = true;
                    rptImageNameList.DataSource = images;
                    rptImageNameList.DataBind();

                }
                else
                {
                    rptImageList.Visible = true;
                    rptImageNameList.Visible = false;
                    rptImageList.DataSource = images;
                    rptImageList.DataBind();
                }
                // Runs after files is filled because the pager counts that list.
                InitImagePager();
            }
        }
        #endregion

        #region InitImagePager
        private void InitImagePager()
        {
            int pageCount = 0;

            // Rounds up: 32 images give 32 / 15 = 2 full pages, plus one for the 2 left over, so
            // 3.
            pageCount = Convert.ToInt32(Math.Floor(Convert.ToDouble(files.Count / imagePerPage)));
            if (files.Count % imagePerPage > 0)
            {
                pageCount++;
            }
            // With one page or none, the pager is hidden.
            if (pageCount > 1)
            {
                int[] pages = new int[pageCount];
                rptPager.DataSource = pages;
                rptPager.DataBind();
                rptPager.Visible = true;
            }
            else
            {
                rptPager.Visible = false;
            }
        }
        #endregion

        #region SaveData
        /// <summary>
        /// Sets the selection and switches to the change tab, which loads the file's details.
        /// </summary>
        private void SaveData(string filename)
        {
            _SelectedFileName = filename;
            SetView(1);
        }
        #endregion

        #region IsInFolder
        /// <summary>
        /// Gives the root exactly one trailing separator, so C:\certs\a.jpg passes while
        /// C:\certs2\a.jpg does not match the prefix. GetFullPath resolves .. segments before the
        /// case-insensitive comparison.
        /// </summary>
        private bool IsInFolder(string folderPath, string serverPath)
        {
            string root = Path.GetFullPath(Server.MapPath(folderPath)).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) + Path.DirectorySeparatorChar;
            return Path.GetFullPath(serverPath).StartsWith(root, StringComparison.OrdinalIgnoreCase);
        }
        #endregion

        #endregion
    }
}
