/*
 * A user control that shows topic categories in a Repeater, each with a nested DataGrid of topics
 * and checkboxes, and saves the checked topics when the form is posted. Page_Load builds a
 * Categories object from ContactID, the obj_id query value and LanguageID. If the posted form
 * carries the "save" field, it calls SaveReturn first, which reads every grid's checkboxes, stores
 * both lists and redirects. Otherwise it loads the data and picks the newsletter or campaign list
 * by the "type" query value. It then binds the repeater, whose ItemDataBound filters topics per
 * category and binds each grid; the grid's own ItemDataBound sets the checkbox states. The Admin
 * flag switches between showing every topic with a visibility column and showing only visible
 * topics with hidden fields and And/Or condition radios.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Data.SqlClient;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

using Renmenex.ContentUpdate.UI;
using Renmenex.ContentUpdate;
using Renmenex.ContentUpdate.UI.EditorControls;
using Renmenex.Labelling;
using Renmenex.Contact;
using Renmenex.Contact.UI;



namespace Renmenex.Contact.UI.Address.controls
{
    public class FormCategoriesEditor : System.Web.UI.UserControl
	{

        /// <summary>
        /// Created anew in each Page_Load, so countCat and the bind handlers only work after
        /// Page_Load has run.
        /// </summary>
        private Categories contactCategories;
        protected System.Data.DataSet dsCategories;
        protected System.Data.DataSet dsTopics;
        /// <summary>
        /// Set by the hosting page before Page_Load. Null leaves the Categories value untouched,
        /// and "0" together with ObjID turns on the condition radios in the non-admin view.
        /// </summary>
        public string ContactID = null;
        public string ObjID = null;
        /// <summary>
        /// Holds the last result of countCat.
        /// </summary>
        public int CatVisible =0;
        /// <summary>
        /// Markup for hidden inputs, built during Page_Load; it always begins with the "save"
        /// marker that triggers saving on the next post.
        /// </summary>
        protected string HiddenFields;
        protected System.Web.UI.WebControls.Repeater Category;
        public bool Admin = true;
        public string LanguageID = "0";

		protected void Page_PreRender(object sender, System.EventArgs e)
		{
		}

		protected void Page_Load(object sender, System.EventArgs e)
		{
			contactCategories = new Categories();
            ObjID = Request.QueryString["obj_id"];
            if (ContactID != null)
            {
                contactCategories.ContactID = ContactID;
            }
            if (ObjID != null)
            {
                contactCategories.ObjID = ObjID;
            }
            // This hidden input named "save" is what the check below looks for on the next post;
            // without it, nothing is saved.
            HiddenFields = "<input type=hidden value=true name=save > ";

            contactCategories.LanguageID = LanguageID;
            // SaveReturn runs before Load and DataBind, so it reads the repeater items and
            // checkbox states that were posted back, not freshly bound ones.
            if (Request.Form["save"] != null)
            {
                SaveReturn();
            }
                contactCategories.Load();
               
                // "1" selects the newsletter list; any other or missing value selects the campaign
                // list.
                if (Request.QueryString["type"] == "1")
                {
                    dsCategories = contactCategories.NewsletterCategoryList;
                }
                else
                { 
                    dsCategories = contactCategories.KampagnenCategoryList; 
                }

                 // dsTopics must be set before DataBind, because Category_ItemDataBound filters it
                 // for every repeater row.
                 dsTopics = contactCategories.TopicList;
                Category.DataSource = dsCategories;
                Category.DataBind();

                if (Admin==false)
                {
                    if (ObjID != null)
                    {
                        // Hiddenfield für die vorbelegten Interessen
                        DataView sortTopic = new DataView();
                        sortTopic.Table = dsTopics.Tables[0];
                        // Topics that are checked but hidden from the user each add one hidden
                        // CatTopicID input; for example, two such rows with ids 7 and 9 add two
                        // inputs.
                        sortTopic.RowFilter = "visible <> 1 AND checked = 1 ";
                        for (int i = 0; i < sortTopic.Count; i++)
                        {

                            HiddenFields = HiddenFields + "<input type=hidden  value=" + sortTopic[i]["categories_topics_id"].ToString() + " name=CatTopicID  >";
                        }
                    }
                }
                
        }

		#region Vom Web Form-Designer generierter Code
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: Dieser Aufruf ist für den ASP.NET Web Form-Designer erforderlich.
			//
			InitializeComponent();
			// InitializeComponent attaches the repeater's ItemDataBound handler here, so it is in
			// place before Page_Load calls DataBind.
			base.OnInit(e);
		}
		
		/// <summary>
		/// Erforderliche Methode für die Designerunterstützung. Der Inhalt der Methode darf
		/// nicht mit dem Code-Editor geändert werden.
		/// </summary>
		private void InitializeComponent()
		{
            
            this.Category.ItemDataBound += new System.Web.UI.WebControls.RepeaterItemEventHandler(this.Category_ItemDataBound);

		}
		#endregion

        /// <summary>
        /// Counts topic rows whose "visible" value turns into the text "True", which is how a
        /// boolean column converts to a string. It resets CatVisible first and needs
        /// contactCategories already loaded.
        /// </summary>
        public int countCat()
        {
            dsTopics = contactCategories.TopicList;
            CatVisible = 0;
            for (int i = 0; i < dsTopics.Tables[0].Rows.Count; i++)
            {
                if (dsTopics.Tables[0].Rows[i]["visible"].ToString() == "True")
                {
                    CatVisible++;
                }
            }
            return CatVisible;
        }

        /// <summary>
        /// Walks each repeater item's TopicGrid and collects the "value" attribute of every checked
        /// CatTopicID and CatTopicVisibleID checkbox. TopicGrid_ItemDataBound sets these attributes
        /// to the topic id.
        /// </summary>
        private void SaveReturn()
        {
            string[] newCategories;
            string[] visibleCategories;
            string newCat = "";
            string visibleCat = "";
            int newsKamp = -1;
            try
            {
                // A non-numeric "type" throws and leaves -1; a missing one turns into 0, because
                // Convert.ToInt32 of a null string returns 0.
                newsKamp = Convert.ToInt32(Request.QueryString["type"]);
                
            }
            catch
            {
             }
            //  suchen nach Checkboxen

            for (int repCounter = 0; repCounter < Category.Items.Count; repCounter++)
                {
                        DataGrid grd = (DataGrid)Category.Items[repCounter].FindControl("TopicGrid");
                    for (int Counter = 0; Counter < grd.Items.Count; Counter++)
                                {
                                    // A row may lack either checkbox, so each one is checked for
                                    // null on its own.
                                    CheckBox cb = (CheckBox)grd.Items[Counter].FindControl("CatTopicVisibleID");                                  
                                    CheckBox cbc = (CheckBox)grd.Items[Counter].FindControl("CatTopicID");
                                       if (cbc != null)
                                             {
                                                 if (cbc.Checked)
                                                 {
                                                        // Ids build up with a trailing comma each; for
                                                        // example, checked topics 4 and 7 give "4,7,".
                                                        newCat = newCat + cbc.Attributes["value"] + ",";
                                                                    
                                                 }
                                             }
                                    if (cb != null)
                                            {
                                                if (cb.Checked)
                                                {
                                                    visibleCat = visibleCat + cb.Attributes["value"] + ",";

                                                }
                                            }
                                }                
                    }
                
            newCat.TrimEnd(',');
            visibleCat.TrimEnd(',');
                    newCategories = newCat.Split(',');
                    visibleCategories = visibleCat.Split(',');
            
                    // Both lists are saved under the same type code taken from the query.
                    contactCategories.SaveTopicList(newCategories, newsKamp);
                    contactCategories.SaveVisibleTopicList(visibleCategories, newsKamp);

            // Redirect ends the response by default, so the rest of Page_Load does not run after a
            // save.
            Response.Redirect("~/tool/Address/ObjCategories.aspx?obj_id=" + Request.QueryString["obj_id"]);
        }

        /// <summary>
        /// For each data item it reads the category row at the same index from dsCategories, so the
        /// repeater order must match the table order. It then filters the topics of that category
        /// into the nested grid and wires the grid's row handler.
        /// </summary>
        private void Category_ItemDataBound(object sender, System.Web.UI.WebControls.RepeaterItemEventArgs e)
        {
            if ((e.Item.ItemType == ListItemType.Item ||
                e.Item.ItemType == ListItemType.AlternatingItem))
            {

                string cat = dsCategories.Tables[0].Rows[e.Item.ItemIndex]["fk_categories_id"].ToString();
                DataGrid grd ;
                DataView sortTopic = new DataView();
                sortTopic.Table = dsTopics.Tables[0];
               
                grd = (DataGrid)e.Item.FindControl("TopicGrid");
                grd.ItemDataBound += new DataGridItemEventHandler(TopicGrid_ItemDataBound);
                grd.Columns[0].HeaderText = HttpUtility.HtmlEncode(dsCategories.Tables[0].Rows[e.Item.ItemIndex]["category"].ToString());
                if (Admin == true)
                {
                    // Admin sees every topic of the category and the visibility column with the
                    // "Anzeigen" header.
                    sortTopic.RowFilter = "fk_categories_id= " + cat;
                    grd.Columns[1].HeaderText = "Anzeigen " ;
                    grd.Columns[1].Visible = true;
                }
                else
                {
                    // Non-admin sees only topics with visible = 1; the header texts are blanked
                    // and the visibility column is hidden.
                    sortTopic.RowFilter = "fk_categories_id= " + cat + " And visible = 1 ";
                    grd.Columns[1].HeaderText = "";
                    grd.Columns[2].HeaderText = "";
                    grd.Columns[1].Visible = false;
                    
                    // Condition radios are added only for categories after the first, that have
                    // topics, and only when ObjID is set and ContactID is "0".
                    if (ObjID != null && e.Item.ItemIndex > 0 && sortTopic.Count > 0 && ContactID == "0")
                    {
                        string andValue = "";
                        string orValue = "checked";
                        // Or is the default; any returned row with AndCondition "1" switches the
                        // checked radio to And, and no rows keeps Or.
                        System.Data.SqlClient.SqlDataReader rdr = DB.GetReader("NL_CheckCategoryCondition " + Convert.ToInt32(ObjID) + "," + Convert.ToInt32(cat));
                        while (rdr.Read())
                        {
                            if (rdr["AndCondition"].ToString() == "1")
                            {
                                andValue = "checked";
                                orValue = "";
                            }
                        }
                        rdr.Close();
                        HtmlGenericControl divRes = ((HtmlGenericControl)e.Item.FindControl("divCondition"));
                        // The radio group is named after the category, for example "Condition12"
                        // for category 12, and a hidden CatID input carries the same id.
                        divRes.InnerHtml = "<input type=hidden name=CatID value=" + cat + ">Oder:<input type='radio' name=Condition" + cat +  " value=Or   " + orValue + " > Und:<input type='radio' name=Condition" + cat +  " value=And  " + andValue + " >";
                    }
                }

                // A grid with no matching topics is neither bound nor made visible here, so it
                // keeps the visibility set in its markup.
                if (sortTopic.Count > 0)
                {
                    grd.DataSource = sortTopic;
                    grd.DataBind();
                    grd.Visible = true;
                }
            
            }
        }

        /// <summary>
        /// Reads flags by fixed cell position: 3 is the topic id, 4 checked, 5 visible, 6 mandatory
        /// and 8 locks the visibility box. The grid's column order must match these indexes.
        /// </summary>
        private void TopicGrid_ItemDataBound(object sender, DataGridItemEventArgs e)
        {
            System.Boolean Checked = false;
            System.Boolean VisibleChecked = false;
            System.Boolean Mandatory = false;
            if (e.Item.ItemType == ListItemType.Item || e.Item.ItemType == ListItemType.AlternatingItem)
            {
                // Only admins get the visibility box pre-checked; for others it stays unchecked in
                // the hidden column.
                if (Admin == true)
                {
                    if (e.Item.Cells[5].Text == "True")
                    {
                        VisibleChecked = true;
                    }
                }
                if (e.Item.Cells[6].Text=="True") Mandatory = true;
                if (e.Item.Cells[4].Text == "True")
                {
                    Checked = true;
                }

               
                CheckBox visible = (CheckBox)e.Item.Cells[1].FindControl("CatTopicVisibleID");
                visible.Checked = VisibleChecked;
                // SaveReturn reads this value attribute to know which topic a checked box stands
                // for.
                visible.Attributes.Add("value", e.Item.Cells[3].Text);

                // Only the text "True" in cell 8 disables the visibility checkbox; every other
                // value enables it.
                if (!String.IsNullOrEmpty(e.Item.Cells[8].Text) && e.Item.Cells[8].Text =="True")
                {
                    visible.Enabled = false;
                }
                else
                {
                    visible.Enabled = true;
                }
                
                CheckBox check = (CheckBox)e.Item.Cells[2].FindControl("CatTopicID");
                check.Checked = Checked;
                check.Attributes.Add("value", e.Item.Cells[3].Text);

                CheckBox mandatory = (CheckBox)e.Item.Cells[7].FindControl("CatTopicMandatory");
                mandatory.Checked = Mandatory;
                mandatory.Attributes.Add("value", e.Item.Cells[3].Text);
            }
        }

	}
}
