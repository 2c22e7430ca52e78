/*
 * Shows the categories of a newsletter or campaign list in a Repeater, each with a nested DataGrid
 * of its topics. It saves per-topic flags for selected, visible, mandatory, locked visibility,
 * password check and login check. Page_Load first saves when the posted form carries the hidden
 * "save" field, then reloads Categories and binds the Repeater. Category_ItemDataBound filters the
 * topic table to each category and binds the inner grid, and TopicGrid_ItemDataBound sets each
 * row's checkboxes. SaveReturn reads those checkboxes back by the same ids and matches repeater
 * items to category rows by index. For newsletter objects, an And/Or condition across categories
 * is also shown and stored.
 */
using System;
using System.Data;
using System.Web;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Collections.Generic;
using Renmenex.Contact;
using System.Web.UI;
using static Renmenex.ContentUpdate.UtilHistory;
using Renmenex.Utility;
using Renmenex.ContentUpdate;

namespace Renmenex.Contact.UI.Address.controls
{
	public class FormCategories : System.Web.UI.UserControl
	{
		/// <summary>
		/// Data access for the category and topic lists. It is created anew in each Page_Load and
		/// given ContactID, ObjID and LanguageID before Load.
		/// </summary>
		private Categories contactCategories;
		protected System.Data.DataSet dsCategories;
		protected System.Data.DataSet dsTopics;

		/// <summary>
		/// When true, every topic is shown with its visible column for editing. When false, only
		/// visible topics are shown and, on object pages, the per-category And/Or radios.
		/// </summary>
		public bool Admin = true;
		public string ContactID;
		public string LanguageID = "0";
		public string ObjID;
		/// <summary>
		/// Written only by countCat.
		/// </summary>
		public int CatVisible;

		private Renmenex.Labelling.Labelling _CULabelling;

		public Renmenex.Labelling.Labelling CULabelling
		{
			get
			{
				// Built lazily; if the UI language id cannot be read, languageId stays null and
				// Convert.ToInt32 turns it into 0.
				if ((object)_CULabelling == null)
				{
					string languageId = null;
					try
					{
						languageId = Renmenex.ContentUpdate.Identity.UILanguageId.ToString();
					}
					catch
					{
					}

					CULabelling = new Renmenex.Labelling.Labelling(Convert.ToInt32(languageId));
				}
				return _CULabelling;
			}
			set
			{
				_CULabelling = value;
			}
		}

		/// <summary>
		/// Starts with a hidden input named save; posting it back is what makes Page_Load call
		/// SaveReturn. Non-admin pages append hidden CatTopicID inputs to it.
		/// </summary>
		protected string HiddenFields;
		protected System.Web.UI.HtmlControls.HtmlGenericControl dimensionRelation;
		protected System.Web.UI.WebControls.Literal dimensionRelationLabel;
		protected System.Web.UI.WebControls.RadioButton rbDimensionAnd;
		protected System.Web.UI.WebControls.RadioButton rbDimensionOr;
		protected System.Web.UI.WebControls.CheckBox cbDimensionRelation;
		protected System.Web.UI.WebControls.Repeater Category;

		protected void Page_PreRender(object sender, EventArgs e)
		{
		}

		protected void Page_Load(object sender, System.EventArgs e)
		{
			contactCategories = new Categories();
			ObjID = Request.QueryString["obj_id"];

			if (!string.IsNullOrEmpty(Request.QueryString["Lang"]))
			{
				LanguageID = Request.QueryString["Lang"];
			}

			if (ContactID != null)
			{
				contactCategories.ContactID = ContactID;
			}

			if (ObjID != null)
			{
				contactCategories.ObjID = ObjID;
			}

			// Reset on each request, before any CatTopicID inputs are added below.
			HiddenFields = "<input type=hidden value=true name=save > ";
			contactCategories.LanguageID = LanguageID;

			// Saving runs before Load, so the lists bound afterwards already reflect the stored
			// choices.
			if (Request.Form["save"] != null)
			{
				SaveReturn();
			}

			contactCategories.Load();

			// Query type "1" selects newsletter categories and anything else campaign categories.
			// SaveReturn makes the same choice, so its row indexes match the bound repeater.
			if (Request.QueryString["type"] == "1")
			{
				dsCategories = contactCategories.NewsletterCategoryList;
			}
			else
			{
				dsCategories = contactCategories.KampagnenCategoryList;
			}

			dsTopics = contactCategories.TopicList;
			Category.DataSource = dsCategories;
			Category.DataBind();

			// Topics that are checked but not visible get no checkbox in the filtered non-admin
			// grid, so their ids are carried as hidden CatTopicID inputs instead.
			if (!Admin && ObjID != null)
			{
				DataView myView = new DataView();
				myView.Table = dsTopics.Tables[0];
				myView.RowFilter = "visible <> 1 AND checked = 1 ";

				for (int i = 0; i < myView.Count; i++)
				{
					HiddenFields = HiddenFields + "<input type=hidden " + " value=" + myView[i]["categories_topics_id"].ToString() + " name=CatTopicID  >";
				}
			}

			// The condition labels and selection are set only on first load. On postback the
			// radios keep their posted state, which saveDimensionCondition reads.
			if (!IsPostBack)
			{
				loadNewsletterCategoryConditionLayout();
			}
		}

		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: This call is required by the ASP.NET Web Form Designer.
			//
			InitializeComponent();
			base.OnInit(e);
		}

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.Category.ItemDataBound += new System.Web.UI.WebControls.RepeaterItemEventHandler(this.Category_ItemDataBound);

		}

		/// <summary>
		/// Counts topic rows whose visible value prints as "True"; DBNull prints as empty and is
		/// not counted. Page_Load must have loaded contactCategories first.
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

		private void SaveReturn()
		{
			string[] topicArray;
			string[] visibleArray;
			List<String> mandatoryTopics = new List<string>();
			List<String> lockVisibleTopics = new List<string>();
			List<String> topicPasswordCheck = new List<string>();
			List<String> topicLoginCheck = new List<String>();
			string strValue = "";
			string visibleValue = "";
			// -1 marks an unreadable type. Convert.ToInt32 returns 0 for a missing type parameter,
			// but it throws on non-numeric text, which leaves -1.
			int type = -1;

			try
			{
				type = Convert.ToInt32(Request.QueryString["type"]);
			}
			catch
			{
			}

			contactCategories.ObjID = ObjID;
			// Reloaded so dsCategories is filled before the loop maps repeater item i to category
			// row i.
			contactCategories.Load();

			dsCategories = Request.QueryString["type"] == "1" ? contactCategories.NewsletterCategoryList : contactCategories.KampagnenCategoryList;

			//for the dimension condition, store all categoryIDs which have at least one checked keyword
			string checkedCategoryIDs = "";

			for (int i = 0; i < this.Category.Items.Count; i++)
			{
				DataGrid grdCat;

				grdCat = (DataGrid)Category.Items[i].FindControl("TopicGrid");
				CheckBox cbRequest;
				CheckBox catTopicVisible;
				CheckBox catMandatory;
				CheckBox LockVisibleForEditor;
				CheckBox PasswordCheckChkBox;
				CheckBox LoginCheckChkBox;
				bool checkedTopics = false;
				// A category whose grid was never bound has no items and adds nothing.
				for (int n = 0; n < grdCat.Items.Count; n++)
				{
					catTopicVisible = (CheckBox)grdCat.Items[n].FindControl("CatTopicVisibleID");
					cbRequest = (CheckBox)grdCat.Items[n].FindControl("CatTopicID");
					catMandatory = (CheckBox)grdCat.Items[n].FindControl("CatTopicMandatory");
					LockVisibleForEditor = (CheckBox)grdCat.Items[n].FindControl("chkLockVisible");
					PasswordCheckChkBox = (CheckBox)grdCat.Items[n].FindControl("chkPasswordCheck");
					LoginCheckChkBox = (CheckBox)grdCat.Items[n].FindControl("chkLoginCheck");
				   
					if (cbRequest.Checked)
					{
						// Each checkbox's value attribute holds the id text from the grid's fourth
						// cell, set in TopicGrid_ItemDataBound, so the ids collect as a comma list
						// such as "12,15,".
						strValue = strValue + cbRequest.Attributes["value"] + ",";
						// A category counts as having a checked topic when at least one topic is
						// selected; those categories get the group condition stored.
						checkedTopics = true;
					}

					if (catTopicVisible.Checked)
					{
						visibleValue = visibleValue + catTopicVisible.Attributes["value"] + ",";
					}

					// Mandatory and lock flags are recorded under the selection checkbox's value;
					// every value attribute comes from the same cell, so the id is the same.
					if (catMandatory.Checked)
						mandatoryTopics.Add(cbRequest.Attributes["value"]);

					if (LockVisibleForEditor.Checked)
						lockVisibleTopics.Add(cbRequest.Attributes["value"]);

					if (PasswordCheckChkBox.Checked)
						topicPasswordCheck.Add(PasswordCheckChkBox.Attributes["value"]);

					if (LoginCheckChkBox.Checked)
						topicLoginCheck.Add(LoginCheckChkBox.Attributes["value"]);

				}
				if (checkedTopics)
				{
					// Row i of dsCategories is taken to be the category bound to repeater item i.
					checkedCategoryIDs += dsCategories.Tables[0].Rows[i]["fk_categories_id"].ToString() + ",";
				}
			}

			//store dimension condition
			saveDimensionCondition(checkedCategoryIDs);

			// Trimming the last comma avoids an empty last element: "12,15," becomes ["12","15"].
			// With nothing checked, Split still yields one empty string.
			strValue = strValue.TrimEnd(',');
			visibleValue = visibleValue.TrimEnd(',');

			topicArray = strValue.Split(',');
			visibleArray = visibleValue.Split(',');

			contactCategories.SaveTopicList(topicArray, type);
			contactCategories.SaveVisibleTopicList(visibleArray, type);

			contactCategories.SaveMandatoryList(mandatoryTopics.ToArray(), type);
			contactCategories.SaveLockVisibleList(lockVisibleTopics.ToArray(), type);
			contactCategories.SavePasswordCheckList(topicPasswordCheck, type);
			contactCategories.SaveLoginCheckList(topicLoginCheck, type);

			int objID = 0;
			// A missing or non-numeric ObjID leaves objID at 0 for the history call.
			int.TryParse(ObjID, out objID);
			CategoryHistory.MakeCategoryTopic(objID, false);
		}

		private void Category_ItemDataBound(object sender, RepeaterItemEventArgs e)
		{
			if ((e.Item.ItemType == ListItemType.Item) || (e.Item.ItemType == ListItemType.AlternatingItem))
			{
				DataGrid tmpGrid;
				// The category id both filters the topic view and names the per-category radio
				// group below.
				string cat_id = dsCategories.Tables[0].Rows[e.Item.ItemIndex]["fk_categories_id"].ToString();

				DataView myView = new DataView();
				myView.Table = dsTopics.Tables[0];

				tmpGrid = (DataGrid)e.Item.FindControl("TopicGrid");
				// Attached before the inner DataBind, which is what raises ItemDataBound for the
				// topic rows.
				tmpGrid.ItemDataBound += new DataGridItemEventHandler(TopicGrid_ItemDataBound);

				// The category name is HTML-encoded because it goes into a header cell as markup.
				tmpGrid.Columns[0].HeaderText = HttpUtility.HtmlEncode(dsCategories.Tables[0].Rows[e.Item.ItemIndex]["category"].ToString());
				tmpGrid.Columns[9].HeaderText = CULabelling.getString("LimitPassworkCheck");
				tmpGrid.Columns[10].HeaderText = CULabelling.getString("LoginCheck");

				if (Admin)
				{
					// Admins see every topic of the category. Others see only topics with visible
					// = 1, and the visible column is hidden from them.
					myView.RowFilter = "fk_categories_id= " + cat_id;
					tmpGrid.Columns[1].HeaderText = "Anzeigen ";
					tmpGrid.Columns[2].HeaderText = "Ausgewählt";
					tmpGrid.Columns[7].HeaderText = CULabelling.getString("MandatoryHeader");
					tmpGrid.Columns[8].HeaderText = CULabelling.getString("LockVisibleHeader");
					tmpGrid.Columns[1].Visible = true;
				}
				else
				{
					myView.RowFilter = "fk_categories_id= " + cat_id + " And visible = 1 ";
					tmpGrid.Columns[1].HeaderText = "";
					tmpGrid.Columns[2].HeaderText = "";
					tmpGrid.Columns[1].Visible = false;

					// Radios appear only on an object page viewed without a contact (ContactID
					// "0"), never for the first category, and only when the category has visible
					// topics. Or is preset; any returned row with AndCondition "1" switches the
					// choice to And.
					if ((ObjID != null) && (e.Item.ItemIndex > 0) && (myView.Count > 0) && (ContactID == "0"))
					{
						string CondAnd = "";
						string CondOr = "checked";
						int objId = 0;
						int.TryParse(ObjID, out objId);
						using (System.Data.SqlClient.SqlDataReader dr = DB.GetReader("NL_CheckCategoryCondition " + objId + "," + cat_id))
						{
							while (dr.Read())
							{
								if (dr["AndCondition"].ToString() == "1")
								{
									CondAnd = "checked";
									CondOr = "";
								}
							}
							dr.Close();
						}

						HtmlGenericControl divCond = (HtmlGenericControl)e.Item.FindControl("divCondition");
						// Radio names end in the category id, so each category forms its own
						// group, and the hidden CatID input posts that id alongside.
						divCond.InnerHtml = @"<input type=hidden name=CatID value=" + cat_id + ">Oder:" +
							@"<input type='radio' name=Condition" + cat_id + " value=Or   " + CondOr + " > Und:" +
							@"<input type='radio' name=Condition" + cat_id + " value=And  " + CondAnd + " >";
					}
				}

				// With no matching topics the grid is left unbound, so it has no items when
				// SaveReturn reads it.
				if (myView.Count > 0)
				{
					tmpGrid.DataSource = myView;
					tmpGrid.DataBind();
					tmpGrid.Visible = true;
				}
			}
		}

		private void TopicGrid_ItemDataBound(object sender, System.Web.UI.WebControls.DataGridItemEventArgs e)
		{
			bool checkedValue = false;
			bool visibleValue = false;
			bool mandatoryValue = false;
			bool lockVisibleValue = false;
			bool passwordCheckLimitation = false;
			bool loginCheckLimitation = false;

			// Only data rows have a DataItem; drv is read before the item-type check but used only
			// inside it.
			var drv = e.Item.DataItem as DataRowView;

			if ((e.Item.ItemType == ListItemType.Item) || (e.Item.ItemType == ListItemType.AlternatingItem))
			{
				if (Admin)
				{
					// Cells 4, 5 and 6 hold the text "True" for set flags. In non-admin mode
					// visible stays false, because its column is hidden.
					if (e.Item.Cells[5].Text == "True")
					{
						visibleValue = true;
					}
				}

				if (e.Item.Cells[6].Text == "True")
					mandatoryValue = true;

				if (e.Item.Cells[4].Text == "True")
				{
					checkedValue = true;
				}

				// A DBNull value prints as empty and leaves the flag false; otherwise the column
				// must hold a bool for the cast to work.
				if (!string.IsNullOrEmpty(drv["LockVisibleForEditor"].ToString()))
				{
					lockVisibleValue = (bool)drv["LockVisibleForEditor"];
				}

				if (!string.IsNullOrEmpty(drv["PasswordCheck"].ToString()))
				{
					passwordCheckLimitation = (bool)drv["PasswordCheck"];
				}

				if (!string.IsNullOrEmpty(drv["LoginCheck"].ToString()))
				{
					loginCheckLimitation = (bool)drv["LoginCheck"];
				}

				// FindControl on a cell searches the row's naming container, so the cell used does
				// not limit the search. Control ids must stay unique within a row.
				CheckBox localCheckVal = (CheckBox)e.Item.Cells[1].FindControl("CatTopicVisibleID");
				localCheckVal.Checked = visibleValue;
				localCheckVal.Attributes.Add("value", e.Item.Cells[3].Text);

				CheckBox localChVal = (CheckBox)e.Item.Cells[2].FindControl("CatTopicID");
				localChVal.Checked = checkedValue;
				localChVal.Attributes.Add("value", e.Item.Cells[3].Text);

				CheckBox mandatoryVal = (CheckBox)e.Item.Cells[7].FindControl("CatTopicMandatory");
				mandatoryVal.Checked = mandatoryValue;
				mandatoryVal.Attributes.Add("value", e.Item.Cells[3].Text);

				CheckBox lockVisibleForEditor = e.Item.Cells[8].FindControl("chkLockVisible") as CheckBox;
				// The lock checkbox is set only when the row contains it.
				if (lockVisibleForEditor != null)
				{
					lockVisibleForEditor.Checked = lockVisibleValue;
				}

				CheckBox CheckBoxPasswordCheckLimitation = (CheckBox) e.Item.Cells[7].FindControl("chkPasswordCheck");
				CheckBoxPasswordCheckLimitation.Checked = passwordCheckLimitation;
				CheckBoxPasswordCheckLimitation.Attributes.Add("value", e.Item.Cells[3].Text);

				CheckBox CheckBoxLoginCheckLimitation = (CheckBox) e.Item.Cells[7].FindControl("chkLoginCheck");
				CheckBoxLoginCheckLimitation.Checked = loginCheckLimitation;
				CheckBoxLoginCheckLimitation.Attributes.Add("value", e.Item.Cells[3].Text);
			}
		}

		private void loadNewsletterCategoryConditionLayout()
		{
			dimensionRelationLabel.Text = CULabelling.getString("CategoryGroupLabel");
			rbDimensionOr.Text = CULabelling.getString("OrLabel");
			rbDimensionAnd.Text = CULabelling.getString("AndLabel");

			//on details page
			if (!string.IsNullOrEmpty(ObjID))
			{
				int objId = 0;
				int.TryParse(ObjID, out objId);
				Renmenex.ContentUpdate.Obj objDetails = new Renmenex.ContentUpdate.Obj(objId);
				// Only newsletter objects show the condition block. A stored value of "1" means
				// And and anything else means Or. The checkbox only displays the current choice
				// and cannot be changed.
				if (objDetails.ClassId == (int)TargetObject.Newsletter)
				{
					if (getDimensionCondition(objId) == "1")
					{
						rbDimensionAnd.Checked = true;
						cbDimensionRelation.Text = rbDimensionAnd.Text;
					}
					else
					{
						rbDimensionOr.Checked = true;
						cbDimensionRelation.Text = rbDimensionOr.Text;
					}
					cbDimensionRelation.Checked = true;
					cbDimensionRelation.Enabled = false;
					dimensionRelation.Visible = true;
					// Under a newsletter folder, setting "1" shows the radios and any other value
					// hides the block. Elsewhere, "1" shows the read-only checkbox, "2" shows the
					// radios and other values hide the block.
					if (objDetails.Parent.ClassId == (int)TargetObject.NewsletterFolder)
					{
						//show only AND/OR relation of parent Setting is set to 1
						if (Renmenex.ContentUpdate.Utility.GetSettingValue("NLCategoryCondition") == "1")
						{
							cbDimensionRelation.Visible = false;
							rbDimensionOr.Visible = true;
							rbDimensionAnd.Visible = true;
						}
						else
						{
							//if setting is set not to 1, disable checkbox for dimension relation
							dimensionRelation.Visible = false;
						}
					}
					else
					{
						if (Renmenex.ContentUpdate.Utility.GetSettingValue("NLCategoryCondition") == "1")
						{
							cbDimensionRelation.Visible = true;
							rbDimensionOr.Visible = false;
							rbDimensionAnd.Visible = false;
						}
						else if (Renmenex.ContentUpdate.Utility.GetSettingValue("NLCategoryCondition") == "2")
						{
							cbDimensionRelation.Visible = false;
							rbDimensionOr.Visible = true;
							rbDimensionAnd.Visible = true;
						}
						else
						{
							dimensionRelation.Visible = false;
						}
					}
				}
			}
		}

		/// <summary>
		/// Stores the And/Or choice for each category that has at least one selected topic, with
		/// one stored-procedure call per category id.
		/// </summary>
		private void saveDimensionCondition(string categoryIDs)
		{
			int objId = 0;
			string chkAndCondition;

			// Returns early when there is no ObjID or when the object is not a newsletter.
			if (!string.IsNullOrEmpty(ObjID))
			{
				int.TryParse(ObjID, out objId);
				Renmenex.ContentUpdate.Obj objDetails = new Renmenex.ContentUpdate.Obj(objId);
				if (objDetails.ClassId != (int)TargetObject.Newsletter)
				{
					return;
				}
			}
			else
			{
				return;
			}

			chkAndCondition = "";
			// chkAndCondition is always "1" or "0" here, so only an empty category list stops the
			// save below.
			if (rbDimensionAnd.Checked)
				chkAndCondition = "1";
			else
				chkAndCondition = "0";

			//save dimension-relation
			if (!string.IsNullOrEmpty(chkAndCondition) && !string.IsNullOrEmpty(categoryIDs))
			{
				// Empty entries are dropped, so "4,9," gives "4" and "9" and two calls.
				string[] tmpCatIDs = categoryIDs.Split(",".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
				foreach (string categoryID in tmpCatIDs)
				{
					var parameters = new System.Data.SqlClient.SqlParameter[3];
					parameters[0] = new System.Data.SqlClient.SqlParameter("@fk_obj_id", objId);
					parameters[1] = new System.Data.SqlClient.SqlParameter("@and", chkAndCondition);
					parameters[2] = new System.Data.SqlClient.SqlParameter("@categoryID", categoryID);
					DB.ExecuteNonQuerySP("udsp_NL_Save_Categories_Condition", parameters);
				}
			}
		}

		/// <summary>
		/// Returns the AndCondition of one row for the object, or "0" when the query returns null.
		/// </summary>
		private string getDimensionCondition(int objId)
		{
			string condition = "0";

			string sql = "SELECT TOP 1 AndCondition FROM NL_OBJ_CATEGORIES WHERE fk_obj_id = @fk_obj_id";
			var parameters = new System.Data.SqlClient.SqlParameter[1];
			parameters[0] = new System.Data.SqlClient.SqlParameter("@fk_obj_id", objId);
			object tmpCondition = DB.ExecuteScalar(sql, parameters);
			if (tmpCondition != null)
			{
				condition = tmpCondition.ToString();
			}

			return condition;
		}
	}
}
