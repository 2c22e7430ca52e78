/*
 * Lists stored messages in a grid that can be filtered, sorted and paged, and opens one message
 * with its details, read state and soft delete. Page_Load rebuilds the Messages and Message data
 * objects on every request, but builds the dropdowns, labels and first grid only on the first
 * request. InitGrid copies the filters and sort settings into Messages, runs the search and binds
 * the grid. It also writes the sort state to ViewState, and the paging, close and delete handlers
 * read it back because the sort fields reset to their defaults on each request. Clicking a row
 * posts back an Edit command, which selects the row and fills the message panel through InitEmail.
 */
using System;
using System.Data;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using Microsoft.ApplicationBlocks.Data;
using Renmenex.MessageHandler.UI.Class;
using System.Data.SqlClient;
using Renmenex.ContentUpdate;
using Renmenex.Labelling;
using System.Globalization;

namespace Renmenex.MessageHandler.UI.Controls
{
    public partial class MessageOverview : System.Web.UI.UserControl
    {
        #region Variables
        /// <summary>
        /// Search and result list bound to the grid; row data is read back from it by
        /// DataItemIndex.
        /// </summary>
        protected Messages messages;
        /// <summary>
        /// The single message opened from the grid; its ID comes from the selected row's data key.
        /// </summary>
        protected Message message;
        protected Renmenex.Labelling.Labelling CULabelling;

        /// <summary>
        /// Sort defaults are header column 3, field "created", newest first. Field initializers run
        /// again on every request, so handlers restore the current sort from ViewState before
        /// calling InitGrid.
        /// </summary>
        protected int sortIndex = 3;
        protected string sortExpression = "created";
        protected string sortDirection = "DESC";
        #endregion

        #region Page Load
        protected void Page_Load(object sender, EventArgs e)
        {
            // Language 0 is used when Identity.UILanguageId throws.
            int LanguageId = 0;
            try
            {
                LanguageId = Identity.UILanguageId;
            }
            catch { }

            CULabelling = new Renmenex.Labelling.Labelling(LanguageId);

            messages = new Messages();
            messages.ConnString = DBTools.DSN;

            message = new Message();
            message.ConnString = DBTools.DSN;

            // Dropdown items, label texts and grid rows persist in view state after the first
            // request, so they are built only once; later postbacks rebind through the event
            // handlers.
            if (!Page.IsPostBack)
            {
                InitDropDown();

                Labelling();
                InitGrid();
            }

            // Panels start hidden on every request; the event handlers, which run after Page_Load,
            // show the ones their action needs.
            MessagePanel.Visible = false;
            DeletePanel.Visible = false;
            DetailPanel.Visible = false;
        }
        #endregion Page Load

        #region Labeling
        /// <summary>
        /// Sets the fixed texts of the filter form, message panel and delete dialog from
        /// CULabelling; the texts then persist in view state, so this runs only on first load.
        /// </summary>
        protected void Labelling()
        {
            StatusLabel.Text = CULabelling.getString("StatusLabel");
            SenderLabel.Text = CULabelling.getString("SenderLabel");
            SubjectLabel.Text = CULabelling.getString("SubjectLabel");
            CreatedFromLabel.Text = CULabelling.getString("DateFromLabel");
            CreatedToLabel.Text = CULabelling.getString("DateToLabel");
            SearchButton.Text = CULabelling.getString("SearchButton");

            DetailLink.Text = CULabelling.getString("DetailButton");
            DetailLink.ToolTip = CULabelling.getString("DetailButton") + " (" + CULabelling.getString("ExpandLabel") + ")"; ;

            DeleteLink.Text = CULabelling.getString("DeleteButton");
            DeleteLink.ToolTip = CULabelling.getString("DeleteButton");

            ContactsLink.InnerHtml = CULabelling.getString("ContactLabel");
            ContactsLink.Title = CULabelling.getString("ContactLabel");

            MailCreatedLabel.InnerText = CULabelling.getString("SentLabel") + ":";
            MailSenderLabel.InnerText = CULabelling.getString("MailFromLabel") + ":";
            MailRecipientLabel.InnerText = CULabelling.getString("MailToLabel") + ":";
            MailSubjectLabel.InnerText = CULabelling.getString("SubjectLabel") + ":";

            CloseLinkButton.ToolTip = CULabelling.getString("CloseButton");
            ModifiedLabel.InnerText = CULabelling.getString("ModifiedLabel") + ":";
            FromURLLabel.InnerText = CULabelling.getString("FromURLLabel") + ":";
            ToURLLabel.InnerText = CULabelling.getString("RedirectURLLabel") + ":";
            IPLabel.InnerText = CULabelling.getString("IPLabel") + ":";

            DeleteTitle.InnerText = CULabelling.getString("DeleteButton");
            DeleteText.InnerHtml = CULabelling.getString("DeleteQuestionMessage");
            DeleteButton.Text = CULabelling.getString("DeleteButton");
            CancelButton.Text = CULabelling.getString("CancelButton");
        }
        #endregion Labeling

        #region InitObjects & DropDown
        /// <summary>
        /// Status values are 0 for "-", 3 for unread, 5 for open and 9 for deleted. Unread is
        /// preselected, so the first grid shows unread messages. The same codes are used by
        /// InitEmail, DeleteButton_Click and the status column.
        /// </summary>
        protected void InitDropDown()
        {
            StatusDropDown.Items.Insert(0, "-");
            StatusDropDown.Items[0].Value = "0";
            StatusDropDown.Items.Insert(1, CULabelling.getString("UnreadLabel"));
            StatusDropDown.Items[1].Value = "3";
            StatusDropDown.Items[1].Selected = true;
            StatusDropDown.Items.Insert(2, CULabelling.getString("OpenLabel"));
            StatusDropDown.Items[2].Value = "5";
            StatusDropDown.Items.Insert(3, CULabelling.getString("DeletedLabel"));
            StatusDropDown.Items[3].Value = "9";

            SubjectDropDown.DataTextField = "text";
            SubjectDropDown.DataValueField = "value";

            SqlDataReader dr = messages.Subjects();
            SubjectDropDown.DataSource = dr;
            SubjectDropDown.DataBind();
            
            // The "-" entry with an empty value is inserted after DataBind because binding
            // replaces the item list; the reader is closed only after binding has read it.
            SubjectDropDown.Items.Insert(0, "-");
            SubjectDropDown.Items[0].Value = "";

            dr.Close();
        }
        #endregion

        #region Init View
        /// <summary>
        /// Reads the filter form into messages, records the sort state, runs the search and binds
        /// the grid at 20 rows per page, keyed by ID.
        /// </summary>
        protected void InitGrid()
        {
            messages.Subject = SubjectDropDown.SelectedValue;
            messages.Status = Convert.ToInt32(StatusDropDown.SelectedValue);
            messages.Sender = SenderTextBox.Text;

            // Accepted date shapes: day.month.year with or without leading zeros and with optional
            // time, or year.month.day.
            string[] formats = { 
                        "dd.MM.yyyy", "d.M.yyyy", 
                        "dd.MM.yyyy HH:mm:ss", "d.M.yyyy h:mm:ss", 
                        "d.M.yyyy hh:mm tt", "d.M.yyyy hh tt",
                        "d.M.yyyy HH:mm", "yyyy.M.d", "yyyy.M.d HH:mm:ss"
            };
            DateTime dtresult;

            // DateFrom
            if (CreatedFromTextBox.Text != string.Empty)
            {
                // The return value is ignored: when no format matches, dtresult is
                // DateTime.MinValue, and that value becomes the filter.
                DateTime.TryParseExact(
                                        CreatedFromTextBox.Text.Trim(), formats, 
                                        CultureInfo.CurrentCulture,
                                        DateTimeStyles.None, out dtresult
                                        );
                messages.DateFrom = dtresult;
            }

            // DateTo
            if (CreatedToTextBox.Text != string.Empty)
            {

                DateTime.TryParseExact(
                                        CreatedToTextBox.Text.Trim(), formats, 
                                        CultureInfo.CurrentCulture,
                                        DateTimeStyles.None, out dtresult
                                        );
                messages.DateTo = dtresult;
            }


            // The chained assignments store the sort field and direction both in messages for this
            // search and in ViewState for later postbacks.
            this.ViewState["_sortIndex_"] = sortIndex.ToString();
            this.ViewState["_sortExpression_"] = messages.SortingField = sortExpression;
            this.ViewState["_sortDirection_"] = messages.SortingDirection = sortDirection;

            messages.Search();
            
            MessageGrid.PageSize = 20;
            MessageGrid.DataSource = messages;
            MessageGrid.DataKeyNames = new string[] { "ID" };
            MessageGrid.DataBind();
            GridRowInfo.InnerText = CULabelling.getString("SearchCountLabel") + " " + messages.Count;
        }
        #endregion

        #region GRIDVIEW
        /// <summary>
        /// For each data row, fills the language column (cell 3) and the status column (cell 5) and
        /// makes the whole row clickable.
        /// </summary>
        protected void MessageGrid_RowDataBound(object sender, GridViewRowEventArgs e)
        {
            int _index = e.Row.RowIndex;

            // DataItemIndex is the position in the full result list and is used to index messages;
            // RowIndex is the position on the current page and is used for the Edit command.
            if (e.Row.DataItemIndex > -1)
            {
                if (e.Row.RowType == DataControlRowType.DataRow)
                {
                    // A stored language name is used directly; otherwise the name is looked up in
                    // LANGUAGE by LanguageID. ID 99 skips the lookup and leaves the bound cell
                    // text.
                    if (messages[e.Row.DataItemIndex].Language != "")
                    {
                        e.Row.Cells[3].Text = messages[e.Row.DataItemIndex].Language;
                    }
                    else
                    {
                        // Languageabfrage
                        if (DBTools.DSN != string.Empty)
                        {
                            if (messages[e.Row.DataItemIndex].LanguageID != 99)
                            {
                                e.Row.Cells[3].Text = SqlHelper.ExecuteScalar(DBTools.DSN, CommandType.Text,
                                                                     "SELECT TOP 1 name FROM LANGUAGE " +
                                                                     "WHERE " +
                                                                     "language_id = @language_id",
                                                                     new SqlParameter("@language_id", messages[e.Row.DataItemIndex].LanguageID)
                                                                     ).ToString();
                            }
                        }
                    }

                    // Status 5 shows Open, 9 shows Deleted, and any other value, including 3,
                    // shows Unread.
                    switch (messages[e.Row.DataItemIndex].Status)
                    {
                        case 5:
                            e.Row.Cells[5].Text = CULabelling.getString("OpenLabel");
                            break;
                        case 9:
                            e.Row.Cells[5].Text = CULabelling.getString("DeletedLabel");
                            break;
                        default:
                            e.Row.Cells[5].Text = CULabelling.getString("UnreadLabel");
                            break;
                    }

                    // Posts back an Edit command for this page row, which the grid raises as
                    // MessageGrid_RowEditing. The target name depends on this control having the
                    // ID MessageOverview1 on its host page, as it does in MessagesOver.
                    e.Row.Attributes.Add("onclick", "javascript:__doPostBack('MessageOverview1$MessageGrid','Edit$" + _index + "')");
                }
            }
        }

        protected void SearchButton_Click(object sender, EventArgs e)
        {
            InitGrid();
        }

        /// <summary>
        /// Restores the stored sort before rebinding, so the new page keeps the current order.
        /// </summary>
        protected void MessageGrid_PageIndexChanging(object sender, GridViewPageEventArgs e)
        {
            MessageGrid.PageIndex = e.NewPageIndex;
            MessagePanel.Visible = false;
            sortIndex = Convert.ToInt32(this.ViewState["_sortIndex_"]);
            sortExpression = this.ViewState["_sortExpression_"].ToString();
            sortDirection = this.ViewState["_sortDirection_"].ToString();
            InitGrid();
        }

        /// <summary>
        /// A sort expression holds the header column index and the field, separated by a space: "3
        /// created" gives sortIndex 3 and sortExpression "created". Sorting the stored field again
        /// flips its direction. A different field gets the default DESC because sortDirection is
        /// not restored here.
        /// </summary>
        protected void MessageGrid_Sorting(object sender, GridViewSortEventArgs e)
        {
            sortIndex = Convert.ToInt32(e.SortExpression.Split(' ')[0]);
            sortExpression = e.SortExpression.Split(' ')[1];
            if (e.SortExpression != string.Empty)
            {
                if (sortExpression == this.ViewState["_sortExpression_"].ToString())
                {
                    sortDirection = this.ViewState["_sortDirection_"].ToString() == "DESC" ? "ASC" : "DESC";
                }
            }
            InitGrid();
            MessagePanel.Visible = false;
        }

        protected void OnRowCreated(object sender, GridViewRowEventArgs e)
        {
            if (e.Row.RowType == DataControlRowType.Header)
            {
                // marks the sorted column in the header row of the grid.
                if (string.Empty != sortExpression)
                {
                    // The header cell at sortIndex + 1 gets the CSS class ASC or DESC; with
                    // sortIndex 3 that is cell 4.
                    e.Row.Cells[sortIndex + 1].CssClass = sortDirection;
                }
            }
        }

        /// <summary>
        /// SelectedIndex keeps the row selected in view state, and DeleteButton_Click later reads
        /// it through SelectedDataKey. The filter dropdowns are hidden while a message is open.
        /// </summary>
        protected void MessageGrid_RowEditing(object sender, GridViewEditEventArgs e)
        {
            MessageGrid.SelectedIndex = e.NewEditIndex;

            message.ID = Convert.ToInt32(MessageGrid.SelectedDataKey.Value);
            MessagePanel.Visible = true;

            InitEmail();
            SubjectDropDown.Visible = false;
            StatusDropDown.Visible = false;
        }

        /// <summary>
        /// Shows the filters again and rebinds with the stored sort; the message panel stays closed
        /// because Page_Load hid it.
        /// </summary>
        protected void CloseLinkButton_Click(object sender, EventArgs e)
        {
            SubjectDropDown.Visible = true;
            StatusDropDown.Visible = true;
            sortIndex = Convert.ToInt32(this.ViewState["_sortIndex_"]);
            sortExpression = this.ViewState["_sortExpression_"].ToString();
            sortDirection = this.ViewState["_sortDirection_"].ToString();

            InitGrid();
        }
        #endregion

        /// <summary>
        /// Loads message by its ID and fills the message panel. HTML mail (MailFormatID 1) is shown
        /// in an iframe that loads html_message.aspx with the ID. Any other format goes into the
        /// text area as plain text, with line-break tags turned into spaces.
        /// </summary>
        protected void InitEmail()
        {
            message.Load();
            MailCreatedContent.InnerText = message.Created.ToString();
            MailSenderContent.InnerText = message.Sender;
            MailRecipientContent.InnerText = message.Recipient;
            MailSubjectContent.InnerText = message.Subject.Replace("<br/>", " ").Replace("<br />", " ").Replace("<br>", " ");

            if (message.MailFormatID == 1)
            {
                BodyIFrame.Visible = true;
                BodyIFrame.Attributes.Add("src", "html_message.aspx?mid=" + message.ID.ToString());
                BodyArea.Visible = false;
            }
            else
            {
                BodyArea.Visible = true;
                BodyArea.InnerText = message.Body.Replace("<br/>", " ").Replace("<br />", " ").Replace("<br>", " ");
                BodyIFrame.Visible = false;
            }

            FromURLContent.InnerText = message.FormURL;
            ToURLContent.InnerText = message.RedirectURL;
            IPContent.InnerText = message.IP;
            ModifiedContent.InnerText = message.Modified.ToString();

            // Opening an unread message (status 3) marks it open (5) and saves it; ID 0 is
            // skipped.
            if (message.Status == 3 && message.ID != 0)
            {
                message.Status = 5;
                message.Save();
            }

            // ContactID 0 means there is no linked contact, so the link is hidden.
            if (message.ContactID == 0)
            {
                ContactsLink.Visible = false;
            }
            else
            {
                ContactsLink.Visible = true;
                ContactsLink.HRef = "../../address/address.aspx?contactid=" + message.ContactID.ToString();
            }
        }

        /// <summary>
        /// Sets status 9 instead of removing the record, then shows the filters again and rebinds
        /// the grid with the stored sort.
        /// </summary>
        protected void DeleteButton_Click(object sender, EventArgs e)
        {
            message.ID = Convert.ToInt32(MessageGrid.SelectedDataKey.Value);
            message.Load();
            message.Status = 9;
            message.Save();

            SubjectDropDown.Visible = true;
            StatusDropDown.Visible = true;
            sortIndex = Convert.ToInt32(this.ViewState["_sortIndex_"]);
            sortExpression = this.ViewState["_sortExpression_"].ToString();
            sortDirection = this.ViewState["_sortDirection_"].ToString();

            InitGrid();
        }

        protected void CancelButton_Click(object sender, EventArgs e)
        {
            // Closes only the delete dialog; the message panel stays open.
            DeletePanel.Visible = false;
            MessagePanel.Visible = true;
            SubjectDropDown.Visible = false;
            StatusDropDown.Visible = false;
        }

        protected void DeleteLink_Click(object sender, EventArgs e)
        {
            // Shows the delete question over the open message; DeleteButton_Click or
            // CancelButton_Click ends it.
            DeletePanel.Visible = true;
            MessagePanel.Visible = true;
            SubjectDropDown.Visible = false;
            StatusDropDown.Visible = false;
        }

        protected void DetailLink_Click(object sender, EventArgs e)
        {
            // The CSS class, kept in view state, records whether the details are expanded. Each
            // click toggles it between ExpandButton and CollapseButton and updates the tooltip to
            // match.
            if (DetailLink.CssClass == "ExpandButton")
            {
                MessagePanel.Visible = true;
                DetailPanel.Visible = true;
                DetailLink.CssClass = "CollapseButton";
                DetailLink.ToolTip = CULabelling.getString("DetailButton") + " (" + CULabelling.getString("CollapseLabel") + ")";
            }
            else
            {
                MessagePanel.Visible = true;
                DetailPanel.Visible = false;
                DetailLink.CssClass = "ExpandButton";
                DetailLink.ToolTip = CULabelling.getString("DetailButton") + " (" + CULabelling.getString("ExpandLabel") + ")";
            }
            SubjectDropDown.Visible = false;
            StatusDropDown.Visible = false;
        }
    }
}
