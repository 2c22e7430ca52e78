/*
 * Runs a pop-up page for picking, uploading, previewing and deleting product images kept in a
 * configured origin folder. Uploads go through SaveFile, which writes the original and then
 * renders three resized copies for editing size, size 1 and size 2. DeleteFile removes the same
 * four files. When an uploaded name already exists, the file bytes wait in session until the user
 * picks overwrite or a new numbered name. The selected name, thumbnail folder and thumbnail box
 * size live in ViewState between postbacks, and SetView switches between the browse tab and the
 * edit tab. Choosing or clearing an image calls UpdateImage on the opener window through
 * registered client script.
 */
using System;
using System.Drawing;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using Renmenex.Product;
using Renmenex.ContentUpdate;
using Renmenex.Labelling;
using System.IO;
using File = System.IO.File;
using System.Drawing.Imaging;
using Utility = Renmenex.Product.Utility;

namespace Renmenex.ProductAdmin
{
    public class product_imageupload : System.Web.UI.Page
    {
        /// <summary>
        /// Page size for both the thumbnail grid and the name list; InitImages and InitImagePager
        /// both divide or multiply by it, so it must stay above zero.
        /// </summary>
        private int imagePerPage = 15;
        /// <summary>
        /// Read when the page object is built, on every request, and trimmed; it is the size tail
        /// appended to thumbnail names in rptImageList_ItemDataBound.
        /// </summary>
        private string PROD_Image_Size_ProductMnt = Renmenex.Product.Utility.GetSettingValue("PROD_Image_Size_ProductMnt").Trim();
        /// <summary>
        /// Image files found in the origin folder by the last InitImages call; InitImagePager
        /// counts this list, so it only holds data after InitImages has run in the same request.
        /// </summary>
        protected List<FileInfo> files = new List<FileInfo>();
        protected Renmenex.Labelling.Labelling CULabelling;
        protected DirectoryInfo folder;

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

        /// <summary>
        /// Kept in session as text so it outlives this page; a missing or non-numeric value reads
        /// as 0.
        /// </summary>
        public int _LanguageID
        {
            get
            {
                int ID = 0;
                if (Session["PROD_LanguageID"] != null)
                {
                    int.TryParse(Session["PROD_LanguageID"].ToString(), out ID);
                }
                return ID;
            }
            set
            {
                Session["PROD_LanguageID"] = value.ToString();

            }
        }

        /// <summary>
        /// Name of the image shown on the edit tab, carried across postbacks in ViewState; a
        /// missing entry, including a null assigned from an absent query string, reads back as an
        /// empty string.
        /// </summary>
        public string _SelectedFileName
        {
            get
            {
                if (this.ViewState["_SelectedFileName"] != null)
                {
                    return this.ViewState["_SelectedFileName"].ToString();
                }
                else
                {
                    return "";
                }
            }
            set
            {
                this.ViewState["_SelectedFileName"] = value;
            }
        }

        /// <summary>
        /// Application-relative folder of the editing-size images, set in Page_Load and used to
        /// build thumbnail URLs for the grid.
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
        /// Thumbnail box height in pixels, stored as text in ViewState and parsed back, so an unset
        /// value reads as 0.
        /// </summary>
        public int _DefaultImageHeight
        {
            get
            {
                int ID = 0;
                if (this.ViewState["_DefaultImageHeight"] != null)
                {
                    int.TryParse(this.ViewState["_DefaultImageHeight"].ToString(), out ID);
                }
                return ID;
            }
            set
            {
                this.ViewState["_DefaultImageHeight"] = value.ToString();
            }
        }

        /// <summary>
        /// Thumbnail box width in pixels, stored and read the same way as the height.
        /// </summary>
        public int _DefaultImageWidth
        {
            get
            {
                int ID = 0;
                if (this.ViewState["_DefaultImageWidth"] != null)
                {
                    int.TryParse(this.ViewState["_DefaultImageWidth"].ToString(), out ID);
                }
                return ID;
            }
            set
            {
                this.ViewState["_DefaultImageWidth"] = value.ToString();
            }
        }


        protected void Page_Load(object sender, EventArgs e)
        {
            // Setup runs only on the first request; later postbacks rely on the ViewState values
            // stored here.
            if (!this.IsPostBack)
            {
                this.initLabelling();
                // An "fi" query value preselects an image so the page opens on the edit tab below.
                this._SelectedFileName = Request.QueryString["fi"];

                this._DefaultImagePath = Renmenex.Product.Utility.GetSettingValue("PROD_Image_Path_ProductMnt");
                this._DefaultImagePath = Renmenex.Product.Utility.ConCatPath("~", this._DefaultImagePath);

                string path = Utility.GetSettingValue("PROD_Image_Path_Origin");
                path = Utility.ConCatPath("~", path);
                // The overwrite panel's placeholder image starts at the origin folder URL.
                imgOldImageTemp.ImageUrl = path;

                int Height = 0;
                int Width = 0;

                // The editing-size setting gives the box size used for each grid thumbnail.
                Utility.GetHeightWidth("PROD_Image_Size_ProductMnt", ref Height, ref Width);

                this._DefaultImageHeight = Height;
                this._DefaultImageWidth = Width;

                // Comparing with "" is enough here because the getter turns a null query value
                // into an empty string.
                if (this._SelectedFileName != "")
                {
                    this.SetView(1);
                }
                else
                {
                    this.SetView(0);
                }

            }
        }

        private void initLabelling()
        {
            // A non-empty "lang" query value replaces the session language; a non-numeric value
            // parses to 0 and is stored as 0.
            if (Request.QueryString["lang"] != null && Request.QueryString["lang"] != "")
            {
                int ID = 0;
                int.TryParse(Request.QueryString["lang"], out ID);
                if (this._LanguageID != ID)
                {
                    this._LanguageID = ID;
                }
            }
            
            // Captions below use the content-update identity's UI language, while the name-list
            // header in rptImageNameList_ItemDataBound uses _LanguageID.
            CULabelling = new Renmenex.Labelling.Labelling(Renmenex.ContentUpdate.Identity.UILanguageId);

           
            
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

        /// <summary>
        /// Fills the edit tab with the selected original's file size, pixel size and DPI, then
        /// points imgCurrentImage at its editing-size copy. Nothing changes when the name resolves
        /// outside the origin folder or the file does not exist.
        /// </summary>
        private void loadImageDetail()
        {
            string fileName = this._SelectedFileName;
            string originFile = "";
            string originPathRel = Utility.GetSettingValue("PROD_Image_Path_Origin");
            string editingImagePath = "";
            int Height = 0;
            int Width = 0;

            originPathRel = Utility.ConCatPath("~", originPathRel);
            string originFolderRel = originPathRel;
            originPathRel = Utility.ConCatPath(originPathRel, fileName);
            originFile = Server.MapPath(originPathRel);
            if (this.IsInsideFolder(originFolderRel, originFile) && File.Exists(originFile))
            {
                // The stream is opened read-only and closed as soon as the Bitmap has been built
                // from it.
                FileStream fileStream = new FileStream(originFile, FileMode.Open, FileAccess.Read);
                Bitmap bmp = new Bitmap(fileStream);
                fileStream.Close();
                FileInfo finfo = new FileInfo(originFile);

                ChosenFilename.Text = fileName;
                // Integer division by 1000, so a 2,500-byte file shows as "2 kb" and anything
                // under 1,000 bytes shows as "0 kb".
                ChosenSize.Text = (finfo.Length / 1000).ToString() + " kb";
                ChosenResolution.Text = bmp.Size.Width + " x " + bmp.Size.Height;
                ChosenDPI.Text = bmp.HorizontalResolution.ToString() + " dpi";

                Utility.GetHeightWidth("PROD_Image_Size_ProductMnt", ref Width, ref Height);
                // The first ref value from GetHeightWidth is passed first here, the same pairing
                // SaveFile uses, so this resolves to the copy SaveFile wrote.
                editingImagePath = Utility.ConCatPath(this._DefaultImagePath, Utility.AddHeightWidthToFileName(fileName, Width, Height));
                // Backslashes from path joining become forward slashes so the result works as a
                // URL.
                imgCurrentImage.ImageUrl = editingImagePath.Replace('\\', '/');
            }
        }

        /// <summary>
        /// Returns true only when filePath, after resolving segments such as "..", lies under the
        /// mapped folder; names that climb out of the folder are rejected by every caller.
        /// </summary>
        private bool IsInsideFolder(string folderRel, string filePath)
        {
            // The trailing separator keeps a sibling folder from matching: with base
            // "C:\img\orig\", the path "C:\img\origX\a.jpg" fails while "C:\img\orig\a.jpg"
            // passes. The match ignores case.
            string basePath = Path.GetFullPath(Server.MapPath(folderRel)).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) + Path.DirectorySeparatorChar;
            return Path.GetFullPath(filePath).StartsWith(basePath, StringComparison.OrdinalIgnoreCase);
        }

        private bool IsImageExtension(string filename)
        {
            string extension = Path.GetExtension(filename).ToLower();
            // Case-insensitive whitelist of five extensions; a name with no extension yields an
            // empty string and is refused.
            return extension == ".jpg" || extension == ".gif" || extension == ".bmp" || extension == ".jpeg" || extension == ".png";
        }

        /// <summary>
        /// Tab 0 shows the browse view. Any other value loads the selected image's details and
        /// shows the edit view, falling back to browse when nothing is selected.
        /// </summary>
        private void SetView(int tab)
        {
            if (tab == 0)
            {
                Views.ActiveViewIndex = 0;
                ChangeTab.Attributes["class"] = "passivetab";
                ChooseTab.Attributes["class"] = "activetab";

            }
            else
            {
                // Details load before the check so the edit tab's fields are filled whenever it
                // opens.
                this.loadImageDetail();
                if (string.IsNullOrEmpty(this._SelectedFileName) == false)
                {
                    Views.ActiveViewIndex = 1;
                    ChangeTab.Attributes["class"] = "activetab";
                    ChooseTab.Attributes["class"] = "passivetab";
                }
                else
                {
                    Views.ActiveViewIndex = 0;
                    ChangeTab.Attributes["class"] = "passivetab";
                    ChooseTab.Attributes["class"] = "activetab";
                }
            }

            // With no selection the edit tab link is disabled so the empty edit view cannot be
            // opened.
            if (string.IsNullOrEmpty(this._SelectedFileName))
            {
                ChangeTabLink.Enabled = false;
            }

            // Every switch hides the overwrite, preview and delete pop-ups. The overwrite panel
            // uses CSS display because btnUpload_Click reveals it the same way.
            this.divOverwrite.Style.Add("display", "none");
            divPreviewPopUp.Visible = false;
            divDeletePopUp.Visible = false;
        }

        /// <summary>
        /// Stores an uploaded image as the original and renders the three sized copies from it.
        /// Errors are shown in lblMessage rather than thrown, and any file written before the error
        /// stays on disk.
        /// </summary>
        private void SaveFile(string filename)
        {

            try
            {
                // The name is normalised first so the original and all three copies share one
                // stored name.
                filename = Renmenex.ContentUpdate.Utility.ReplaceCharacter(filename);
                string path = "";

                string originPathRel = Utility.GetSettingValue("PROD_Image_Path_Origin");
                string editingImagePathRel = Utility.GetSettingValue("PROD_Image_Path_ProductMnt");
                string imageSize1PathRel = Utility.GetSettingValue("PROD_Image_Path_Size1");
                string imageSize2PathRel = Utility.GetSettingValue("PROD_Image_Path_Size2");

                int Height = 0;
                int Width = 0;
                ImageFormat imgFormat = ImageFormat.Jpeg;

                // Only names ending in "gif" keep GIF output; every other accepted type, such as
                // png or bmp, is rendered as JPEG.
                if (filename.ToLower().EndsWith("gif"))
                {
                    imgFormat = ImageFormat.Gif;

                }

                originPathRel = Utility.ConCatPath("~", originPathRel);
                string originFolderRel = originPathRel;
                originPathRel = Utility.ConCatPath(originPathRel, filename);
                string fullOriginFilePath = Server.MapPath(originPathRel);
                // A non-image extension or a path outside the origin folder ends the method
                // silently, with nothing written.
                if (!this.IsImageExtension(filename) || !this.IsInsideFolder(originFolderRel, fullOriginFilePath))
                {
                    return;
                }

                //check Directory
                path = Utility.GetDirectoryPath(fullOriginFilePath);
                if (!Directory.Exists(path))
                {
                    Directory.CreateDirectory(path);
                }

                // On the upload postback the file comes from the control. On the overwrite or
                // new-name postback the control is empty, so the bytes btnUpload_Click put in
                // session are written instead. If neither exists, the copies are built from
                // whatever file is already at this path.
                if (fuImageUpload.HasFile)
                {
                    fuImageUpload.SaveAs(fullOriginFilePath);
                }
                else if (this.Session["PROD_UploadFileBytes"] is byte[])
                {
                    File.WriteAllBytes(fullOriginFilePath, (byte[])this.Session["PROD_UploadFileBytes"]);
                }

                #region Create editingimage
                // Each copy reads its own size setting into the shared Height and Width variables,
                // so each block must read its setting before it uses them.
                Utility.GetHeightWidth("PROD_Image_Size_ProductMnt", ref Height, ref Width);
                editingImagePathRel = Utility.ConCatPath("~", editingImagePathRel);
                editingImagePathRel = Utility.ConCatPath(editingImagePathRel, Utility.AddHeightWidthToFileName(filename, Height, Width));
                string fullEditingImagePath = Server.MapPath(editingImagePathRel);

                path = Utility.GetDirectoryPath(fullEditingImagePath);
                if (!Directory.Exists(path))
                {
                    Directory.CreateDirectory(path);
                }

                // Each copy is rendered from the original just written and named with its
                // dimensions; its folder is created first if missing.
                Utility.CreateImage(fullOriginFilePath, fullEditingImagePath, imgFormat, Width, Height, true);
                #endregion

                #region Create image size 1
                Utility.GetHeightWidth("PROD_Image_Size_Size1", ref Height, ref Width);
                imageSize1PathRel = Utility.ConCatPath("~", imageSize1PathRel);
                imageSize1PathRel = Utility.ConCatPath(imageSize1PathRel, Utility.AddHeightWidthToFileName(filename, Height, Width));
                string fullImageSize1Path = Server.MapPath(imageSize1PathRel);

                path = Utility.GetDirectoryPath(fullImageSize1Path);
                if (!Directory.Exists(path))
                {
                    Directory.CreateDirectory(path);
                }
                
                Utility.CreateImage(fullOriginFilePath, fullImageSize1Path, imgFormat, Width, Height, true);
                #endregion

                #region Create image size 2
                Utility.GetHeightWidth("PROD_Image_Size_Size2", ref Height, ref Width);
                imageSize2PathRel = Utility.ConCatPath("~", imageSize2PathRel);
                imageSize2PathRel = Utility.ConCatPath(imageSize2PathRel, Utility.AddHeightWidthToFileName(filename, Height, Width));
                string fullImageSize2Path = Server.MapPath(imageSize2PathRel);

                path = Utility.GetDirectoryPath(fullImageSize2Path);
                if (!Directory.Exists(path))
                {
                    Directory.CreateDirectory(path);
                }
                
                Utility.CreateImage(fullOriginFilePath, fullImageSize2Path, imgFormat, Width, Height, true);
                #endregion


            }
            catch (Exception ex)
            {
                this.lblMessage.Text = ex.Message;
            }
        }

        /// <summary>
        /// Removes the original and its three sized copies for one name. Errors go to lblMessage.
        /// </summary>
        private void DeleteFile(string filename)
        {
            try
            {
                filename = Renmenex.ContentUpdate.Utility.ReplaceCharacter(filename);
                string originPath = Utility.GetSettingValue("PROD_Image_Path_Origin");
                string editingImagePath = Utility.GetSettingValue("PROD_Image_Path_ProductMnt");
                string imageSize1Path = Utility.GetSettingValue("PROD_Image_Path_Size1");
                string imageSize2Path = Utility.GetSettingValue("PROD_Image_Path_Size2");
                int Height = 0;
                int Width = 0;

                originPath = Utility.ConCatPath("~", originPath);
                string originFolderRel = originPath;
                originPath = Utility.ConCatPath(originPath, filename);
                originPath = Server.MapPath(originPath);
                // Only the origin path is checked against its folder; the three copy names are
                // derived from the same normalised file name.
                if (!this.IsInsideFolder(originFolderRel, originPath))
                {
                    return;
                }
                // Each delete is guarded by an existence check, so a set with some files already
                // gone still has the rest removed.
                if (File.Exists(originPath))
                {
                    File.Delete(originPath);
                }
                #region delete editImage
                Utility.GetHeightWidth("PROD_Image_Size_ProductMnt", ref Width, ref Height);
                editingImagePath = Utility.ConCatPath("~", editingImagePath);
                editingImagePath = Utility.ConCatPath(editingImagePath, Utility.AddHeightWidthToFileName(filename, Width, Height));
                editingImagePath = Server.MapPath(editingImagePath);
                if (File.Exists(editingImagePath))
                {
                    File.Delete(editingImagePath);
                }
                #endregion
                #region delete imagesize1
                Utility.GetHeightWidth("PROD_Image_Size_Size1", ref Width, ref Height);
                imageSize1Path = Utility.ConCatPath("~", imageSize1Path);
                imageSize1Path = Utility.ConCatPath(imageSize1Path, Utility.AddHeightWidthToFileName(filename, Width, Height));
                imageSize1Path = Server.MapPath(imageSize1Path);
                if (File.Exists(imageSize1Path))
                {
                    File.Delete(imageSize1Path);
                }
                #endregion
                #region delete imagesize2
                Utility.GetHeightWidth("PROD_Image_Size_Size2", ref Width, ref Height);
                imageSize2Path = Utility.ConCatPath("~", imageSize2Path);
                imageSize2Path = Utility.ConCatPath(imageSize2Path, Utility.AddHeightWidthToFileName(filename, Width, Height));
                imageSize2Path = Server.MapPath(imageSize2Path);
                if (File.Exists(imageSize2Path))
                {
                    File.Delete(imageSize2Path);
                }
                #endregion
                
            }
            catch(Exception ex)
            {
                this.lblMessage.Text = ex.Message;  
            }
        }

        /// <summary>
        /// Sends the edit tab's image URL and file name to the opener's UpdateImage and closes this
        /// window, if the opener is still open.
        /// </summary>
        private void CloseWindow()
        {
            // Braces are doubled because the text goes through string.Format.
            string script = @"
if (opener && !opener.closed)
{{
    opener.UpdateImage('{0}','{1}');
    self.close();
}}
";
            // "~/" becomes "../../" so the opener receives a relative URL; both values are
            // JavaScript-encoded so quotes in a name cannot end the string literal early.
            script = string.Format(script, HttpUtility.JavaScriptStringEncode(this.imgCurrentImage.ImageUrl.Replace("~/", "../../")), HttpUtility.JavaScriptStringEncode(this.ChosenFilename.Text));

            // Shares the "CloseScript" key with ClearImageInParentForm; ASP.NET keeps only the
            // first block registered under a given type and key in one request.
            this.ClientScript.RegisterClientScriptBlock(this.GetType(), "CloseScript", script, true);

        }

        /// <summary>
        /// Tells the opener to blank its image and name, leaving this window open.
        /// </summary>
        private void ClearImageInParentForm()
        {
            string script = @"
if (opener && !opener.closed)
{{
    opener.UpdateImage('','');    
}}
";
            this.ClientScript.RegisterClientScriptBlock(this.GetType(), "CloseScript", script, true);
        }

        /// <summary>
        /// Lists the origin folder's image files one page at a time, either as thumbnails or as a
        /// name table, and rebuilds the pager. Pages are numbered from 1.
        /// </summary>
        private void InitImages(int pageindex, bool showNameList)
        {
            // Page and mode are saved so btnOKDelete_Click can redraw the same listing after a
            // delete.
            this.ViewState["pageid"] = pageindex;
            this.ViewState["showNameList"] = showNameList;
            string originPath = Utility.GetSettingValue("PROD_Image_Path_Origin");
            originPath = Utility.ConCatPath("~", originPath);
            originPath = Server.MapPath(originPath);
            // A missing origin folder leaves both repeaters and the pager as they were.
            if (!Directory.Exists(originPath))
            {
                return;
            }

            this.folder = new DirectoryInfo(originPath);
            // Files keep the order GetFiles returns; no sorting is applied.
            FileInfo[] items = this.folder.GetFiles();
            files.Clear();
            foreach (FileInfo fileInfo in items)
            {
                if (fileInfo.Extension.ToLower() == ".jpg" || fileInfo.Extension.ToLower() == ".gif" || fileInfo.Extension.ToLower() == ".bmp" || fileInfo.Extension.ToLower() == ".jpeg" || fileInfo.Extension.ToLower() == ".png")
                {
                    files.Add(fileInfo);
                }
            }

            int pagesize = imagePerPage;
            // The last page may be short. With 32 files and page 3: (3 − 1) × 15 + 15 = 45 > 32,
            // so pagesize = 32 − 30 = 2 and only items 30 and 31 are shown.
            if ((pageindex - 1) * imagePerPage + imagePerPage > files.Count)
            {
                pagesize = files.Count - (pageindex - 1) * imagePerPage;
            }

            FileInfo[] images = new FileInfo[pagesize];
            // Copies only the current page's slice, starting at (pageindex − 1) × 15.
            files.CopyTo((pageindex - 1) * imagePerPage, images, 0, pagesize);

            // Only one of the two repeaters is visible at a time; rptPager_ItemCommand reads that
            // visibility to keep the mode when paging.
            if (showNameList)
            {
                this.rptImageList.Visible = false;
                this.rptImageNameList.Visible = true;
                this.rptImageNameList.DataSource = images;
                this.rptImageNameList.DataBind();
            }
            else
            {
                this.rptImageList.Visible = true;
                this.rptImageNameList.Visible = false;
                this.rptImageList.DataSource = images;
                this.rptImageList.DataBind();
            }

            // Runs after files is filled, because the pager counts that list.
            this.InitImagePager();

        }

        private void InitImagePager()
        {
            int count = 0;

            // files.Count / imagePerPage is already integer division, so Math.Floor changes
            // nothing; the remainder check adds the partial page. With 32 files: 32 / 15 = 2,
            // remainder 2, giving 3 pages.
            count = Convert.ToInt32( Math.Floor(Convert.ToDouble(files.Count / imagePerPage)));
            if (files.Count % imagePerPage > 0)
            {
                count++;
            }
            // With one page or none the pager is hidden.
            if (count > 1)
            {
                // The array's values are never read; only its length sets the number of pager
                // items, which are numbered in rptPager_ItemDataBound.
                int[] pagepointer = new int[count];
                this.rptPager.DataSource = pagepointer;
                this.rptPager.DataBind();
                this.rptPager.Visible = true;
            }
            else
            {
                this.rptPager.Visible = false;
            }

        }

        /// <summary>
        /// Only records the chosen name and opens the edit tab, which loads its details.
        /// </summary>
        private void SaveData(string filename)
        {
            this._SelectedFileName = filename;
            this.SetView(1);
        }

        #region event handler

        /// <summary>
        /// Both tab links share this handler; the sender's ID decides which view opens.
        /// </summary>
        protected void ChooseTabLink_Click(object sender, EventArgs e)
        {
            if ((sender as LinkButton).ID == "ChooseTabLink")
            {
                this.SetView(0);
            }
            else
            {
                this.SetView(1);
            }
        }

        /// <summary>
        /// A new name is saved at once. An existing name instead shows the overwrite panel and
        /// parks the upload in session for btnOverwrite_Click or btnNewName_Click.
        /// </summary>
        protected void btnUpload_Click(object sender, EventArgs e)
        {
            try
            {
                if (this.fuImageUpload.HasFile)
                {
                    string strFilename = this.fuImageUpload.FileName;
                    string originPathRel = Utility.GetSettingValue("PROD_Image_Path_Origin");
                    originPathRel = Utility.ConCatPath("~", originPathRel);
                    originPathRel = Utility.ConCatPath(originPathRel, strFilename);
                    string originFilePath = Server.MapPath(originPathRel);
                    // The existence check uses the name exactly as uploaded.
                    if (File.Exists(originFilePath))
                    {
                        // The existing image is shown at a fixed 200 × 100 in the overwrite panel.
                        this.imgOldImage.ImageUrl = originPathRel;
                        this.imgOldImage.Width = 200;
                        this.imgOldImage.Height = 100;
                        this.divOverwrite.Style.Add("display", "");
                        this.Session["PROD_UploadFileName"] = strFilename;
                        // The bytes must be kept here because the file control is empty on the
                        // follow-up postback.
                        this.Session["PROD_UploadFileBytes"] = this.fuImageUpload.FileBytes;
                    }
                    else
                    {
                        this.SaveFile(strFilename);
                        // SaveData gets the normalised name so it matches the files SaveFile
                        // wrote.
                        this.SaveData(Renmenex.ContentUpdate.Utility.ReplaceCharacter(strFilename));
                    }
                }
            }
            catch (Exception ex)
            {
                this.lblMessage.Text = ex.Message;
            }
        }

        protected void btnSave_Click(object sender, EventArgs e)
        {
            // Hands the current edit-tab image to the opener and closes the pop-up.
            CloseWindow();
        }

        protected void btnDelete_Click(object sender, EventArgs e)
        {
            // Only the selection is cleared; no files are deleted, and the opener is told to blank
            // its image.
            this._SelectedFileName = "";
            this.SetView(0);
            this.ClearImageInParentForm();
        }

        protected void btnShowImages_Click(object sender, EventArgs e)
        {
            InitImages(1, false);
        }

        protected void btnShowImagesList_Click(object sender, EventArgs e)
        {
            InitImages(1, true);
        }

        /// <summary>
        /// Opens the preview pop-up for a clicked thumbnail or name row, showing the original's
        /// stats and a download link, and primes the Choose and Delete buttons with the file name.
        /// </summary>
        protected void btnPreview_Click(object sender, EventArgs e)
        {
            ImageButton btn = (ImageButton)sender;

            string originPath = Utility.GetSettingValue("PROD_Image_Path_Origin");
            string imageSizePath = Utility.GetSettingValue("PROD_Image_Size_ProductMnt");

            // The configured size text is removed from the argument; arguments set from plain file
            // names pass through unchanged unless they contain that text.
            string filename = btn.CommandArgument.Replace(imageSizePath, "");
            
            originPath = Utility.ConCatPath("~", originPath);
            string originFolderRel = originPath;
            originPath = Utility.ConCatPath(originPath, filename);
            string fullOriginPath = Server.MapPath(originPath);
            if (this.IsInsideFolder(originFolderRel, fullOriginPath) && File.Exists(fullOriginPath))
            {
                FileStream fileStream = new FileStream(fullOriginPath, FileMode.Open, FileAccess.Read);
                Bitmap bmp = new Bitmap(fileStream);
                fileStream.Close();
                FileInfo finfo = new FileInfo(fullOriginPath);

                imgPreviewImage.Height = 200;
                imgPreviewImage.Width = 400;
                imgPreviewImage.ImageUrl = originPath;
                ltPreviewFilename.Text = btn.CommandArgument;
                ltPreviewSize.Text = (finfo.Length / 1000).ToString() + " kb";
                ltPreviewResolution.Text = bmp.Size.Width + " x " + bmp.Size.Height;
                ltPreviewDPI.Text = bmp.HorizontalResolution.ToString() + " dpi";
                // The link passes the full server path, URL-encoded, to filedownload.ashx.
                lnkPreviewDownload.NavigateUrl = "filedownload.ashx?file=" + Server.UrlEncode(finfo.FullName);
                btnPreviewDelete.Visible = true;
                // Both buttons carry the name forward to btnPreviewDelete_Click and
                // btnPreviewChoose_Click.
                btnPreviewDelete.CommandArgument = filename;
                btnPreviewChoose.CommandArgument = filename;

                divPreviewPopUp.Visible = true;

            }
        }

        protected void rptImageList_ItemDataBound(object sender, RepeaterItemEventArgs e)
        {
            if (e.Item.ItemType == ListItemType.AlternatingItem || e.Item.ItemType == ListItemType.Item)
            {
                FileInfo fileInfo = (FileInfo)e.Item.DataItem;
                
                if (fileInfo != null)
                {
                    if (fileInfo.Extension.ToLower() == ".jpg" || fileInfo.Extension.ToLower() == ".gif" || fileInfo.Extension.ToLower() == ".bmp" || fileInfo.Extension.ToLower() == ".jpeg" || fileInfo.Extension.ToLower() == ".png")
                    {
                        ImageButton lb = (ImageButton)e.Item.FindControl("btnPreview");
                        // The thumbnail URL points at the editing-size copy: the default image
                        // folder plus the name with the size tail added.
                        lb.ImageUrl = Utility.ConCatPath(_DefaultImagePath, Utility.AddTailToFileName(fileInfo.Name, PROD_Image_Size_ProductMnt));
                        lb.CommandArgument = fileInfo.Name;
                        // The item's "li" element is sized to the thumbnail box read in Page_Load.
                        HtmlGenericControl script = (HtmlGenericControl)e.Item.FindControl("li");
                        script.Style.Add("width", this._DefaultImageWidth.ToString() + "px");
                        script.Style.Add("height", this._DefaultImageHeight.ToString() + "px");
                    }
                }
                else
                {
                    // Items whose data item is null are hidden.
                    e.Item.Visible = false;
                }
            }
        }

        protected void rptImageNameList_ItemDataBound(object sender, RepeaterItemEventArgs e)
        {
            if (e.Item.ItemType == ListItemType.AlternatingItem || e.Item.ItemType == ListItemType.Item)
            {
                FileInfo fileInfo = (FileInfo)e.Item.DataItem;
                ImageButton btn = (ImageButton)e.Item.FindControl("btnPreview");
                Literal ltName = (Literal)e.Item.FindControl("ltImagename");
                Literal ltDate = (Literal)e.Item.FindControl("ltDate");
                Literal ltSize = (Literal)e.Item.FindControl("ltSize");
                HtmlTableRow row = (HtmlTableRow)e.Item.FindControl("imagerow");

                ltName.Text = fileInfo.Name;
                ltDate.Text = fileInfo.CreationTime.ToString("dd.MM.yyyy HH:mm:ss");
                ltSize.Text = (fileInfo.Length / 1000) + " kb";
                btn.CommandArgument = fileInfo.Name;
                // The whole row is clickable: it posts back as a click on the row's btnPreview
                // button, so btnPreview_Click handles it.
                row.Attributes.Add("onclick", ClientScript.GetPostBackClientHyperlink(btn, "click"));

            }
            else if (e.Item.ItemType == ListItemType.Header)
            {
                // Header captions are built from _LanguageID, not from the identity language used
                // in initLabelling.
                CULabelling = new Renmenex.Labelling.Labelling(this._LanguageID);
                Literal ltName = (Literal)e.Item.FindControl("ltImagenameHeader");
                Literal ltDate = (Literal)e.Item.FindControl("ltDateHeader");
                Literal ltSize = (Literal)e.Item.FindControl("ltSizeHeader");

                ltName.Text = CULabelling.getString("PROD_ImageName");
                ltDate.Text = CULabelling.getString("PROD_Date");
                ltSize.Text = CULabelling.getString("PROD_Size");
            }


        }

        protected void rptPager_ItemDataBound(object sender, RepeaterItemEventArgs e)
        {
            if (e.Item.ItemType == ListItemType.AlternatingItem || e.Item.ItemType == ListItemType.Item)
            {
                LinkButton lb = (LinkButton)e.Item.FindControl("lnkPager");
                // Page numbers are 1-based, matching InitImages' page index.
                lb.Text = (e.Item.ItemIndex + 1).ToString();
                lb.CommandArgument = (e.Item.ItemIndex + 1).ToString();

            }
        }

        protected void rptPager_ItemCommand(object sender, RepeaterCommandEventArgs e)
        {
            if (e.CommandName == "paging")
            {
                // The current list mode is kept while paging.
                this.InitImages(Convert.ToInt32(e.CommandArgument), this.rptImageNameList.Visible);
            }
        }

        protected void lnkClosePreview_Click(object sender, EventArgs e)
        {
            divPreviewPopUp.Visible = false;
        }

        protected void btnPreviewChoose_Click(object sender, EventArgs e)
        {
            divPreviewPopUp.Visible = false;
            divDeletePopUp.Visible = false;
            this.SaveData(btnPreviewChoose.CommandArgument);
        }

        protected void btnPreviewDelete_Click(object sender, EventArgs e)
        {
            // Deletion needs a second confirmation; the file name moves to the OK button, which
            // btnOKDelete_Click reads.
            this.btnOKDelete.CommandArgument = btnPreviewDelete.CommandArgument;
            divDeletePopUp.Visible = true;
        }

        protected void imgDeleteClose_Click(object sender, EventArgs e)
        {
            divDeletePopUp.Visible = false;
        }

        protected void btnOKDelete_Click(object sender, EventArgs e)
        {
            Button btn = (Button)sender;
            this.DeleteFile(btn.CommandArgument);

            // Without saved state the listing returns to page 1 in thumbnail mode.
            int pageID = 1;
            bool shownamelist=false;
            if(this.ViewState["pageid"]!=null)
            {
                int.TryParse(this.ViewState["pageid"].ToString(), out pageID);
            }
            if (this.ViewState["showNameList"] != null)
            {
                bool.TryParse(this.ViewState["showNameList"].ToString(), out shownamelist);
            }

            this.InitImages(pageID, shownamelist);
            divPreviewPopUp.Visible = false;
            divDeletePopUp.Visible = false;

        }

        protected void btnCancelDelete_Click(object sender, EventArgs e)
        {
            divDeletePopUp.Visible = false;
        }

        /// <summary>
        /// SaveFile finds the file control empty on this postback and writes the parked session
        /// bytes over the existing file. The session entries are then removed and the overwrite
        /// panel hidden.
        /// </summary>
        protected void btnOverwrite_Click(object sender, EventArgs e)
        {
            string uploadName = Convert.ToString(this.Session["PROD_UploadFileName"]);
            this.SaveFile(uploadName);
            this.SaveData(Renmenex.ContentUpdate.Utility.ReplaceCharacter(uploadName));
            this.Session.Remove("PROD_UploadFileName");
            this.Session.Remove("PROD_UploadFileBytes");
            this.divOverwrite.Style.Add("display", "none");
        }

        protected void btnNewName_Click(object sender, EventArgs e)
        {
            string uploadName = Convert.ToString(this.Session["PROD_UploadFileName"]);
            string filename = uploadName;
            string originPath = Utility.GetSettingValue("PROD_Image_Path_Origin");
            originPath = Utility.ConCatPath("~", originPath);
            string originFilePath;
            int index = 1;

            // Tries tails "1", "2", … on the uploaded name until no origin file has that name; the
            // first candidate always carries tail "1", even when the plain name is taken only
            // once.
            do
            {
                filename = Utility.AddTailToFileName(uploadName, index.ToString());
                
                originFilePath = Server.MapPath(Utility.ConCatPath(originPath, filename));
                index++;
            }
            while (File.Exists(originFilePath));

            // SaveFile writes the parked bytes under the new name, and SaveData receives the same
            // normalised name.
            this.SaveFile(filename);
            this.SaveData(Renmenex.ContentUpdate.Utility.ReplaceCharacter(filename));
            this.Session.Remove("PROD_UploadFileName");
            this.Session.Remove("PROD_UploadFileBytes");
            this.divOverwrite.Style.Add("display", "none");
        }
        #endregion
    }

}
