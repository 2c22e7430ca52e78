/*
 * Autocomplete input that pairs a visible text box with a hidden field holding the numeric
 * identity of the chosen record. When the client script posts back through the hidden field, the
 * typed or suggested text is turned into an identity with the identity query. Setting
 * SelectedValue goes the other way, loading the display text for a given identity with the value
 * query. Both directions end by raising TextChanged with the identity string. The queries and the
 * optional company filter live in view state, so they must be set before either lookup runs.
 */
using System;
using System.Data;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Data.SqlClient;

using Renmenex.Reporting;

namespace Renmenex.Reporting.UI
{
	/// <summary>
	/// Zusammenfassung für SuggestionBox.
	/// </summary>
	public partial class SuggestionBox : System.Web.UI.UserControl
	{
		/// <summary>
		/// Raised with the identity text after every identity change, from the SelectedValue setter
		/// and from the hidden field handler. It is invoked directly, so a handler must be attached
		/// before either path runs.
		/// </summary>
		public event Delegates.ActionEventHandler TextChanged;
		
		protected void Page_Load(object sender, System.EventArgs e)
		{
			// The script block is keyed by BehaviorID, so each distinct BehaviorID on the page
			// gets its own GetIdentityFor function. A second control with the same BehaviorID
			// reuses the first one's block.
			if (!this.Page.ClientScript.IsClientScriptBlockRegistered(BehaviorID))
			{
				// Braces are doubled because the text goes through String.Format, where {0}
				// becomes the BehaviorID and {1} the hidden field's client id. The function writes
				// a fixed marker into the hidden field so its posted value differs from the stored
				// identity, then posts back with the hidden field as event target.
				String script=
@"
                    function GetIdentityFor{0}()
                    {{
                        var HiddenIdentity = document.getElementById('{1}');
                        HiddenIdentity.value = 'provoke value';
                        __doPostBack('{1}','');
                    }}
                    ";
				this.Page.ClientScript.RegisterClientScriptBlock(typeof(System.Web.UI.Page), this.BehaviorID, String.Format(script,this.BehaviorID, this.HiddenIdentity.ClientID), true);
			}	
			if (!IsPostBack)
			{
				// Set only on the first request; later requests rely on the text box keeping its
				// attributes across postbacks, so the change event keeps calling the registered
				// function.
				this.AutocompleteTextBox.Attributes["onchange"] = String.Format("GetIdentityFor{0}()", this.BehaviorID);
			}
		}
#region Eigenschaften-------------------------------------------------		   
		/// <summary>
		/// Label-Control
		/// </summary>
		public Label Label
		{
			get
			{
				return this.AutocompleteLabel;
			}
		}

		/// <summary>
		/// Caption
		/// </summary>
		public String Caption
		{
			set
			{
				this.AutocompleteLabel.Text = value;
			}
			get
			{
				return this.AutocompleteLabel.Text;
			}
		}

		/// <summary>
		/// TabIndex
		/// </summary>
		public short TabIndex
		{
			set
			{
				this.AutocompleteTextBox.TabIndex = value;
			}
			get
			{
				return this.AutocompleteTextBox.TabIndex;
			}
		}

		/// <summary>
		/// CssClass für AutocomplteTextBox-
		/// </summary>
		public String CssClass
		{
			set
			{
				this.AutocompleteTextBox.CssClass = value;
			}
			get
			{
				return this.AutocompleteTextBox.CssClass;
			}
		}

		/// <summary>
		/// CssClass für Label
		/// </summary>
		public String LabelCssClass
		{
			set
			{
				this.AutocompleteLabel.CssClass = value;
			}
			get
			{
				return this.AutocompleteLabel.CssClass;
			}
		}
		
		/// <summary>
		/// TextBox-Control
		/// </summary>
		public TextBox TextBox
		{
			get
			{
				return this.AutocompleteTextBox;
			}
		}
		
		/// <summary>
		/// ServicePath
		/// </summary>
		public String ServicePath
		{
			set
			{
				this.AutocompleteTextBoxExtender.ServicePath = value;
			}
			get
			{
				return this.AutocompleteTextBoxExtender.ServicePath;
			}
		}

		/// <summary>
		/// ServiceMethod
		/// </summary>
		public String ServiceMethod
		{
			set
			{
				this.AutocompleteTextBoxExtender.ServiceMethod = value;
			}
			get
			{
				return this.AutocompleteTextBoxExtender.ServiceMethod;
			}
		}

		/// <summary>
		/// BehaviorID
		/// </summary>
		public String BehaviorID
		{
			set
			{
				this.AutocompleteTextBoxExtender.BehaviorID = value;
			}
			get
			{
				return this.AutocompleteTextBoxExtender.BehaviorID;
			}
		}

		/// <summary>
		/// SqlQuery für Identity
		/// </summary>
		public String GetIdentitySQL
		{
			// Composite format template whose {0} receives the typed text with single quotes
			// doubled, as used by GetIdentity.
			set
			{
				this.ViewState["identityquery"]=value;
			}
			get
			{
				return DB.ToString(this.ViewState["identityquery"]);
			}
		}
		/// <summary>
		/// SqlQuery für Value
		/// </summary>
		public String GetValueSQL
		{
			// Composite format template whose {0} receives the integer identity, as used by
			// GetValue.
			set
			{
				this.ViewState["valuequery"]=value;
			}
			get
			{
				return DB.ToString(this.ViewState["valuequery"]);
			}
		}
		/// <summary>
		/// CompanyId
		/// </summary>
		public  String CompanyId
		{
			// Empty or "0" means GetIdentity appends no company condition.
			set
			{
				this.ViewState["CompanyId"] = value;
			}
			get
			{
				return DB.ToString(this.ViewState["CompanyId"]);
			}
		}
		
		/// <summary>
		/// ausgewählter Wert der TextBox
		/// </summary>
		public String SelectedValue
		{
			set
			{
				// Any value that converts to 0 clears the control to identity "0" and empty text.
				// A value such as "42" is stored as the converted integer text, and its display
				// text is loaded with GetValueSQL.
				if (DB.ToInt32(value) != 0)
				{
					this.HiddenIdentity.Value = DB.ToInt32(value).ToString();
					this.AutocompleteTextBox.Text = this.GetValue(this.GetValueSQL, HiddenIdentity.Value);
				}
				else
				{
					this.HiddenIdentity.Value = "0";
					this.AutocompleteTextBox.Text = String.Empty;
				}
				// Raised on both branches, including the clearing one.
				this.TextChanged(this, this.HiddenIdentity.Value);	
			}
			get
			{
				return this.HiddenIdentity.Value;
			}
		}
		
		/// <summary>
		/// OnClientHidden
		/// </summary>
		public String OnHiding
		{
			set
			{
				this.AutocompleteTextBoxExtender.OnClientHidden = value;
			}
		}

		/// <summary>
		/// OnClientShown
		/// </summary>
		public String OnShowing
		{
			set
			{
				this.AutocompleteTextBoxExtender.OnClientShown = value;
			}
		}

		/// <summary>
		/// HiddenField-Control
		/// </summary>
		public HiddenField HiddenField
		{
			get
			{
				return this.HiddenIdentity;
			}
		}

		/// <summary>
		/// AutoPostBack
		/// </summary>
		public Boolean AutoPostBack
		{
			set
			{
				this.AutocompleteTextBox.AutoPostBack = value;
			}
			get
			{
				return this.AutocompleteTextBox.AutoPostBack;
			}
		}
		
		/// <summary>
		/// CausesValidation
		/// </summary>
		public Boolean CausesValidation
		{
			set
			{
				this.AutocompleteTextBox.CausesValidation = value;
			}
			get
			{
				return this.AutocompleteTextBox.CausesValidation;
			}
		}

		/// <summary>
		/// Validationgroup
		/// </summary>
		public String ValidationGroup
		{
			set
			{
				this.AutocompleteTextBox.ValidationGroup = value;
			}
			get
			{
				return this.AutocompleteTextBox.ValidationGroup;
			}
		}
#endregion
#region Hilfsmethoden
		/// <summary>
		/// holt für den eingegebenen Textwert den Datensatz aus der Tabelle
		/// sq	SqlQuery
		/// ft	filter_value
		/// </summary>
		public int GetIdentity(String sql, String filter_value)
		{
			// Blank or whitespace-only text yields 0 without running a query.
			if (filter_value.Trim().Length == 0) return 0;
			int i = 0;
			// Quotes are doubled before formatting, so O'Neil becomes O''Neil inside the
			// template's quoted literal.
			sql = String.Format(sql,filter_value.Replace("'","''"));
			// The company clause is appended to the end of the formatted text. The identity
			// template must therefore end in a condition that an "and" can extend, and its query
			// must include MAIN_PROJECT.
			if (CompanyId != "" && CompanyId != "0")
			{
				sql = sql + " and MAIN_PROJECT.fk_company_id=" + DB.ToInt32(CompanyId);
			}
			using (SqlDataReader dr = SQLHelper.GetSingleResult(sql))
			{
				// Only the first column of the first row is read; with no rows the result stays 0.
				if (dr.HasRows)
				{
					dr.Read();
					i = DB.ToInt32(dr[0]);
				}
				dr.Close();
			}
			return i;
		}


		/// <summary>
		/// holt für die eingegebene Identity den Datensatz aus der Tabelle
		/// sq	SqlQuery
		/// fi	filter_value
		/// </summary>
		public String GetValue(String sql, String filter_identity)
		{
			// Identities that convert to 0 return empty text without a query.
			if (DB.ToInt32(filter_identity) == 0) return String.Empty;
			String val = "";
			// The converted integer, not the raw string, is formatted into the template.
			sql = String.Format(sql, DB.ToInt32(filter_identity));
			using (SqlDataReader dr = SQLHelper.GetSingleResult(sql))
			{
				if (dr.HasRows)
				{
					dr.Read();
					val = DB.ToString(dr[0]);
				}
			}
			return val;
		}

		#endregion

		/// <summary>
		/// Recomputes the identity from the current text box text, replacing the marker written by
		/// the client script, then notifies listeners. Text that matches no row stores "0".
		/// </summary>
		protected void HiddenIdentity_ValueChanged(object sender, EventArgs e)
		{
			if (CompanyId != "" && CompanyId != "0")
			{
				HiddenIdentity.Value = GetIdentity(GetIdentitySQL, AutocompleteTextBox.Text).ToString();
			}
			else
			{
				HiddenIdentity.Value = GetIdentity(GetIdentitySQL, AutocompleteTextBox.Text).ToString();
			}
				this.TextChanged(this, this.HiddenIdentity.Value);
		}
	}
}
