/*
 * Shows newsletter category trees, each with a grid of topic checkboxes, and saves the posted
 * choices for a contact or an object. Page_Load configures a Categories object from ContactID,
 * ObjID and the "Lang" query value. It saves first when the post has a "save" field, then loads
 * and binds the category repeater. Each repeater item binds a filtered topic grid whose rows are
 * rendered as raw checkbox HTML named CatTopicID and CatTopicVisibleID. Session "CatTopicList"
 * carries the topic ids rendered as checked from one request's binding into the next request's
 * SaveReturn. SaveReturn compares that list with the posted ids to insert subscribe and
 * unsubscribe rows. Admin mode lists every topic and adds a visibility column; otherwise only
 * visible topics appear.
 */
namespace Renmenex.Contact.UI.Address.controls {
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SqlClient;
    using System.Linq;
    using System.Web;
    using System.Web.Security;
    using System.Web.UI;
    using System.Web.UI.HtmlControls;
    using System.Web.UI.WebControls;
    using System.Web.UI.WebControls.WebParts;

    using Renmenex.ContentUpdate;
    using Renmenex.ContentUpdate.UI.EditorControls;
    using static Renmenex.ContentUpdate.UtilHistory;

    using Microsoft.ApplicationBlocks.Data;

    using Renmenex.Contact;
    using Obj = Renmenex.ContentUpdate.Obj;

    public class NewsletterCategories : System.Web.UI.UserControl {
        /// <summary>
        /// The contact categories.
        /// </summary>
        private Categories contactCategories;

        /// <summary>
        /// Falls mit einer anderen Sprache gesucht wird.
        /// </summary>
        protected int MaskLanguage = 0;

        /// <summary>
        /// The DS categories.
        /// </summary>
        protected DataSet dsCategories;

        /// <summary>
        /// The DS topics.
        /// </summary>
        protected DataSet dsTopics;

        /// <summary>
        /// The contact id.
        /// </summary>
        public string ContactID;

        /// <summary>
        /// The obj id.
        /// </summary>
        public string ObjID;

        /// <summary>
        /// The admin.
        /// </summary>
        public bool Admin;

        /// <summary>
        /// The cat visible.
        /// </summary>
        public int CatVisible;

        /// <summary>
        /// The hidden fields.
        /// </summary>
        protected string HiddenFields;

        /// <summary>
        /// The show inheritance.
        /// </summary>
        private bool ShowInheritance = true;

        /// <summary>
        /// The cat topic list start.
        /// </summary>
        private List<string> CatTopicListStart = new List<string>();

        /// <summary>
        /// The is newsletter.
        /// </summary>
        public bool IsNewsletter = false;

        protected System.Web.UI.WebControls.Repeater Category;
        protected System.Web.UI.WebControls.Literal VisibleLiteral;
        protected System.Web.UI.WebControls.Panel pnlChildEntry;
        protected System.Web.UI.HtmlControls.HtmlGenericControl bequeathchildentrylabel;
        protected System.Web.UI.WebControls.Panel pnlPage;
        protected System.Web.UI.HtmlControls.HtmlGenericControl bequeaththispagelabel;
        protected System.Web.UI.HtmlControls.HtmlGenericControl bequeathsubpagelabel;
        #region Properties
        /// <summary>
        /// Ermittel ob der NG-Baum von der Vorgängerseite ererbt wird.
        /// </summary>
        /// <returns></returns>
        private bool BlockCategoryInheritance {
            // True only when obj_id is present and the object's BlockCategoryInheritance property
            // equals "1". A non-numeric obj_id parses to 0 and loads object 0.
            get {
                if (!string.IsNullOrEmpty(Request.QueryString["obj_id"])) {
                    int iObjId = 0; int.TryParse(Request.QueryString["obj_id"], out iObjId);
                    Obj tmpObj = new Obj(iObjId);
                    if (tmpObj.Properties["BlockCategoryInheritance"] != null && tmpObj.Properties["BlockCategoryInheritance"]
                                                                                       .Value == "1")
                        return true;
                }
                return false;
            }
        }
        protected string DisabledBlockCategoryInheritance {
            get {
                // Attribute text for the markup, e.g. disabled="disabled" when inheritance is
                // blocked, otherwise "".
                return BlockCategoryInheritance ? "disabled=\"disabled\"" : "";
            }
        }
        #endregion
        protected void Page_PreRender(object sender, EventArgs e) {
        }

        protected void Page_Load(object sender, EventArgs e) {
            int iObjId = 0;
            if (Request.QueryString["obj_id"] != null)
                int.TryParse(Request.QueryString["obj_id"], out iObjId);
            int iLang = 0;
            #region LanguageID 
            // iLang stays 0 when "Lang" is missing or not numeric.
            int.TryParse(Request.QueryString["Lang"], out iLang);
            #endregion
            // Anzeigekonditionen zu Kategorien Bäumen laden
            if (!this.IsPostBack) {
                // Sets an empty list on the first request; it is replaced again before binding.
                Session["CatTopicList"] = CatTopicListStart;

                this.Labelling();

                // Datei als "geerbt" markieren	
                string strShowInheritance = Renmenex.ContentUpdate.Utility.GetSettingValue("contactCategoriesShowInheritance");
                // Convert.ToBoolean accepts only "True"/"False" (case-insensitive); any other
                // non-empty setting throws a FormatException.
                if (strShowInheritance != null && strShowInheritance.Length > 0)
                    this.ShowInheritance = Convert.ToBoolean(strShowInheritance);
                if (this.ShowInheritance == false)
                    this.VisibleLiteral.Text = "style='display:none'";
                else {
                    this.VisibleLiteral.Text = "style='display:block'";
                }
                this.bequeaththispagelabel.Style.Clear();
                this.bequeathsubpagelabel.Style.Clear();
                this.bequeathchildentrylabel.Style.Clear();
                // Wenn ich bin masterEntry Pfeil nach oben nicht anzeigen
                if (Renmenex.ContentUpdate.UtilCommon.IsMasterEntry(iObjId)) {
                    this.pnlPage.Visible = false;
                    this.pnlChildEntry.Visible = true;
                } else {
                    this.pnlPage.Visible = true;
                    this.pnlChildEntry.Visible = false;
                }
            }


            this.contactCategories = new Categories();
            #region contactCategories
            if (this.ContactID != null) {
                contactCategories.ContactID = ContactID;
            }
            if (this.ObjID != null) {
                contactCategories.ObjID = ObjID;
            }
            #endregion
            /* Im Kontakt soll diese Vererbung nicht abgeschaltet werden*/
            if (Request.Url.AbsoluteUri.IndexOf("Contact") == -1 && Request.QueryString["obj_id"] != null) {
                Renmenex.Contact.Obj actObj = new Renmenex.Contact.Obj();
                actObj.Load(iObjId);
                if (actObj.ClassID != (int)TargetObject.Newsletter) {
                    this.VisibleLiteral.Text = "style='display:block'";
                    this.bequeaththispagelabel.Style.Clear();
                    this.bequeathsubpagelabel.Style.Clear();
                    this.bequeathchildentrylabel.Style.Clear();
                }
            }
            this.HiddenFields = "<input type=hidden value=true name=save > ";
            contactCategories.LanguageID = iLang.ToString();
            // Saving before Load makes the grids show the state just saved.
            if (Request.Form["save"] != null) {
                this.SaveReturn();
            }

            contactCategories.Load();
            dsCategories = contactCategories.CategoryList;
            dsTopics = contactCategories.TopicList;
            // Cleared before binding, so TopicGrid_ItemDataBound rebuilds it from the topics
            // rendered as checked in this response.
            Session["CatTopicList"] = new List<string>();
            this.Category.DataSource = dsCategories;
            this.Category.DataBind();


            // Allways mark visible topics as checked
            if (!Admin && this.ObjID != null) {
                DataView dv = new DataView();
                dv.Table = dsTopics.Tables[0];
                dv.RowFilter = "visible <> 1 AND checked = 1 ";
                for (int i = 0; i < dv.Count; i++) {
                    HiddenFields = HiddenFields + "<input type=hidden  value=" + dv[i]["categories_topics_id"] + " name=CatTopicID  >";
                }
            }
        }
    
        /// <summary>
        /// Generate Labelling
        /// </summary>
        void Labelling() {

            // Falls back to language 0 if the UI language cannot be read.
            this.MaskLanguage = 0;
            try {
                this.MaskLanguage = Renmenex.ContentUpdate.Identity.UILanguageId;
            } catch {; }
            var CULabelling = new Renmenex.Labelling.Labelling(this.MaskLanguage);

            this.bequeaththispagelabel.InnerText = CULabelling.getString("BequeathCategoriesThisPageLabel");
            this.bequeathsubpagelabel.InnerText = CULabelling.getString("BequeathCategoriesSubPageLabel");
            this.bequeathchildentrylabel.InnerText = CULabelling.getString("BequeathCategoriesChildEntryLabel");

        }

        protected override void OnInit(EventArgs e) {
            InitializeComponent();
            base.OnInit(e);
        }

        private void InitializeComponent() {
            this.Category.ItemDataBound += new System.Web.UI.WebControls.RepeaterItemEventHandler(this.Category_ItemDataBound);
        }

        /// <summary>
        /// Zählt Anzahl der verfügbaren Themen für die ignorieren-Checkbox
        /// </summary>
        /// <returns></returns>
        public int countCat() {
            // Counts rows whose visible value prints as "True". For example, rows with true, false
            // and true give 2.
            dsTopics = contactCategories.TopicList;
            this.CatVisible = 0;
            for (var i = 0; i < dsTopics.Tables[0].Rows.Count; i++) {
                if (dsTopics.Tables[0].Rows[i]["visible"].ToString() == "True") {
                    this.CatVisible += 1;
                } 
            }
            return this.CatVisible;
        }
        /// <summary>
        ///  Speichert die Kategorien
        /// </summary>
        private void SaveReturn() {
            #region Vorbereiten
            string[] catTopics, catVisibleTopics, subscriberCats;
            DataTable oldCTL = new DataTable();
            DataTable oldCT = new DataTable();
            DataTable newCT = new DataTable();
            DataTable newCTL = new DataTable();
            // Snapshots the contact's checked topic-language and topic rows before any change, for
            // comparison at the end.
            String CheckSQL = "SELECT [fk_categories_topics_id],[fk_CUB_Languages_Id] FROM [NL_CONTACT_CATEGORIES_TOPICS_LANGUAGES] WHERE [checked]=1 AND [fk_contact_id]=@contact_id";
            SqlParameter[] SQLParam = new SqlParameter[1];
            // The same parameter array is reused by all four snapshot queries.
            SQLParam[0] = new SqlParameter("@contact_id", ContactID);

            DataSet CheckDWR = SqlHelper.ExecuteDataset(DBTools.DSN, CommandType.Text, CheckSQL, SQLParam);
            if (CheckDWR.Tables.Count > 0)
                oldCTL = CheckDWR.Tables[0];

            CheckSQL = "SELECT [fk_categories_topics_id] FROM [NL_CONTACT_CATEGORIES_TOPICS] WHERE [checked]=1 AND [fk_contact_id]=@contact_id";
            CheckDWR = SqlHelper.ExecuteDataset(DBTools.DSN, CommandType.Text, CheckSQL, SQLParam);
            if (CheckDWR.Tables.Count > 0)
                oldCT = CheckDWR.Tables[0];

            #endregion

            // Clears the stored topics first, so posting no CatTopicID leaves the contact with
            // none.
            contactCategories.ClearTopicList();
            if (Request.Form["CatTopicID"] != null) {
                // Repeated form fields arrive comma-joined, so two checked boxes post as "12,15"
                // and split into two ids.
                catTopics = Request.Form["CatTopicID"].Split(',');

                contactCategories.SaveTopicList(catTopics);
                CatTopicListStart = (List<String>)Session["CatTopicList"];
                if (CatTopicListStart != null) {
                    bool IsFound = false;
                    // Each id that was checked on render but not posted gets an unsubscribe row;
                    // each posted id that was not checked before gets a subscribe row. For
                    // example, start [12,15] and posted [15,20] insert an unsubscribe for 12 and a
                    // subscribe for 20.
                    foreach (string strStart in CatTopicListStart) {
                        IsFound = false;
                        foreach (string strEnd in catTopics) {
                            if (strStart == strEnd) IsFound = true;
                        }
                        if (!IsFound) {
                            SqlParameter[] sParam = new SqlParameter[2];
                            sParam[0] = new SqlParameter("@strStart", strStart);
                            sParam[1] = new SqlParameter("@ContactID", ContactID);
                            String strSQL = "Insert into NL_CATEGORIES_TOPICS_UNSUBSCRIBE (fk_categories_topics_id, fk_contact_id, fk_delivery_id, status, fk_form_id) values (@strStart, @ContactID, 0, 1, 0)";
                            DB.ExecuteNonQuery(strSQL, sParam); 
                        }
                    }
                    foreach (string strEnd in catTopics) {
                        IsFound = CatTopicListStart.Contains(strEnd);
                        if (!IsFound) {
                            SqlParameter[] sParam = new SqlParameter[2];
                            sParam[0] = new SqlParameter("@strEnd", strEnd);
                            sParam[1] = new SqlParameter("@ContactID", ContactID);
                            String strSQL = "Insert into NL_CATEGORIES_TOPICS_SUBSCRIBE (fk_categories_topics_id, fk_contact_id, fk_delivery_id, status, fk_form_id) values (@strEnd, @ContactID, 0, 1, 0)";
                            DB.ExecuteNonQuery(strSQL, sParam); 
                        }
                    }
                }
            } else {
                // With no topic posted, every previously checked topic gets an unsubscribe row.
                CatTopicListStart = (List<String>)Session["CatTopicList"];
                if (CatTopicListStart != null) {
                    foreach (string strStart in CatTopicListStart) {
                        SqlParameter[] sParam = new SqlParameter[2];
                        sParam[0] = new SqlParameter("@strStart", strStart);
                        sParam[1] = new SqlParameter("@ContactID", ContactID);
                        String strSQL = "Insert into NL_CATEGORIES_TOPICS_UNSUBSCRIBE (fk_categories_topics_id, fk_contact_id, fk_delivery_id, status, fk_form_id) values (@strStart, @ContactID ,0, 1, 0)";
                        DB.ExecuteNonQuery(strSQL, sParam); 
                    }
                }
            }

            // A null or empty ObjID skips bequeathing.
            if (Request.Form["bequeathcheckbox"] != null && !string.IsNullOrEmpty(this.ObjID)) {
                // int.Parse throws FormatException if a non-empty ObjID is not numeric.
                ObjAdmin.BequeathCategories(int.Parse(this.ObjID), Request.Form["bequeathcheckbox"]);
            }

            // Visibility is stored only in admin mode; posting no CatTopicVisibleID clears it.
            if (this.Admin) {
                if (Request.Form["CatTopicVisibleID"] != null) {
                    catVisibleTopics = Request.Form["CatTopicVisibleID"].Split(',');
                    contactCategories.SaveVisibleTopicList(catVisibleTopics);
                } else {
                    contactCategories.ClearVisibleTopicList();
                }
            }

            // For each posted category id, the field "Condition" plus that id chooses the mode:
            // "And" stores 1, "Or" stores 0, and any other value stores nothing.
            if (Request.Form["CatID"] != null) {
                subscriberCats = Request.Form["CatID"].Split(',');
                for (int i = 0; i < subscriberCats.Length; i++) {
                    if (Request.Form["Condition" + subscriberCats[i]] != null) {
                        if (Request.Form["Condition" + subscriberCats[i]].ToString() == "And") {
                            DB.ExecuteNonQuery("EXEC NL_SaveObjCategoryCondition @CatID, @ObjID, 1", CategoryConditionParameters(subscriberCats[i]));
                        }
                        if (Request.Form["Condition" + subscriberCats[i]].ToString() == "Or") {
                            DB.ExecuteNonQuery("EXEC NL_SaveObjCategoryCondition @CatID, @ObjID, 0", CategoryConditionParameters(subscriberCats[i]));
                        }
                    }
                }
            }

            int iObjID = 0;
            // iObjID is 0 when ObjID is null or not numeric.
            int.TryParse(ObjID, out iObjID);

            CategoryHistory.MakeCategoryTopic(iObjID, Request.Form["bequeathcheckbox"] != null);

            // Takes the same two snapshots after the save.
            CheckSQL = "SELECT [fk_categories_topics_id],[fk_CUB_Languages_Id] FROM [NL_CONTACT_CATEGORIES_TOPICS_LANGUAGES] WHERE [checked]=1 AND [fk_contact_id]=@contact_id";
            CheckDWR = SqlHelper.ExecuteDataset(DBTools.DSN, CommandType.Text, CheckSQL, SQLParam);
            if (CheckDWR.Tables.Count > 0)
                newCTL = CheckDWR.Tables[0];

            CheckSQL = "SELECT [fk_categories_topics_id] FROM [NL_CONTACT_CATEGORIES_TOPICS] WHERE [checked]=1 AND [fk_contact_id]=@contact_id";
            CheckDWR = SqlHelper.ExecuteDataset(DBTools.DSN, CommandType.Text, CheckSQL, SQLParam);
            if (CheckDWR.Tables.Count > 0)
                newCT = CheckDWR.Tables[0];

            // ChangeCategory runs only when either the topic snapshot or the topic-language
            // snapshot differs.
            if (!UtilCommon.CompareDataTable(oldCT, newCT) || !UtilCommon.CompareDataTable(oldCTL, newCTL)) {
                Renmenex.Contact.Contact contact = new Renmenex.Contact.Contact();
                contact.Load(ContactID);
                contact.ChangeCategory();
            }
        }

        /// <summary>
        /// Parameter für die Kategorie-Kondition
        /// </summary>
        private SqlParameter[] CategoryConditionParameters(string categoryId) {
            SqlParameter[] sParam = new SqlParameter[2];
            // A null argument is sent as DBNull.Value, because SqlParameter with a null value is
            // not sent at all.
            sParam[0] = new SqlParameter("@CatID", (object)categoryId ?? DBNull.Value);
            sParam[1] = new SqlParameter("@ObjID", (object)ObjID ?? DBNull.Value);
            return sParam;
        }

        /// <summary>
        /// Holt Informationen zu Themen unter einem Kategoriebaum
        /// </summary>
        private void Category_ItemDataBound(object sender, System.Web.UI.WebControls.RepeaterItemEventArgs e) {
            // Header, footer and separator items are skipped; only data rows are bound.
            if (e.Item.ItemType == System.Web.UI.WebControls.ListItemType.Item | e.Item.ItemType == System.Web.UI.WebControls.ListItemType.AlternatingItem) {
                string strCategoryId = this.dsCategories.Tables[0].Rows[e.Item.ItemIndex]["fk_categories_id"].ToString();
                System.Web.UI.WebControls.DataGrid TopicGrid;
                System.Data.DataView dv = new System.Data.DataView();
                dv.Table = this.dsTopics.Tables[0];

                TopicGrid = (System.Web.UI.WebControls.DataGrid)e.Item.FindControl("TopicGrid");
                // The handler is attached before DataBind below, so every topic row gets its
                // checkboxes rendered.
                TopicGrid.ItemDataBound += new System.Web.UI.WebControls.DataGridItemEventHandler(this.TopicGrid_ItemDataBound);

                System.Web.UI.HtmlControls.HtmlGenericControl HeaderItem = (System.Web.UI.HtmlControls.HtmlGenericControl)e.Item.FindControl("HeaderItem");
                HeaderItem.InnerHtml = (this.dsCategories.Tables[0].Rows[e.Item.ItemIndex]["category"]).ToString();
                System.Web.UI.HtmlControls.HtmlGenericControl AndOrDiv = (System.Web.UI.HtmlControls.HtmlGenericControl)e.Item.FindControl("AndOrDiv");
                // CSS-Klasse beim "Verbinden über"
                System.Web.UI.HtmlControls.HtmlGenericControl divCondition = (System.Web.UI.HtmlControls.HtmlGenericControl)e.Item.FindControl("divCondition");
                if (IsNewsletter)
                    divCondition.Attributes.Add("class", "PartL DimensionCount");
                else
                    divCondition.Attributes.Add("class", "PartS");
                // Admin sees every topic of the category, with the visibility column shown and
                // German headers.
                if (this.Admin) {
                    dv.RowFilter = "fk_categories_id= " + strCategoryId;
                    TopicGrid.Columns[1].HeaderText = "Anzeigen ";
                    TopicGrid.Columns[2].HeaderText = "Ausgewählt";
                    TopicGrid.Columns[1].Visible = true;
                } else {
                    // Non-admins see only visible topics, and the visibility column is hidden.
                    dv.RowFilter = "fk_categories_id= " + strCategoryId + " And visible = 1 ";
                    TopicGrid.Columns[1].HeaderText = "";
                    TopicGrid.Columns[2].HeaderText = "";
                    TopicGrid.Columns[1].Visible = false;

                    /* Kategoriebaum "und/oder"-Zusammenfassung nur anzeigen wenn Themen noch zur
                     *  verfügung stehen -> $strObjID > 0 -> Zweifel, evtl ein Thema $numrecords = 1                   
                     * Hinweis: CategoryCondition wirkt immer auf zwei Bäume, der erste Baum mit Index 0 bekommt nie ein Konditon.
                     * Sonderfall z.B. beim Listenpaket es sind überhaupt keine Conditions im In in Textplus vorhanden.
                     * Die Contact-ID muss noch angehängt werden.
                     */
                    if (this.ObjID != null && e.Item.ItemIndex > 0 && dv.Count > 0 && this.ContactID == "0") {
                        SqlParameter[] conditionParam = new SqlParameter[2];
                        conditionParam[0] = new SqlParameter("@ObjID", this.ObjID);
                        conditionParam[1] = new SqlParameter("@CategoryID", strCategoryId);
                        DataSet conditionDS = DB.GetDataset("EXEC NL_CheckCategoryCondition @ObjID, @CategoryID", conditionParam);
                        conditionDS.Dispose();

                        System.Web.UI.HtmlControls.HtmlGenericControl divC = (System.Web.UI.HtmlControls.HtmlGenericControl)e.Item.FindControl("divCondition");
                    }
                }

                // Enable/Disable tree upon records
                if (dv.Count > 0) {
                    TopicGrid.DataSource = dv;
                    TopicGrid.DataBind();
                    TopicGrid.Visible = true;
                } else {
                    e.Item.Visible = false;
                }
            }
        }

        /// <summary>
        /// Markiert Themengruppe angezeigt mit gesetzten Häkchen
        /// </summary>
        private void TopicGrid_ItemDataBound(object sender, System.Web.UI.WebControls.DataGridItemEventArgs e) {
            string ckbTopic = "";
            string ckbTopicEnabled = "";
            DataSet tmpDS = null;
            string tmpDT = "";

            if ((e.Item.ItemType == System.Web.UI.WebControls.ListItemType.Item | e.Item.ItemType == System.Web.UI.WebControls.ListItemType.AlternatingItem)) {
                if (Admin) {
                    // Cell 5 "True" pre-checks the admin visibility checkbox.
                    if (e.Item.Cells[5].Text == "True") {
                        ckbTopicEnabled = "Checked";
                    }
                }

                // Cell 4 "True" means the topic is selected. Its id from cell 3 is added to the
                // session list so the next save can detect unchecking.
                if (e.Item.Cells[4].Text == "True") {
                    ckbTopic = "Checked";

                    // dt der Kat abrufen
                    CatTopicListStart = (List<String>)Session["CatTopicList"] ?? new List<String>();
                    CatTopicListStart.Add(e.Item.Cells[3].Text);
                    Session["CatTopicList"] = CatTopicListStart;
                    

                    tmpDT = "";
                    SqlParameter[] sqlPara = new SqlParameter[2];
                    sqlPara[0] = new SqlParameter("@cat_top_id", e.Item.Cells[3].Text);
                    sqlPara[1] = new SqlParameter("ContactID", this.ContactID);
                    // Uses the latest subscribe row's created value; if there is none, it falls
                    // back to the contact's subscriber_date.
                    string strSQL = "Select top(1) created from NL_CATEGORIES_TOPICS_SUBSCRIBE where fk_categories_topics_id = @cat_top_id and fk_contact_id = @ContactID order by created desc";
                    tmpDS = DB.GetDataset(strSQL, sqlPara);
                    if (0 < tmpDS.Tables[0].Rows.Count) tmpDT = tmpDS.Tables[0].Rows[0]["created"].ToString();
                    else {
                        tmpDS.Dispose();
                        tmpDS = null;
                        SqlParameter[] sqlParaA = new SqlParameter[1];
                        sqlParaA[0] = new SqlParameter("ContactID", this.ContactID);
                        tmpDS = DB.GetDataset("select subscriber_date from NL_CONTACT where contact_id = @ContactID", sqlParaA);
                        if (0 < tmpDS.Tables[0].Rows.Count) tmpDT = tmpDS.Tables[0].Rows[0]["subscriber_date"].ToString();
                    }
                    tmpDS.Dispose();
                } else tmpDT = "";
                /* Bearbeitungsdatum nicht anzeigen wenn formular ist für NL */
                if (IsNewsletter)
                    tmpDT = "";
                else {
                    int actualObjId = 0;
                    if (int.TryParse(this.ObjID, out actualObjId)) {
                        Renmenex.ContentUpdate.Obj actualObj = new Obj(actualObjId);
                        if ((actualObj.ClassId == (int)CUClass.Page || actualObj.ClassId == (int)CUClass.Container)) tmpDT = "";
                    }
                
                
                }

                // Forward slash in date region
                tmpDT = tmpDT.Replace(" ", "&nbsp; / &nbsp;");

                // The checkbox names must match the Request.Form keys that SaveReturn reads. Cell
                // 3's text is the value posted back.
                e.Item.Cells[1].Text = "<input type=\"checkbox\" class=\"box\" value=\"" + e.Item.Cells[3].Text + "\" name=\"CatTopicVisibleID\" " + ckbTopicEnabled + " >";
                e.Item.Cells[2].Text = "<input type=\"checkbox\" class=\"box\" value=\"" + e.Item.Cells[3].Text + "\" name=\"CatTopicID\" " + ckbTopic + " >&nbsp;" + tmpDT;
            }
        }
    }
}
