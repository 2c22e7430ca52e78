/*
 * Shows the newsletter and autoresponder deliveries of one contact (cid) in a sortable, paged
 * grid. Page_Load gets the UI language and current user and sets column visibility from settings.
 * On the first request it also fills the type filter and the paginator defaults, and on every
 * request it calls setDeliveryGrid. When the ContactActivityNewsletterOverview setting is true,
 * setDeliveryGrid calls a paged stored procedure that returns a total through an output parameter;
 * otherwise it calls an unpaged one. dgdDelivery_ItemDataBound then formats each row from
 * DSDelivery, turning rows with a negative click count into hidden, indented sub-rows of a main
 * row. The filter, sort and paginator handlers change the paginator state and call setDeliveryGrid
 * again.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;

using Renmenex.ContentUpdate;


using Renmenex.ContentUpdate.UI;

namespace Renmenex.Contact.RelationManagement.UI.Controls
{
    public class NewsletterOverview : System.Web.UI.UserControl
    {
        protected Renmenex.Contact.Labelling LocRM;
        /// <summary>
        /// Holds the result of the last setDeliveryGrid call. dgdDelivery_ItemDataBound reads row
        /// values from it by index, so it must be the set that was just bound.
        /// </summary>
        protected DataSet DSDelivery;
        /// <summary>
        /// Contact ID.
        /// </summary>
        public int cid = 0;
        public int lang = 0;

        protected string SQLString;
        /// <summary>
        /// A single ListItem variable that InitDDL reuses for each entry it adds.
        /// </summary>
        protected System.Web.UI.WebControls.ListItem i;

        private string MaskLanguage;
        protected Renmenex.Labelling.Labelling CULabelling;
        /// <summary>
        /// Stays null when the user lookup throws. The statistic checks below test it for null
        /// before reading NewsletterStatistic.
        /// </summary>
        private User CurUser = null;

        protected System.Web.UI.WebControls.DropDownList ddl_type;
        protected Paginator pageDelivery;
        protected System.Web.UI.WebControls.GridView dgdDelivery;


        /// <summary>
        /// True if this page is in public area.
        /// </summary>
        public bool IsPublic = false;

        /// <summary>
        /// Flipped between "altrow" and "row" for each main row to alternate row styles. Sub-rows
        /// use the current value without flipping, so they share the style of the main row above
        /// them.
        /// </summary>
        private string defaultCSS = "altrow";
        private int PageSize = 20;

        protected void Page_Load(object sender, System.EventArgs e)
        {
            // "0" is kept as the language when reading the UI language throws, so both labelling
            // objects are always built.
            MaskLanguage = "0";
            try
            {
                MaskLanguage = Renmenex.ContentUpdate.Identity.UILanguageId.ToString();
            }
            catch
            {
            }
            CULabelling = new Renmenex.Labelling.Labelling(Convert.ToInt32(MaskLanguage));
            LocRM = new Renmenex.Contact.Labelling(MaskLanguage);

            try
            {
                CurUser = new User(Renmenex.ContentUpdate.Utility.UserID(Request));
            }
            catch (Exception)
            {}


            // Runs on every request, including postbacks, so column visibility always follows the
            // current settings and user.
            ShowHideColumns();

            if (!IsPostBack)
            {
                // Public mode gets only the "All" entry (-1) and a hidden dropdown, so its type
                // filter is fixed at -1.
                if (!IsPublic) InitDDL();
                else ddl_type.Items.Add(new ListItem(CULabelling.getString("AllLabel"), "-1"));

                ddl_type.Visible = !IsPublic;

                dgdDelivery.PageSize = PageSize;

                
                dgdDelivery.Columns[0].HeaderText = LocRM.GetString("");
                dgdDelivery.Columns[2].HeaderText = CULabelling.getString("DeliveryIDLabel");
                dgdDelivery.Columns[3].HeaderText = CULabelling.getString("NewsletterIDLabel");
                dgdDelivery.Columns[4].HeaderText = CULabelling.getString("Outbox");
                dgdDelivery.Columns[5].HeaderText = CULabelling.getString("TitleLabel");
                dgdDelivery.Columns[6].HeaderText = LocRM.GetString("Preview");
                dgdDelivery.Columns[8].HeaderText = CULabelling.getString("DateSending");
                dgdDelivery.Columns[9].HeaderText = CULabelling.getString("DateOpen");
                dgdDelivery.Columns[10].HeaderText = CULabelling.getString("StatusLabel");
                dgdDelivery.Columns[11].HeaderText = CULabelling.getString("ClickLabel");
                dgdDelivery.Columns[12].HeaderText = CULabelling.getString("ErrormessageLabel");
                
                
               
                // The paginator starts on the first page, sorted by created in descending order,
                // so the newest deliveries come first.
                pageDelivery._CurrentPage = 0;

                pageDelivery._PageSize = PageSize;
                pageDelivery._SortField = "created";
                pageDelivery._SortDirection = "DESC";

                

            }

            // Puts the defaults back whenever the paginator's sort state is empty, so the paged
            // procedure always gets a sort field and direction.
            if (string.IsNullOrEmpty(pageDelivery._SortField))
                pageDelivery._SortField = "created";
            if (string.IsNullOrEmpty(pageDelivery._SortDirection))
                pageDelivery._SortDirection = "DESC";

            // Page_Load runs before postback event handlers, so the grid is bound here first and
            // bound again by any handler that changes the filter, sort or page.
            setDeliveryGrid(cid);
        }

        private void InitDDL()
        {
            ddl_type.Items.Clear();

            i = new ListItem(CULabelling.getString("AllLabel"), "-1");
            ddl_type.Items.Add(i);

            i = new ListItem(CULabelling.getString("NewsletterLabel"), "1");
            ddl_type.Items.Add(i);

            i = new ListItem(CULabelling.getString("AutoresponderLabel"), "2");
            ddl_type.Items.Add(i);

            i = new ListItem(CULabelling.getString("TestLabel"), "0");
            ddl_type.Items.Add(i);
        }

        private bool IsShowContactActivityNewsletterOverview()
        {
            return UtilCommon.IsSettingTrue("ContactActivityNewsletterOverview");
        }

        private string ContactActivityNewsletterStatistic()
        {
            return Renmenex.ContentUpdate.Utility.GetSettingValue("ContactActivityNewsletterStatistic");
        }

        /// <summary>
        /// First makes columns 1, 2, 3, 6 and 7 visible, then hides them when the overview setting
        /// is off. Column 7 is also hidden when the statistic setting is empty, when it is "1" and
        /// a known user lacks NewsletterStatistic, and always in public mode. For example, with
        /// setting "1" and a null CurUser, column 7 stays visible, but ItemDataBound writes no link
        /// into it.
        /// </summary>
        private void ShowHideColumns()
        {
            dgdDelivery.Columns[1].Visible = true;
            dgdDelivery.Columns[2].Visible = true;
            dgdDelivery.Columns[3].Visible = true;
            dgdDelivery.Columns[6].Visible = true;
            dgdDelivery.Columns[7].Visible = true;

            if (!IsShowContactActivityNewsletterOverview())
            {
                dgdDelivery.Columns[1].Visible = false;
                dgdDelivery.Columns[2].Visible = false;
                dgdDelivery.Columns[3].Visible = false;
                dgdDelivery.Columns[6].Visible = false;
                dgdDelivery.Columns[7].Visible = false;
            }

            if (ContactActivityNewsletterStatistic() == "")
            {
                dgdDelivery.Columns[7].Visible = false;
            }
            else if (ContactActivityNewsletterStatistic() == "1")
            {
                if (CurUser != null && !CurUser.NewsletterStatistic)
                {
                    dgdDelivery.Columns[7].Visible = false;
                }
            }
            if (IsPublic)
                dgdDelivery.Columns[7].Visible = false;
        }

        private void setDeliveryGrid(int ContactID)
        {
            int nRecords = 0;
            if (IsShowContactActivityNewsletterOverview())
            {
                SqlParameter[] param = new SqlParameter[7];

                param[0] = new SqlParameter("@contact", SqlDbType.Int);
                param[0].Value = ContactID;
                param[1] = new SqlParameter("@type", SqlDbType.Int);
                param[1].Value = ddl_type.SelectedValue;

                param[2] = new SqlParameter("@PageIndex", System.Data.SqlDbType.Int);
                param[2].Value = pageDelivery._CurrentPage;

                param[3] = new SqlParameter("@PageSize", System.Data.SqlDbType.Int);
                param[3].Value = pageDelivery._PageSize;

                param[4] = new SqlParameter("@SortExpression", System.Data.SqlDbType.VarChar);
                param[4].Value = pageDelivery._SortField;
                param[5] = new SqlParameter("@SortDirection", System.Data.SqlDbType.VarChar);
                param[5].Value = pageDelivery._SortDirection;

                param[6] = new SqlParameter("@RowAffected", System.Data.SqlDbType.Int);
                param[6].Direction = System.Data.ParameterDirection.Output;

                DSDelivery = DB.GetDatasetSP("udsp_NL_ContactNewsletterOverview", param);

                // Convert.ToInt32 throws on DBNull or an invalid value; the total then falls back
                // to 0 instead of failing the page.
                try
                {
                    pageDelivery._TotalRecord = Convert.ToInt32(param[6].Value);
                }
                catch
                {
                    pageDelivery._TotalRecord = 0;
                }
                nRecords = pageDelivery._TotalRecord;
            }
            else
            {
                SqlParameter[] param = new SqlParameter[2];

                param[0] = new SqlParameter("@contact", SqlDbType.Int);
                param[0].Value = ContactID;
                param[1] = new SqlParameter("@type", SqlDbType.Int);
                param[1].Value = ddl_type.SelectedValue;

                DSDelivery = DB.GetDatasetSP("NL_ContactNewsletterOverview", param);
            }

            // The grid is hidden when the procedure returns no table or an empty first table. The
            // paginator is refreshed either way.
            if (DSDelivery.Tables.Count > 0 && DSDelivery.Tables[0].Rows.Count > 0)
            {
                dgdDelivery.DataSource = DSDelivery;
                dgdDelivery.DataBind();
                dgdDelivery.Visible = true;
            }
            else
            {

                dgdDelivery.Visible = false;
            }
             

            // Reapplies the total (unchanged in the paged branch, 0 in the other) and redraws the
            // paginator at the current page.
            pageDelivery._TotalRecord = nRecords;
            pageDelivery.Refresh2(pageDelivery._CurrentPage);
        }

        /// <summary>
        /// Builds a preview icon link for one delivery. The contact id comes from the ContactID
        /// query value or, when that is empty, from the contact found by the hash value; if neither
        /// is present it stays empty. Any exception while loading the newsletter returns an empty
        /// string, so the row shows no preview.
        /// </summary>
        private string MakePreviews(string newsletterDeliveryID, string language_id, int newsletterID)
        {
            string link = "";
           
            string ContactID = "";
            if (string.IsNullOrEmpty(Request.QueryString["ContactID"]))
            {
                string hash = Request.QueryString["hash"];
                if (!string.IsNullOrEmpty(hash))
                {
                    ContactID = new Contact().GetContactIdByHash(hash).ToString();
                }
            }
            else
                ContactID = Request.QueryString["ContactID"];

            string AddOnPara = String.Format("&contact_id={0}&admin=1", HttpUtility.UrlEncode(ContactID));

            try
            {
                Renmenex.ContentUpdate.Obj objNewsletter = new Renmenex.ContentUpdate.Obj(newsletterID);

                string BaseUrl = "";
                // The newsletter's own PublicURL is used only for Mail-class objects. An empty
                // value falls back to the global public URL.
                if (objNewsletter.ClassId == (int)CUClass.Mail)
                    BaseUrl = objNewsletter.Properties["PublicURL"].Value;
                if (string.IsNullOrEmpty(BaseUrl))
                {
                    BaseUrl = Renmenex.ContentUpdate.Utility.GetPublicUrl();
                }

                // For language 2 and delivery 15, the onclick calls previewNewsletter with
                // "<base>/cp.aspx?ln=2&ni=15&contact_id=…&admin=1", and the icon is
                // class23-L2.gif.
                string link1 = String.Format("previewNewsletter('{0}/cp.aspx?ln={1}&ni={2}{3}')",
                    BaseUrl, language_id, newsletterDeliveryID, AddOnPara);
                link += string.Format("<a href=\"#\" onclick=\"{0}\"><img src=\"../img/class/class23-L{1}.gif\" border=\"0\" /></a>", link1, language_id);
            }
            catch
            {
            }

            return link;
        }

        #region Vom Web Form-Designer generierter Code
        /// <summary>
        /// InitializeComponent hooks up row binding, grid paging and the paginator event. Without
        /// it, rows would not be formatted and paginator clicks would not rebind.
        /// </summary>
        override protected void OnInit(EventArgs e)
        {
            //
            // CODEGEN: Dieser Aufruf ist für den ASP.NET Web Form-Designer erforderlich.
            //
            InitializeComponent();
            base.OnInit(e);
        }

        /// <summary>
        /// Erforderliche Methode für die Designerunterstützung. Der Inhalt der Methode darf
        /// nicht mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent()
        {
            this.dgdDelivery.RowDataBound += new GridViewRowEventHandler(dgdDelivery_ItemDataBound);
            this.dgdDelivery.PageIndexChanging += new GridViewPageEventHandler(dgdDelivery_PageIndexChanging);
            this.pageDelivery.onPageIndexChanged += new System.EventHandler(this.pageDelivery_onPageIndexChanged);

        }

        #endregion

        /// <summary>
        /// Resets to the first page so that a smaller filtered result does not leave the paginator
        /// beyond its last page.
        /// </summary>
        protected void ddl_type_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            pageDelivery._CurrentPage = 0;
            setDeliveryGrid(cid);
        }

        private void dgdDelivery_PageIndexChanging(object sender, GridViewPageEventArgs e)
        {
            dgdDelivery.PageIndex = e.NewPageIndex;
            setDeliveryGrid(cid);
        }

        /// <summary>
        /// CommandArgument must hold two parts separated by '|'. Each part is decoded with
        /// Base64Decode2 into the sort field and the direction. The current page is kept, and a
        /// missing second part throws.
        /// </summary>
        protected void Sort_Click(object sender, System.EventArgs e)
        {
            LinkButton ls = (LinkButton)sender;
            string[] SortField;
            SortField = ls.CommandArgument.Split(new char[] { '|' });

            pageDelivery._SortField = Renmenex.ContentUpdate.Utility.Base64Decode2(SortField[0]);
            pageDelivery._SortDirection = Renmenex.ContentUpdate.Utility.Base64Decode2(SortField[1]);
            setDeliveryGrid(cid);

        }

        protected void pageDelivery_onPageIndexChanged(object sender, EventArgs e)
        {
            setDeliveryGrid(cid);
        }


        /// <summary>
        /// A DataItemIndex above -1 marks a data row; header and other rows have -1. Values come
        /// from DSDelivery's first table at that index, and an open_date of DBNull leaves the span
        /// empty.
        /// </summary>
        private void dgdDelivery_ItemDataBound(object sender, GridViewRowEventArgs e)
        {
            if (e.Row.DataItemIndex > -1)
            {
                HtmlGenericControl spnTitle = (HtmlGenericControl)e.Row.FindControl("spnTitle");
                HtmlGenericControl spnOutbox = (HtmlGenericControl)e.Row.FindControl("spnOutbox");
                HtmlGenericControl spnDateOpen = (HtmlGenericControl)e.Row.FindControl("spnDateOpen");
                HtmlGenericControl spnChildDelivery = (HtmlGenericControl)e.Row.FindControl("spnChildDelivery");
                HtmlGenericControl spnClick = (HtmlGenericControl)e.Row.FindControl("spnClick");

                HtmlGenericControl spnDelivery = (HtmlGenericControl)e.Row.FindControl("spnDelivery");
                HtmlGenericControl spnNewsletter = (HtmlGenericControl)e.Row.FindControl("spnNewsletter");

                HtmlGenericControl spnDate = (HtmlGenericControl)e.Row.FindControl("spnDate");

                HtmlGenericControl spnErrormessage = (HtmlGenericControl)e.Row.FindControl("spnErrormessage");
                HtmlGenericControl spnStatus = (HtmlGenericControl)e.Row.FindControl("spnStatus");

                int nClick = Convert.ToInt32(DSDelivery.Tables[0].Rows[e.Row.DataItemIndex]["click"]);

                spnClick.InnerText = nClick.ToString();
                spnTitle.InnerText = DSDelivery.Tables[0].Rows[e.Row.DataItemIndex]["titel"].ToString();
                spnOutbox.InnerText = DSDelivery.Tables[0].Rows[e.Row.DataItemIndex]["outbox"].ToString();
                spnDate.InnerText = ((DateTime)DSDelivery.Tables[0].Rows[e.Row.DataItemIndex]["created"]).ToString("dd.MM.yyyy HH:mm:ss");
                if(!(DSDelivery.Tables[0].Rows[e.Row.DataItemIndex]["open_date"] is DBNull))
                    spnDateOpen.InnerText = ((DateTime)DSDelivery.Tables[0].Rows[e.Row.DataItemIndex]["open_date"]).ToString("dd.MM.yyyy HH:mm:ss");

                spnStatus.InnerText = DSDelivery.Tables[0].Rows[e.Row.DataItemIndex]["status"].ToString();
                spnErrormessage.InnerText = DSDelivery.Tables[0].Rows[e.Row.DataItemIndex]["errormessage"].ToString();

                if (IsShowContactActivityNewsletterOverview())
                {
                    string groupNum = DSDelivery.Tables[0].Rows[e.Row.DataItemIndex]["groupNum"].ToString();
                    int newsletterID = Convert.ToInt32(DSDelivery.Tables[0].Rows[e.Row.DataItemIndex]["newsletter_id"]);
                    string language_id = DSDelivery.Tables[0].Rows[e.Row.DataItemIndex]["language_id"].ToString();
                    string delivery_id = DSDelivery.Tables[0].Rows[e.Row.DataItemIndex]["delivery_id"].ToString();

                    // A click count of 0 or more marks a main row. Its expander icon appears only
                    // when the count is above 0 and passes groupNum to ShowDeliverySubEntry.
                    if (nClick >= 0)
                    {
                        defaultCSS = defaultCSS == "altrow" ? "row" : "altrow";

                        spnDelivery.InnerText = delivery_id;
                        spnNewsletter.InnerText = newsletterID.ToString();
                        if (nClick > 0)
                            spnChildDelivery.InnerHtml = string.Format("<img id=\"tr_{0}\" onclick=\"ShowDeliverySubEntry('{0}', 'tr_{0}')\" src='../img/cu.gif'>", groupNum);

                        HtmlGenericControl spnPreview = (HtmlGenericControl)e.Row.FindControl("spnPreview");
                        spnPreview.InnerHtml = MakePreviews(delivery_id, language_id, newsletterID);

                        HtmlGenericControl spnStatistic = (HtmlGenericControl)e.Row.FindControl("spnStatistic");
                        string linkStat = string.Format("<a href='../Reports/showreport.aspx?report=NL_Delivery_OverviewByDelivery&obj_id={0}&delivery_id={1}'><img src='../img/class/class62.gif' style='border:0px' /></a>", newsletterID, delivery_id);

                        // Setting "2" shows the statistic link to everyone. Setting "1" shows it
                        // only to a known user with NewsletterStatistic, and any other value shows
                        // no link.
                        if (ContactActivityNewsletterStatistic() == "2")
                        {
                            spnStatistic.InnerHtml = linkStat;
                        }
                        else if (ContactActivityNewsletterStatistic() == "1")
                        {
                            if (CurUser != null && CurUser.NewsletterStatistic)
                            {
                                spnStatistic.InnerHtml = linkStat;
                            }
                        }

                        e.Row.CssClass = defaultCSS;
                    }
                    else
                    {
                        spnDelivery.InnerText = "";
                        spnNewsletter.InnerText = "";
                        string subdelivery_title = DSDelivery.Tables[0].Rows[e.Row.DataItemIndex]["titel"].ToString();

                        int id;
                        if (Int32.TryParse(subdelivery_title, out id))
                        {
                            spnTitle.InnerHtml = "&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;" + GetSubDeliveryTitle(newsletterID, subdelivery_title);
                        }
                        else
                        {
                            spnTitle.InnerHtml = "&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;" + HttpUtility.HtmlEncode(subdelivery_title);
                        }
                        
                        spnClick.InnerText = "";

                        e.Row.CssClass = defaultCSS + " NewsletterOverview_InVisibleRow";
                        e.Row.Attributes.Add("MainRow", groupNum);
                        e.Row.Cells[4].CssClass = "Underline";
                        e.Row.Cells[5].CssClass = "Underline";
                        e.Row.Cells[6].CssClass = "Underline";
                        e.Row.Cells[7].CssClass = "Underline";
                        e.Row.Cells[8].CssClass = "Underline";
                        e.Row.Cells[9].CssClass = "Underline";
                        e.Row.Cells[10].CssClass = "Underline";
                        e.Row.Cells[11].CssClass = "Underline";
                        e.Row.Cells[12].CssClass = "Underline";
                    }
                }
                else
                {
                    defaultCSS = defaultCSS == "altrow" ? "row" : "altrow";
                    e.Row.CssClass = defaultCSS;
                }

                // Rows of type "2" get the autoresponder tooltip; every other type gets the
                // newsletter tooltip.
                if (DSDelivery.Tables[0].Rows[e.Row.DataItemIndex]["type"].ToString() == "2")
                {
                    e.Row.Attributes.Add("title", CULabelling.getString("AutoresponderLabel"));
                }
                else
                {
                    e.Row.Attributes.Add("title", CULabelling.getString("NewsletterLabel"));
                }


            }
            else if (e.Row.RowType == DataControlRowType.Header)
            {
                // When the overview setting is on, each header becomes a sort link for its data
                // field based on the current sort state. Otherwise the header shows only the
                // labelled text.
                string SortField = pageDelivery._SortField;
                string SortDirection = pageDelivery._SortDirection;

                LinkButton lnk = (LinkButton)e.Row.FindControl("lnkDelivery");
                if (IsShowContactActivityNewsletterOverview())
                    UtilCommon.MakeSortItem(lnk, "delivery_id", SortField, SortDirection, CULabelling.getString("DeliveryIDLabel"));
                else SetHeaderText(lnk, "DeliveryIDLabel");

                lnk = (LinkButton)e.Row.FindControl("lnkNewsletter");
                if (IsShowContactActivityNewsletterOverview())
                    UtilCommon.MakeSortItem(lnk, "newsletter_id", SortField, SortDirection, CULabelling.getString("NewsletterIDLabel"));
                else SetHeaderText(lnk, "NewsletterIDLabel");

                lnk = (LinkButton)e.Row.FindControl("lnkTitle");
                if (IsShowContactActivityNewsletterOverview())
                    UtilCommon.MakeSortItem(lnk, "Titel", SortField, SortDirection, CULabelling.getString("TitleLabel"));
                else SetHeaderText(lnk, "TitleLabel");

                lnk = (LinkButton)e.Row.FindControl("lnkOutbox");
                if (IsShowContactActivityNewsletterOverview())
                    UtilCommon.MakeSortItem(lnk, "Outbox", SortField, SortDirection, CULabelling.getString("Outbox"));
                else SetHeaderText(lnk, "Outbox");

                lnk = (LinkButton)e.Row.FindControl("lnkDateOpen");
                if (IsShowContactActivityNewsletterOverview())
                    UtilCommon.MakeSortItem(lnk, "open_date", SortField, SortDirection, CULabelling.getString("DateOpen"));
                else SetHeaderText(lnk, "DateOpen");

                lnk = (LinkButton)e.Row.FindControl("lnkDate");
                if (IsShowContactActivityNewsletterOverview())
                    UtilCommon.MakeSortItem(lnk, "created", SortField, SortDirection, CULabelling.getString("DateSending"));
                else SetHeaderText(lnk, "DateSending");

                lnk = (LinkButton)e.Row.FindControl("lnkStatus");
                if (IsShowContactActivityNewsletterOverview())
                    UtilCommon.MakeSortItem(lnk, "status", SortField, SortDirection, CULabelling.getString("StatusLabel"));
                else SetHeaderText(lnk, "StatusLabel");

                lnk = (LinkButton)e.Row.FindControl("lnkClick");
                if (IsShowContactActivityNewsletterOverview())
                    UtilCommon.MakeSortItem(lnk, "click", SortField, SortDirection, CULabelling.getString("ClickLabel"));
                else SetHeaderText(lnk, "ClickLabel");

                lnk = (LinkButton)e.Row.FindControl("lnkErrormessage");
                if (IsShowContactActivityNewsletterOverview())
                    UtilCommon.MakeSortItem(lnk, "errormessage", SortField, SortDirection, CULabelling.getString("ErrormessageLabel"));
                else SetHeaderText(lnk, "ErrormessageLabel");
            }
            
        }

        /// <summary>
        /// Sets the plain, non-sorting header text from the UI-language labelling.
        /// </summary>
        private void SetHeaderText(LinkButton lnk, string label)
        {
            lnk.Text = CULabelling.getString(label);

        }


        /// <summary>
        /// Loads the newsletter's FormID, then the "profile_&lt;FormID&gt;" field, then its
        /// "nl_common" container and that container's "nl_common_B_&lt;FormID&gt;" child in the UI
        /// language. The code is mapped to a field name: "13" or "103" maps to Unsubscribe, and
        /// that field's text is returned, or "[Unsubscribe]" when the text is blank. Codes 105 to
        /// 107 return the code itself, and unmatched codes return "Unknown: " plus the code. A
        /// newsletterID of 0 or less, or a missing container, returns an empty string.
        /// </summary>
        private string GetSubDeliveryTitle(int newsletterID, string objType)
        {
            string nameTitle = string.Empty;

            if (newsletterID > 0)
            {
                Renmenex.ContentUpdate.Obj objNewsletter = new Renmenex.ContentUpdate.Obj();
                objNewsletter.Load(newsletterID);

                string formID = objNewsletter.Properties["FormID"].Value;

                Field fieldProfile = new Field();
                fieldProfile.LoadByName("profile_" + formID);

                Container baseContainer = fieldProfile.Containers["nl_common"];

                if (baseContainer != null)
                {
                    Container containerB = baseContainer.Containers["nl_common_B_" + formID];

                    if (containerB != null)
                    {
                        containerB.LanguageCode = Renmenex.ContentUpdate.Identity.UILanguageId;

                        string objName = string.Empty;
                        if (objType == "101") objName = "Address";
                        else if (objType == "102" || objType == "12") objName = "Forward";
                        else if (objType == "103" || objType == "13") objName = "Unsubscribe";
                        else if (objType == "104" || objType == "14") objName = "Categories";
                        else if (objType == "105") { objName = ""; nameTitle = "105"; }
                        else if (objType == "106") { objName = ""; nameTitle = "106"; }
                        else if (objType == "107") { objName = ""; nameTitle = "107"; }
                        else if (objType == "108" || objType == "18") objName = "Password";
                        else if (objType == "109" || objType == "19") objName = "Disclaimer";
                        else nameTitle = "Unknown: " + objType;

                        if (objName.Length > 0 && containerB != null)
                        {
                            Field tmpField = containerB.Fields[objName];
                            tmpField.LanguageCode = Renmenex.ContentUpdate.Identity.UILanguageId;

                            nameTitle = tmpField.Value;
                            if (nameTitle.Trim() == "")
                            {
                                nameTitle = string.Format("[{0}]", objName);
                            }
                        }
                    }
                }
            }

            return nameTitle;
        }
    }
}
