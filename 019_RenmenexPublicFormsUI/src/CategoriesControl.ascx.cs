/*
 * Renders a repeater of categories, each holding a grid of its topics, and saves the topic choices
 * posted back through a shared Categories object. Page_Load copies ContactID, ObjID and LanguageID
 * into that object. When the post carries the hidden "save" field, it saves before it loads and
 * binds, so the grids show the choices just posted. Category_ItemDataBound filters the topic table
 * for each category and hooks TopicGrid_ItemDataBound, which writes checkboxes named CatTopicID
 * and CatTopicVisibleID. SaveReturn reads those same form names back. Admins see and save a
 * visibility column; other users see only visible topics and, in some cases, And/Or condition
 * radios.
 */
using System;
using System.Data;
using System.Web;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using Renmenex.Contact;
using System.Data.SqlClient;
using Microsoft.ApplicationBlocks.Data;

namespace Renmenex.PublicForms.UI
{
	public class CategoriesControl : System.Web.UI.UserControl
	{

		/// <summary>
		/// Shared by Page_Load, SaveReturn and both bind handlers. SaveContactCategories replaces
		/// it with a new instance that holds only a contact id.
		/// </summary>
		private Renmenex.Contact.Categories contactCategories;

		protected DataSet dsCategories;
		protected DataSet dsTopics;
		/// <summary>
		/// Set by the host before Page_Load runs. A ContactID of "0" makes SaveReturn skip topic
		/// saving, and it is also one of the conditions for showing the condition radios.
		/// </summary>
		public string ContactID;
		public string ObjID;
		public bool Admin;
		public string LanguageID;
		
		public int CatVisible;
		/// <summary>
		/// Starts with the hidden "save" input, which Page_Load looks for on the next post to
		/// decide whether to call SaveReturn.
		/// </summary>
		protected string HiddenFields;
	
		protected System.Web.UI.WebControls.Repeater Category;
	
		protected void Page_Load(object sender, System.EventArgs e)
		{
		
			contactCategories = new Renmenex.Contact.Categories();
			if (ContactID != null)
			{
				contactCategories.ContactID = ContactID;
			}
			if (ObjID != null)
			{
				contactCategories.ObjID = ObjID;
			}
			
			HiddenFields = "<input type=\"hidden\" value=\"true\" name=\"save\" /> ";

			// Falls back to "0" only when LanguageID is empty. A null LanguageID is not equal to
			// "", so null is copied as it stands.
			contactCategories.LanguageID = "0";
			if (LanguageID != "")
			{
				contactCategories.LanguageID = LanguageID;	
			}

			// Saving runs before Load, so the lists bound below already contain the posted
			// changes.
			if (Request.Form["save"] != null)
			{		
				SaveReturn();
			}

			contactCategories.Load();
			dsCategories = contactCategories.CategoryList;
			dsTopics = contactCategories.TopicList;

			Category.DataSource = dsCategories;
			Category.DataBind();

			if (!Admin)
			{	
				if (ObjID != null)
				{
					DataView dvTopics = new DataView();
					dvTopics.Table = dsTopics.Tables[0];
					// For non-admins the grid shows only visible topics. Hidden topics that are
					// checked get hidden CatTopicID inputs instead, so their ids are still posted
					// on the next save.
					dvTopics.RowFilter = "visible <> 1 AND checked = 1 ";
					for (int i = 0; i < dvTopics.Count; i++)
					{
						HiddenFields += "<input type=\"hidden\"  value=\"" + dvTopics[i]["categories_topics_id"].ToString() + "\" name=\"CatTopicID\" />";
					}
				}
			}

		}

		protected void Page_PreRender(object sender, System.EventArgs e)
		{
			
		}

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
			this.Category.ItemDataBound += new RepeaterItemEventHandler(Category_ItemDataBound);
		}

		/// <summary>
		/// Counts the topic rows whose visible value reads "True", stores the count in CatVisible
		/// and returns it. It needs contactCategories to be set, so it must run after Page_Load or
		/// SaveContactCategories.
		/// </summary>
		public int countCat() 
		{
		
			dsTopics = contactCategories.TopicList;
			CatVisible = 0;
			for (int i = 0; i < dsTopics.Tables[0].Rows.Count; i ++) 
			{
				if (dsTopics.Tables[0].Rows[i]["visible"].ToString() == "True") 
				{
					CatVisible ++;
				}
			}
			return CatVisible;

		}

		/// <summary>
		/// Saves for the given contact outside the normal load path. The new instance has no ObjID
		/// or LanguageID, and SaveReturn still reads the current request's form.
		/// </summary>
		public void SaveContactCategories(string contactID)
		{

			contactCategories = new Renmenex.Contact.Categories();
			contactCategories.ContactID = contactID;

			SaveReturn();

		}



		private void SaveReturn() 
		{

			// With contact id "0", topic selections are neither saved nor cleared.
			if (contactCategories.ContactID != "0") 
			{				
				if (Request.Form["CatTopicID"] != null)
				{
					// Checkboxes that share a name post as one comma-joined value, so "4,9,12"
					// becomes three ids.
					string[] tmpCatTopicID = Request.Form["CatTopicID"].Split(new char[] { ',' });
					contactCategories.SaveTopicList(tmpCatTopicID);
				}
				else
				{
					// No CatTopicID value means every box was unchecked, so the list is cleared
					// rather than left as it was.
					contactCategories.ClearTopicList();
				}

			}

			// Visibility is saved only for admins, because only admins see the visibility column.
			if (Admin) 
			{

				if (Request.Form["CatTopicVisibleID"] != null)
				{
					string[] tmpCatTopicVisibleID = Request.Form["CatTopicVisibleID"].Split(new char[] { ',' });
					contactCategories.SaveVisibleTopicList(tmpCatTopicVisibleID);
				}

				else 
				{
					contactCategories.ClearVisibleTopicList();
				}

			}

			// CatID values come from the hidden inputs in divCondition. For each category, a
			// posted Condition radio of "And" stores flag 1 and "Or" stores flag 0; any other
			// value, or none, stores nothing.
			if (Request.Form["CatID"] != null) 
			{
				string[] tmpCategoriesID = Request.Form["CatID"].Split(new char[] { ',' });
				
				for (int i = 0; i < tmpCategoriesID.Length; i++) 
				{
					
					if (Request.Form["Condition" + tmpCategoriesID[i]] != null) 
					{
						if (Request.Form["Condition" + tmpCategoriesID[i]].ToString() == "And") 
						{
							SqlHelper.ExecuteNonQuery(DB.Connection, CommandType.Text, "EXEC NL_SaveObjCategoryCondition @CatID, @ObjID, 1", new SqlParameter("@CatID", tmpCategoriesID[i]), new SqlParameter("@ObjID", ObjID));
						}
						
						if (Request.Form["Condition" + tmpCategoriesID[i]].ToString() == "Or") 
						{
							SqlHelper.ExecuteNonQuery(DB.Connection, CommandType.Text, "EXEC NL_SaveObjCategoryCondition @CatID, @ObjID, 0", new SqlParameter("@CatID", tmpCategoriesID[i]), new SqlParameter("@ObjID", ObjID));
						}
					}
				}
				
			}

			if (Request.Form["CatVisibleID"] != null) 
			{
				string[] tmpCategoriesID = Request.Form["CatTopicVisibleID"].Split(new char[] { ',' });
					
			}

		}

		#region Events

		private void Category_ItemDataBound(object sender, RepeaterItemEventArgs e)
		{

			// Header, footer and separator items have no data row.
			if (e.Item.ItemType == ListItemType.Item | e.Item.ItemType == ListItemType.AlternatingItem) 
			{
			
				// ItemIndex equals the row index in table 0 because the repeater is bound straight
				// to dsCategories.
				string fk_categories_id = dsCategories.Tables[0].Rows[e.Item.ItemIndex]["fk_categories_id"].ToString();

				DataGrid Topic;
				DataView dvTopics = new DataView();
				dvTopics.Table = dsTopics.Tables[0];

				Topic = (DataGrid)e.Item.FindControl("TopicGrid");
				// The handler is attached before DataBind, so every topic row gets its checkboxes.
				Topic.ItemDataBound += new System.Web.UI.WebControls.DataGridItemEventHandler(TopicGrid_ItemDataBound);

				Topic.Columns[0].HeaderText = HttpUtility.HtmlEncode(dsCategories.Tables[0].Rows[e.Item.ItemIndex]["category"].ToString());
				
				if (Admin)
				{
					dvTopics.RowFilter = "fk_categories_id= " + fk_categories_id;
					Topic.Columns[1].HeaderText = "Anzeigen ";
					Topic.Columns[2].HeaderText = "Ausgewählt";
					Topic.Columns[1].Visible = true;	
				}
				else
				{

					// Non-admins get only the visible topics of this category.
					dvTopics.RowFilter = "fk_categories_id= " + fk_categories_id + " And visible = 1 ";
					Topic.Columns[1].HeaderText = "";
					Topic.Columns[2].HeaderText = "";
					Topic.Columns[1].Visible = false;

					// Condition radios appear only when an object is set, the category is not the
					// first one, it has visible topics, and the contact id is "0".
					if( (ObjID != null) && e.Item.ItemIndex > 0 && dvTopics.Count > 0 && ContactID == "0")
					{
						
						string And = "";
						// "Or" is preselected unless the stored procedure returns a row whose
						// AndCondition is 1.
						string Or = "checked=\"checked\"";
						
						SqlDataReader dr = SqlHelper.ExecuteReader(DB.Connection, CommandType.Text, "EXEC NL_CheckCategoryCondition @ObjID, @CategoryID", new SqlParameter("@ObjID", ObjID), new SqlParameter("@CategoryID", fk_categories_id));
						while (dr.Read()) 
						{
							if (dr["AndCondition"].ToString() == "1") 
							{
								And = "checked=\"checked\"";
								Or = "";
							}
						}

						HtmlGenericControl divCondition = (HtmlGenericControl)e.Item.FindControl("divCondition"); 
						
						// The field names CatID and "Condition" plus the category id must match
						// what SaveReturn reads.
						divCondition.InnerHtml = "<input type=\"hidden\" name=\"CatID\" value=\"" + fk_categories_id + "\" />Oder:<input type=\"radio\" name=\"Condition" + fk_categories_id + "\" value=\"Or\"   " + Or + " /> Und:<input type=\"radio\" name=\"Condition" + fk_categories_id + "\" value=\"And\"  " + And + " />";

						dr.Close();

					}

				}

				// A category with no matching topics is not bound, so its grid keeps the
				// visibility set in the markup.
				if (dvTopics.Count > 0) 
				{
					Topic.DataSource = dvTopics;
					Topic.DataBind();
					Topic.Visible = true;
				}

			}

		}

		private void TopicGrid_ItemDataBound(object sender, DataGridItemEventArgs e)
		{

			string Checked = "";
			string CheckedVisible = "";
			if (e.Item.ItemType == ListItemType.Item | e.Item.ItemType == ListItemType.AlternatingItem) 
			{
				if (Admin)
				{
					// Cells are used by position: 3 holds the topic id, 4 the checked flag and 5
					// the visible flag, compared against "True".
					if (e.Item.Cells[5].Text == "True")
						CheckedVisible = "checked=\"checked\"";
				}
				if (e.Item.Cells[4].Text == "True")
					Checked = "checked=\"checked\"";
				// For non-admins column 1 is hidden, so this visibility checkbox is written into
				// the cell but the DataGrid does not render it.
				e.Item.Cells[1].Text = "<input type=\"checkbox\" value=\"" + e.Item.Cells[3].Text + "\" name=\"CatTopicVisibleID\" " + CheckedVisible + " />";
				e.Item.Cells[2].Text = "<input type=\"checkbox\" value=\"" + e.Item.Cells[3].Text + "\" name=\"CatTopicID\" " + Checked + " />";
			}

		}

		#endregion

	}

}
