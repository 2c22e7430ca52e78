/*
 * Lists a customer's projects with their expenses in a grid and shows the customer's expense total
 * below it. Setting KundenId binds the short list and fills the total; an unset, empty or "0" id
 * unbinds the grid and hides the control. The toggle button switches between the short and the
 * full list and keeps the current mode in its CommandArgument.
 */
using System;

namespace Renmenex.Reporting.UI.tool.Reporting.controls
{
	/// <summary>
	/// Summary description for SpesenProProjekt.
	/// </summary>
	public partial class SpesenProProjekt : System.Web.UI.UserControl
	{
        #region Properties
        public string KundenId
        {
            set
            {
                ViewState["KundenId"] = value;
                InitGrid(true);
                InitTotal();
            }
            get
            {
                // A missing value reads as "0", which InitGrid treats as no customer.
                if (ViewState["KundenId"] == null)
                    return "0";
                else
                    return ViewState["KundenId"].ToString();
            }
        }
        #endregion

        #region Page event handler methods
        protected void Page_Load(object sender, System.EventArgs e)
		{
            try
            {
                this.MaskLanguage = Renmenex.ContentUpdate.Identity.UILanguageId;
            }
            catch 
            {
            }

            this.CULabelling = new Renmenex.Labelling.Labelling(this.MaskLanguage);

            if (!IsPostBack)
			{
                this.Labelling();
			}
		}

        #endregion

        #region Data fill methods

		/// <summary>
		/// Called from this.KundenId set and toggleButton_Click, data display gets refreshed
		/// </summary>
		private void InitGrid(bool shortlist)
		{
			if (KundenId != null && KundenId != "" && KundenId != "0")
			{
				System.Data.DataSet ds = company.GetProjectsAndExpenses(KundenId,shortlist);
				SpesenGridView.DataSource = ds;
				SpesenGridView.DataBind();

                // Visibility follows the data, so the control only appears once a customer is set.
                this.Visible = true;
			}
			else
			{
				SpesenGridView.DataSource = null;
				SpesenGridView.DataBind();

                this.Visible = false;
			}
		}

		/// <summary>
		/// Called from this.KundenId set, result gets appended to the data display
		/// </summary>
		private void InitTotal()
		{
			double total = company.GetExpenseTotal(KundenId);

			// Formatted with thousands grouping and two decimals, e.g. 1234.5 becomes "1,234.50"
			// under a culture with those separators.
			col2.InnerText = total.ToString("###,##0.00");
		}
        #endregion
        private void Labelling()
        {
            this.col1.InnerText = this.CULabelling.getString("TotalLabel");
            this.toggleButton.Text = this.CULabelling.getString("AlleProjekteDesKundenZeigenLabel");
            this.SpesenGridView.Columns[0].HeaderText = this.CULabelling.getString("ProjectLabel");
            this.SpesenGridView.Columns[1].HeaderText = this.CULabelling.getString("TotalNichtVerrechnetLabel");
        }
        #region Buttons
        protected void toggleButton_Click(object sender, System.EventArgs e)
		{
			// "extend" means the short list is shown, so the click switches to the full list; any
			// other value, including none, switches back to the short list.
			if(toggleButton.CommandArgument == "extend")
			{
				toggleButton.CommandArgument = "reduce";
				toggleButton.Text = this.CULabelling.getString("ZuletztVerwendeteProjekteZeigenLabel");
				InitGrid(false);
			}
			else
			{
				toggleButton.Text = this.CULabelling.getString("AlleProjekteDesKundenZeigenLabel");
				toggleButton.CommandArgument = "extend";
				InitGrid(true);
			}
		}
        #endregion
    }
}
