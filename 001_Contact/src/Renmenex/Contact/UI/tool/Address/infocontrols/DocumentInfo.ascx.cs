/*
 * Shows a contact's documents as one grid per document type and lets the user add, edit or delete
 * them within the same user control. Page_Load rebuilds every grid on each request through
 * InitGrids. The row handler adds file links and edit and delete image buttons whose
 * CommandArgument carries container and type ids. Both the edit and the new path run
 * InitDocumentForm, which writes the input form as HTML and keeps the container id and document
 * type in ViewState. SaveFields and the delete handler act on those values and end with a redirect
 * to the same URL.
 */
using System;
using System.Data;
using System.Linq;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Data.Sql;
using System.Data.SqlClient;
using Renmenex.ContentUpdate;
using Renmenex.Labelling;



namespace Renmenex.Contact.UI.tool.Address.infocontrols
{
    public class DocumentInfo : System.Web.UI.UserControl
    {
        /// <summary>
        /// Built on every Page_Load for the current UI language; Labelling reads all captions
        /// through it.
        /// </summary>
        protected Renmenex.Labelling.Labelling CULabelling;
        /// <summary>
        /// UI language id, left at 0 when reading the identity throws; it also selects the language
        /// of the document types.
        /// </summary>
        protected int MaskLanguage;

        /// <summary>
        /// Gathers JavaScript lines that push field names into textboxValidationArray or
        /// dateboxValidationArray; InitDocumentForm appends to it.
        /// </summary>
        protected Literal ScriptValidationLiteral;
        protected HtmlGenericControl DeletePanel;
        protected HtmlGenericControl DeleteTitleLabel;
        protected ImageButton DeleteCloseImageButton;
        protected HtmlGenericControl DeleteTextLabel;
        /// <summary>
        /// Carries the clicked row's delete CommandArgument ("containerId/typeId/visibleColumns")
        /// from Grid_DeleteRow to DeleteDeleteButton_Click.
        /// </summary>
        protected TextBox DeleteDocumentTextBox;
        protected Button DeleteDeleteButton;
        protected Button DeleteCancelButton;
        protected HtmlGenericControl PartContainer;
        protected HtmlAnchor TitleLink;
        protected MultiView DocumentMultiView;
        protected View NewDocumentView;
        protected HtmlGenericControl NewOrder;
        protected ImageButton NewImageButton;
        protected View SelectDocumentTypeView;
        protected Label DocumentTypeLabel;
        protected DropDownList DocumentTypeDropDownList;
        protected Button SelectTypeButton;
        protected View NewDocumentInputView;
        protected Literal ValidationSummaryLiteral;
        protected Literal ValidationDateSummaryLiteral;
        protected HtmlGenericControl FieldList;
        protected Button SaveButton;
        protected Button CancelButton;
        protected HtmlGenericControl ContentGrid;

        //********* INIT PAGE *************************************************************
        protected void Page_Load(object sender, EventArgs e)
        {
            // Preset so a failing identity lookup below still leaves language 0.
            MaskLanguage = 0;
            try
            { MaskLanguage = Renmenex.ContentUpdate.Identity.UILanguageId; }
            catch { }

            //--- TRANSLATION ----
            CULabelling = new Renmenex.Labelling.Labelling(MaskLanguage);

            // Runs on postbacks as well, because the grid buttons are created in code and must
            // exist again before their Click events can fire.
            InitGrids();

            if (!IsPostBack)
            {
                Labelling();

                // Only the CSS width of the container differs between Info.aspx and other host
                // pages.
                if (Request.Path.Contains("Info.aspx"))
                {
                    PartContainer.Attributes.Add("class", "PartL");
                }
                else
                {
                    PartContainer.Attributes.Add("class", "PartXL");
                }

            }

        }
        //********** END INIT PAGE *********************************************************/

        //********* INIT GRIDS ************************************************************
        private void InitGrids()
        {
            // One grid is produced per document type loaded for MaskLanguage.
            DocumentTypes documenttypes = new DocumentTypes();
            documenttypes.LanguageID = MaskLanguage;
            documenttypes.Load();

            // Clearing first stops a second call in the same request, as in SaveFields or the
            // delete handler, from adding duplicate grids.
            ContentGrid.Controls.Clear();

            for (int i = 0; i < documenttypes.Count; i++)
            {
                GridView gv = new GridView();
                HtmlGenericControl headAct = new HtmlGenericControl("h2");

                headAct.EnableViewState = false;
                gv.EnableViewState = false;

                gv.AutoGenerateColumns = false;
                gv.CssClass = "table_noclick";


                gv.GridLines = GridLines.None;
                gv.RowStyle.CssClass = "row";
                gv.AlternatingRowStyle.CssClass = "altrow";
                gv.EditRowStyle.CssClass = "editrow";
                gv.PagerStyle.CssClass = "paging";

                gv.DataKeyNames = new string[] { "Id" };
                // IDs come from the type caption, so the same types give the same control tree on
                // each request and postback events can reach their buttons.
                gv.ID = documenttypes[i].Caption + "_grid";
                gv.RowDataBound += new GridViewRowEventHandler(Grid_RowDataBound);
                gv.DataBound += new EventHandler(gv_DataBound);

                // GridColumns is read with 1-based indexes, from 1 up to Count inclusive.
                for (int cols = 1; cols <= documenttypes[i].GridColumns.Count; cols++)
                {
                    TemplateField bfVisvl = new TemplateField();
                    bfVisvl.HeaderText = documenttypes[i].GridColumns[cols].Caption;
                    if (documenttypes[i].GridColumns[cols].ClassId == (int)CUClass.DateField)
                    {
                        bfVisvl.ItemStyle.CssClass = "GridDate";
                    }
                    // SortExpression holds the column's Position, not a sort key;
                    // Grid_RowDataBound uses it to pick the container object for that cell.
                    bfVisvl.SortExpression = documenttypes[i].GridColumns[cols].Position.ToString();

                    gv.Columns.Add(bfVisvl);
                }

                // The second-to-last column, filled with a file-type icon link in
                // Grid_RowDataBound.
                TemplateField bfLINI = new TemplateField();

                bfLINI.ItemStyle.CssClass = "rightcol";

                gv.Columns.Add(bfLINI);

                // The last column, which holds the edit and delete buttons.
                TemplateField bfEdit = new TemplateField();

                bfEdit.HeaderText = "";
                bfEdit.ItemStyle.CssClass = "rightcol";

                gv.Columns.Add(bfEdit);

                Documents documents = new Documents();
                // Convert.ToInt32 turns a missing ContactID query value into 0.
                documents.ContactId = Convert.ToInt32(Request.QueryString["ContactID"]);
                documents.DocumentTypeId = documenttypes[i].ID;
                documents.Load();

                // The tooltip passes "typeId/visibleColumns" to the row handler during DataBind;
                // for example type 7 with value 3 gives "7/3". gv_DataBound clears it afterwards.
                gv.ToolTip = documents.DocumentTypeId.ToString() + "/" + documenttypes[i].VisibleColumns;

                // The heading appears only when the type has documents; the grid itself is added
                // either way.
                if (documents.DocumentContainers.Count > 0)
                {
                    headAct.ID = "Header" + i;
                    headAct.InnerText = documenttypes[i].Caption;
                    ContentGrid.Controls.Add(headAct);
                }
                ContentGrid.Controls.Add(gv);

                gv.DataSource = documents.DocumentContainers;
                gv.DataBind();

            }
        }
        //********** END INIT GRIDS ************************************************************/
        //************** GRID DATABOUND  *******************************************************/
        protected void gv_DataBound(object sender, EventArgs e)
        {
            // Runs after all rows are bound, so the tooltip has already served its purpose for
            // Grid_RowDataBound.
            GridView gv = (GridView)sender;

            gv.ToolTip = "";
        }
        //************** END GRID DATABIND  ****************************************************/


        //************ ROWDATABOUND **************************************************************/
        protected void Grid_RowDataBound(object sender, GridViewRowEventArgs e)
        {

            if (e.Row.RowType == DataControlRowType.DataRow)
            {
                GridView gv = (GridView)sender;
                // Each data item is one document container from documents.DocumentContainers.
                Container cont = (Container)e.Row.DataItem;

                int doctypeid = int.Parse(gv.ToolTip.Substring(gv.ToolTip.IndexOf("/") + 1));

                // The last two columns are skipped here because they are the file and button
                // columns added after the data columns.
                for (int cl = 0; cl < gv.Columns.Count - 2; cl++)
                {
                    Literal lt = new Literal();

                    // The column's SortExpression (its Position) indexes cont.Objects.
                    Renmenex.ContentUpdate.Obj o = cont.Objects[int.Parse(gv.Columns[cl].SortExpression)];

                    if (o.ClassId == (int)CUClass.Field)
                    {
                        Field f = new Field();
                        f.Load(o.Id);

                        // Plain field values are HTML-encoded before they are shown.
                        lt.Text = HttpUtility.HtmlEncode(f.Value);
                    }
                    if (o.ClassId == (int)CUClass.DateField)
                    {
                        DateField f = new DateField();
                        f.Load(o.Id);

                        lt.Text = f.Value;
                    }

                    e.Row.Cells[cl].Controls.Add(lt);
                }

                TableCell currcell = e.Row.Cells[e.Row.Cells.Count - 2];

                // The document's file is read from Files[1], the same slot InitDocumentForm uses.
                File file = cont.Files[1];

                // An empty file name means no file was uploaded, so no icon link is added.
                if (file.FileName != "")
                {
                    file.Preview = true;
                    // WebId takes the id of the file's first Contact parent before Src is read
                    // below.
                    file.WebId = file.GetParentObjects((int)CUClass.Contact)[1].Id;

                    HyperLink hyp = new HyperLink();
                    // The icon name is the lowercased Filetype property, for example "pdf" gives
                    // ../../img/filetype/pdf.gif.
                    hyp.ImageUrl = "../../img/filetype/" + file.Properties["Filetype"].Value.ToLower() + ".gif";
                    hyp.NavigateUrl = file.Src;
                    hyp.Target = "_blank";

                    currcell.Controls.Add(hyp);
                }




                currcell = e.Row.Cells[e.Row.Cells.Count - 1];



                ImageButton btnE = new ImageButton();
                // Fixed IDs repeat on each row but stay unique within their row's naming
                // container.
                btnE.ID = "SelectButton";
                btnE.Click += new ImageClickEventHandler(Grid_SelectedIndexChanged);
                btnE.ImageUrl = "../../img/icon/pencil-p.gif";
                // Edit argument is "containerId/typeId": container 42 with tooltip "7/3" gives
                // "42/7".
                btnE.CommandArgument = cont.Id.ToString() + "/" + gv.ToolTip.Substring(0, gv.ToolTip.IndexOf("/"));
                btnE.CausesValidation = false;

                currcell.Controls.Add(btnE);

                ImageButton btnD = new ImageButton();
                btnD.Click += new ImageClickEventHandler(Grid_DeleteRow);
                btnD.ImageUrl = "../../img/icon/delete.gif";
                btnD.ID = "DeleteButton";
                // Delete argument appends the whole tooltip, for example "42/7/3"; only the part
                // before the first "/" is read later.
                btnD.CommandArgument = cont.Id.ToString() + "/" + gv.ToolTip;
                btnD.CausesValidation = false;

                currcell.Controls.Add(btnD);

            }
        }
        //*********** END ROWDATABOUND ************************************************************/

        //**************** DELETE ROW *************************************************************
        protected void Grid_DeleteRow(object sender, ImageClickEventArgs e)
        {
            ImageButton btn = (ImageButton)sender;

            // Deletion waits for confirmation in the panel; nothing is removed until
            // DeleteDeleteButton_Click.
            DeletePanel.Visible = true;

            DeleteDocumentTextBox.Text = btn.CommandArgument;
        }

        //**************** DELETE ROW *************************************************************/

        //********** SELECTEDINDEXCHANGED *********************************************************/
        protected void Grid_SelectedIndexChanged(object sender, ImageClickEventArgs e)
        {
            ImageButton btn = (ImageButton)sender;

            // Text before the first "/" is the container id: "42/7" loads container 42. Because it
            // is non-zero, InitDocumentForm does not need the DocumentType ViewState entry.
            InitDocumentForm(int.Parse(btn.CommandArgument.Substring(0, btn.CommandArgument.IndexOf("/"))));

            // Text after the "/" (7 in "42/7") is kept as the document type so SaveFields can
            // assign it.
            this.ViewState.Add("DocumentType", int.Parse(btn.CommandArgument.Substring(btn.CommandArgument.IndexOf("/") + 1)));

            // View index 2 shows the generated form; Save and Cancel return to index 0.
            DocumentMultiView.ActiveViewIndex = 2;
        }
        //********** END SELECTEDINDEXCHANGED **************************************************/

        //******************** LABELLING  ******************************************************/
        private void Labelling()
        {
            DocumentTypeLabel.Text = CULabelling.getString("DocumentCategoryLabel");
            SelectTypeButton.Text = CULabelling.getString("OKButton");
            SaveButton.Text = CULabelling.getString("SaveButton");
            CancelButton.Text = CULabelling.getString("CancelButton");

            TitleLink.InnerHtml = CULabelling.getString("DocumentsLabel");

            DeleteDeleteButton.Text = CULabelling.getString("OKButton");
            DeleteCancelButton.Text = CULabelling.getString("CancelButton");
            DeleteTextLabel.InnerText = CULabelling.getString("DeleteQuestionMessage ");
            DeleteTitleLabel.InnerText = CULabelling.getString("DeleteLabel");

            ValidationSummaryLiteral.Text = CULabelling.getString("RequiredValidationErrorMessage");
            ValidationDateSummaryLiteral.Text = CULabelling.getString("DateValidationErrorMessage");
        }
        //******************** END LABELLING  ******************************************************/

        //**************** FILL DOCUMENT TYPES ****************************************************/
        private int FillDocumentTypes()
        {
            // The same list InitGrids uses, bound so each item's value is the type ID and its text
            // the caption.
            DocumentTypes dt = new DocumentTypes();
            dt.LanguageID = MaskLanguage;
            dt.Load();

            DocumentTypeDropDownList.DataSource = dt;
            DocumentTypeDropDownList.DataValueField = "ID";
            DocumentTypeDropDownList.DataTextField = "Caption";
            DocumentTypeDropDownList.DataBind();

            DocumentTypeDropDownList.SelectedIndex = 0;

            // The count lets NewImageButton_Click skip the selection step when only one type
            // exists.
            return dt.Count;
        }
        //**************** END FILL DOCUMENT TYPES **************************************************/

        //**************** INIT DOCUMENT FORM *******************************************************/
        private void InitDocumentForm(int containerid)
        {
            Container cont = new Container();

            // Container id 0 means a new document; ViewState["DocumentType"] must already be set
            // by SelectTypeButton_Click or NewImageButton_Click.
            if (containerid == 0)
            {
                // New 
                DocumentType doctype = new DocumentType();
                doctype.ID = int.Parse(ViewState["DocumentType"].ToString());
                doctype.LanguageID = MaskLanguage;
                doctype.Load();

                ObjectSet os = new ObjectSet();
                os.LoadByName(doctype.ObjectsetName);

                // A new container entry is created in the type's object set as soon as the form
                // opens, before anything is saved.
                cont = os.AddEntry();
            }
            else
            {
                cont.Load(containerid);
            }

            // Draw form
            FieldList.InnerHtml = "<ul>";

            foreach (Renmenex.ContentUpdate.Obj o in cont.Objects)
            {

                if (o.ClassId == (int)CUClass.Field)
                {
                    Field f = new Field();
                    f.Load(o.Id);

                    // Each input is named by ObjName and followed by a hidden "ObjName_val" marker
                    // span.
                    FieldList.InnerHtml = FieldList.InnerHtml + "<li><label>" + f.Caption + "</label>" + f.MaskBox(f.ObjName) + "<span id=\"" + f.ObjName + "_val\" style=\"display:none\">*</span></li>";

                    // Only fields whose Mandatory property is the string "true" are added to the
                    // required-text check.
                    if (f.Properties["Mandatory"].Value == "true")
                    {
                        ScriptValidationLiteral.Text = ScriptValidationLiteral.Text + "textboxValidationArray[textboxValidationArray.length]='" + f.ObjName + "';\n\r";
                    }
                }
                if (o.ClassId == (int)CUClass.DateField)
                {
                    DateField f = new DateField();
                    f.Load(o.Id);

                    FieldList.InnerHtml = FieldList.InnerHtml + "<li><label>" + f.Caption + "</label>" + f.MaskBox(f.ObjName, "", "") + "<span id=\"" + f.ObjName + "_val\" style=\"display:none\">**</span></li>";

                    // Every date field goes into the date check, whether mandatory or not.
                    ScriptValidationLiteral.Text = ScriptValidationLiteral.Text + "dateboxValidationArray[dateboxValidationArray.length]='" + f.ObjName + "';\n\r";
                }

            }

            // File is always container.Files[1]
            Renmenex.ContentUpdate.File file = cont.Files[1];

            // Both branches render the same link to contactfileWindow; only the shown file name
            // differs, encoded when present.
            if (file.FileName == "")
            {
                FieldList.InnerHtml = FieldList.InnerHtml + "<li><label>" + file.Caption + "</label><a href=\"javascript:contactfileWindow(" + file.Id + ", 0);\"><img src=\"../img/class/class9.gif\" alt=\"\" /><span id=\"file\"></span></a></li>";
            }
            else
            {
                FieldList.InnerHtml = FieldList.InnerHtml + "<li><label>" + file.Caption + "</label><a href=\"javascript:contactfileWindow(" + file.Id + ", 0);\"><img src=\"../img/class/class9.gif\" alt=\"\" /><span id=\"file\">" + HttpUtility.HtmlEncode(file.FileName) + "</span></a></li>";
            }

            FieldList.InnerHtml = FieldList.InnerHtml + "</ul>";
            // SaveFields reloads this container id on the postback from the Save button.
            ViewState.Add("filecontainer", cont.Id);

            // Form submission now runs the client-side ValidateFormFields first.
            Page.Form.Attributes.Add("onsubmit", "return ValidateFormFields();");

        }
        //**************** END INIT DOCUMENT FORM ***************************************************/

        //***************** SAVEFIELDS ***************************************************************/
        private void SaveFields()
        {


            Container cont = new Container();
            // ViewState holds the container id set by InitDocumentForm; a missing entry converts
            // to 0.
            cont.Load(Convert.ToInt32(ViewState["filecontainer"]));


            // Saving fields...
            foreach (Renmenex.ContentUpdate.Obj o in cont.Objects)
            {
                if (o.ClassId == (int)CUClass.Field)
                {
                    Field f = new Field();
                    f.Load(o.Id);

                    // Posted values are matched by ObjName, the input names written by
                    // InitDocumentForm.
                    f.Value = Request.Form[f.ObjName];
                }
                if (o.ClassId == (int)CUClass.DateField)
                {
                    DateField f = new DateField();
                    f.Load(o.Id);

                    f.Value = Request.Form[f.ObjName];
                }
            }

            Document doc = new Document();
            // Loads the document already linked to the container when editing; for a new container
            // the same Save path is used.
            doc.LoadByContainer(cont.Id);
            doc.ContactId = Convert.ToInt32(Request.QueryString["ContactID"]);
            doc.ContainerId = cont.Id;
            doc.DocumentTypeId = Convert.ToInt32(ViewState["DocumentType"].ToString());
            doc.Save();

            // Rebuilds the grids with the saved data in case the page is still rendered.
            InitGrids();

            // Passing false avoids ending the response at once, so SaveButton_Click still runs
            // after this; the browser then requests the same URL again.
            Response.Redirect(Request.Url.AbsoluteUri, false);
        }
        //***************** END SAVEFIELDS **********************************************************/
        //*********** DELETE ******************************************************************/
        protected void DeleteCancelButton_Click(object sender, EventArgs e)
        {
            DeletePanel.Visible = false;
        }
        /// <summary>
        /// Confirms the pending delete from the panel.
        /// </summary>
        protected void DeleteDeleteButton_Click(object sender, EventArgs e)
        {
            Document doc = new Document();

            // Takes the container id before the first "/" of the stored argument: "42/7/3" gives
            // 42.
            doc.LoadByContainer(int.Parse(DeleteDocumentTextBox.Text.Substring(0, DeleteDocumentTextBox.Text.IndexOf("/"))));

            doc.Delete();

            // Refresh grid
            InitGrids();

            Response.Redirect(Request.Url.AbsoluteUri, false);
        }

        /// <summary>
        /// Same handling with the ImageButton click signature, so an image button can also close
        /// the panel.
        /// </summary>
        protected void DeleteCancelButton_Click(object sender, ImageClickEventArgs e)
        {
            DeletePanel.Visible = false;
        }
        //*********** END DELETE **************************************************************/
        //********** BUTTON CLICK *************************************************************/
        protected void SaveButton_Click(object sender, EventArgs e)
        {
            SaveFields();
            // Resets to the first view; the redirect in SaveFields follows once the request
            // finishes.
            DocumentMultiView.ActiveViewIndex = 0;
        }
        protected void CancelButton_Click(object sender, EventArgs e)
        {
            DocumentMultiView.ActiveViewIndex = 0;
        }
        protected void SelectTypeButton_Click(object sender, EventArgs e)
        {
            // Stores the dropdown value as a string; later readers parse it back with ToString and
            // int conversion.
            ViewState.Add("DocumentType", DocumentTypeDropDownList.SelectedValue);
            InitDocumentForm(0);

            DocumentMultiView.ActiveViewIndex = 2;
        }
        protected void NewImageButton_Click(object sender, ImageClickEventArgs e)
        {
            // With more than one type the user chooses first in view 1; otherwise the single
            // preselected type opens the form directly.
            if (FillDocumentTypes() > 1)
            {
                DocumentMultiView.ActiveViewIndex = 1;
            }
            else
            {
                ViewState.Add("DocumentType", DocumentTypeDropDownList.SelectedValue);
                InitDocumentForm(0);
                DocumentMultiView.ActiveViewIndex = 2;
            }
        }
        //********** END BUTTON CLICK *********************************************************/
    }

}
