/*
 * Asks twice before removing selected FilialeType values from the addresses. The first screen
 * offers six type checkboxes and a delete button, which only reveals a final confirmation block.
 * The second delete press does the work. Page_Load labels the controls and hides that block only
 * on the first request, so later postbacks keep the texts and ticks from view state and the posted
 * form. The final handler unbinds each ticked type, removes the unbound types in one call, clears
 * the selected address in the session and redirects to Default.aspx with a status that page turns
 * into a message.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using MapSearch;
using Renmenex.Labelling;


namespace MapSearch
{
	/// <summary>
	/// The protected fields are matched by name to the server controls in the page markup, so
	/// renaming a field needs the same change there.
	/// </summary>
	public class ConfirmDelete : System.Web.UI.Page
	{
		#region Constructor
		// ------------------------------------------------------------------
        public ConfirmDelete()
        {
		}
		
        #endregion constructor

        #region Declaration
        // ------------------------------------------------------------------

        protected Renmenex.Labelling.Labelling CULabelling;
        protected System.Web.UI.HtmlControls.HtmlForm form1;
        protected System.Web.UI.WebControls.Label MapSearchTitleLabel;
        protected System.Web.UI.WebControls.Label LabelCategories;
        protected System.Web.UI.WebControls.CheckBox CheckBoxKat0;
        protected System.Web.UI.WebControls.CheckBox CheckBoxKat1;
        protected System.Web.UI.WebControls.CheckBox CheckBoxKat2;
        protected System.Web.UI.WebControls.CheckBox CheckBoxKat3;
        protected System.Web.UI.WebControls.CheckBox CheckBoxKat4;
        protected System.Web.UI.WebControls.CheckBox CheckBoxKat5;
        protected System.Web.UI.WebControls.Button ButtonDelete;
        protected System.Web.UI.WebControls.Button ButtonAbort;
        /// <summary>
        /// Its Visible flag decides which of the two steps the user sees: hidden for the choice of
        /// types, shown for the final confirmation.
        /// </summary>
        protected System.Web.UI.HtmlControls.HtmlGenericControl FinalConfirm;
        protected System.Web.UI.WebControls.Label LabelConfirmDelete;
        protected System.Web.UI.WebControls.Button ButtonDeleteFinal;
        protected System.Web.UI.WebControls.Button ButtonAbortFinal;

        #endregion declaration

        #region Variables
        // ------------------------------------------------------------------
        private Address address = new Address();

        #endregion Variables

        #region Events
        //-------------------------------------------------------------------
        protected void Page_Load(object sender, System.EventArgs e)
        {
            // Only the first GET labels the page and hides the block; on postbacks from the four
            // buttons the captions come back from view state.
            if (!IsPostBack)
            {
                FinalConfirm.Visible = false;

                Labelling();
            }
        }
        //-------------------------------------------------------------------
        private void Labelling()
        {
            CULabelling = new Renmenex.Labelling.Labelling(0);

            MapSearchTitleLabel.Text = CULabelling.getString("MapSearchTitleLabel");
            // Filialentypen
            Renmenex.ContentUpdate.Field CUCheckBoxes = new Renmenex.ContentUpdate.Field();
                // One Field instance is reused: each LoadByName replaces its content, so Value
                // must be read right after the matching load. MapSearchKat0 to MapSearchKat5
                // supply the captions of CheckBoxKat0 to CheckBoxKat5 in that order.
                CUCheckBoxes.LoadByName("MapSearchKat0");
                CheckBoxKat0.Text = CUCheckBoxes.Value;
                CUCheckBoxes.LoadByName("MapSearchKat1");
                CheckBoxKat1.Text = CUCheckBoxes.Value;
                CUCheckBoxes.LoadByName("MapSearchKat2");
                CheckBoxKat2.Text = CUCheckBoxes.Value;
                CUCheckBoxes.LoadByName("MapSearchKat3");
                CheckBoxKat3.Text = CUCheckBoxes.Value;
                CUCheckBoxes.LoadByName("MapSearchKat4");
                CheckBoxKat4.Text = CUCheckBoxes.Value;
                CUCheckBoxes.LoadByName("MapSearchKat5");
                CheckBoxKat5.Text = CUCheckBoxes.Value;

            ButtonDelete.Text = CULabelling.getString("MapSearchDeleteAllFinalButton");
            ButtonAbort.Text = CULabelling.getString("MapSearchAbbrechenButton");

            ButtonDeleteFinal.Text = CULabelling.getString("MapSearchDeleteAllFinalConfirmButton");
            // The final abort button reuses the caption key of the first abort button.
            ButtonAbortFinal.Text = CULabelling.getString("MapSearchAbbrechenButton");

            LabelCategories.Text = CULabelling.getString("MapSearchCategoryDeleteLabel");
            LabelConfirmDelete.Text= CULabelling.getString("MapSearchConfirmDeleteLabel");
        }
        //-------------------------------------------------------------------
        protected void ButtonAbort_Click(object sender, EventArgs e)
        {
            // Leaves without any change; Response.Redirect ends the current request here.
            Response.Redirect("Default.aspx");
        }
        //-------------------------------------------------------------------
        protected void ButtonDelete_Click(object sender, EventArgs e)
        {
            // Only reveals the confirmation block; nothing is deleted yet and the ticked boxes
            // stay as posted.
            FinalConfirm.Visible = true;
        }
        //-------------------------------------------------------------------
        protected void ButtonDeleteFinal_Click(object sender, EventArgs e)
        {
            // Each checkbox number maps to the type code string of the same digit. For example,
            // ticking Kat1 and Kat4 calls UnbindFilialeType with "1" and then "4". Unticked types
            // are left alone, and with no box ticked no type is unbound.
            if(CheckBoxKat0.Checked)
                address.UnbindFilialeType("0");
            if(CheckBoxKat1.Checked)
                address.UnbindFilialeType("1");
            if(CheckBoxKat2.Checked)
                address.UnbindFilialeType("2");
            if(CheckBoxKat3.Checked)
                address.UnbindFilialeType("3");
            if(CheckBoxKat4.Checked)
                address.UnbindFilialeType("4");
            if(CheckBoxKat5.Checked)
                address.UnbindFilialeType("5");

            // Runs once, after all unbind calls, so it sees every type unbound in this request.
            address.DeleteUnboundedTypes();

            // Clears the address ID that Default.aspx stores when a grid row is selected, so no
            // earlier selection carries over to the edit and delete handlers there.
            Session["addressID"] = "-1";

            // Default.aspx checks status=deleteAll on its first load and then shows its deletion
            // message.
            Response.Redirect("Default.aspx?status=deleteAll");
        }
        //-------------------------------------------------------------------
        protected void ButtonAbortFinal_Click(object sender, EventArgs e)
        {
            // Hides the block again but keeps the ticks, so the user can change them and press
            // delete once more.
            FinalConfirm.Visible = false;
        }
        //-------------------------------------------------------------------

        #endregion
	}
}
