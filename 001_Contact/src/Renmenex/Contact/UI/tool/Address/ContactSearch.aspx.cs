/*
 * Searches contacts by the serial, licence or comment of their products. Page_Load sets the UI
 * language and labels every control. A search runs two separate searches, one for companies (type
 * "2") and one for persons (type "1"). Exactly one hit across both goes straight to Address.aspx;
 * otherwise both grids are bound, and picking a row redirects using that row's contactid key.
 */
using System;
/// prepare for usage of SQL

using System.Data;
using System.Web;

using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

/// for access to old renmenex-contacts namespace and controls
using Renmenex;
using Renmenex.Labelling;
using Renmenex.Contact;
using Renmenex.ContentUpdate;

namespace Renmenex.Contact.UI.tool.Address
{
    public partial class ContactSearch : System.Web.UI.Page
    {
        /// <summary>
        /// Two label sources are used: CULabelling for page texts and LocRM for the grid column
        /// headers.
        /// </summary>
        protected Renmenex.Labelling.Labelling CULabelling;
        protected Int32 MaskLanguage;
        protected Renmenex.Contact.Labelling LocRM;

        //  sets Labelling and big title
        protected void Page_Load(object sender, EventArgs e)
        {
            // If the UI language can't be read, MaskLanguage keeps its default of 0.
            try
            {
                MaskLanguage = Identity.UILanguageId;
            }
            catch { }

            CULabelling = new Renmenex.Labelling.Labelling(MaskLanguage);
            LocRM = new Renmenex.Contact.Labelling((MaskLanguage).ToString());
            Labelling();
        }

        //  preload labels in correct language, called within page_load
        private void Labelling()
        {
            SerialLabel.Text = CULabelling.getString("SerialLabel");
            LicenceLabel.Text = CULabelling.getString("LicenceLabel");
            CommentLabel.Text = CULabelling.getString("NoticeLabel");
            SearchButton.Text = CULabelling.getString("SearchButton");
            // The column indices are fixed, so adding or reordering columns in the grid markup
            // means changing these lines.
            CompaniesGrid.Columns[0].HeaderText = LocRM.GetString("Company");
            CompaniesGrid.Columns[1].HeaderText = LocRM.GetString("Address1");
            CompaniesGrid.Columns[2].HeaderText = LocRM.GetString("City");
            CompaniesGrid.Columns[3].HeaderText = LocRM.GetString("");
            PeopleGrid.Columns[0].HeaderText = LocRM.GetString("SurName");
            PeopleGrid.Columns[1].HeaderText = LocRM.GetString("FirstName");
            PeopleGrid.Columns[2].HeaderText = LocRM.GetString("City");
            PeopleGrid.Columns[3].HeaderText = LocRM.GetString("EMail");
            PeopleGrid.Columns[4].HeaderText = LocRM.GetString("");

            TitleLabel.InnerText = CULabelling.getString("ContactSearchTitleLabel");
            TabLiteral.Text = CULabelling.getString("ContactSearchLabel");
        }


        //  search for contact if items are set
        protected void SearchButton_Click(object sender, EventArgs e)
        {
            // A search needs at least one non-empty box; a box holding only spaces counts as
            // input.
            if ((SerialTextBox.Text == "") && (LicenceTextBox.Text == "") && (CommentTextBox.Text == ""))
            {
                //  in case we have an empty input, pop-up an error
                ErrorLabel.Text = CULabelling.getString("SearchErrorMessage");
            }
            else
            {
                // delete label
                ErrorLabel.Text = "";
                // get a new Contact which searches actual properties on people with Products LIKE specified text
                Contacts contactCompany = new Contacts();
                // Both searches get the same criteria; only ContactType differs.
                contactCompany.Serial = SerialTextBox.Text;
                contactCompany.Licence = LicenceTextBox.Text;
                contactCompany.Comment = CommentTextBox.Text;
                contactCompany.ContactType = "2";
                Contacts contactPerson = new Contacts();
                contactPerson.Serial = SerialTextBox.Text;
                contactPerson.Licence = LicenceTextBox.Text;
                contactPerson.Comment = CommentTextBox.Text;
                contactPerson.ContactType = "1";
                // get the items matching the specifics
                contactCompany.SearchForProduct();
                contactPerson.SearchForProduct();
                //  if there is just one person with that properties we can go to that address

                if (contactCompany.Count + contactPerson.Count == 1)
                {
                    Contact Current;
                    // With exactly one hit, it is taken from whichever list holds it; for example,
                    // 0 companies and 1 person picks contactPerson[0].
                    if (contactCompany.Count == 1)
                    {
                        Current = contactCompany[0];
                    }
                    else
                    {
                        Current = contactPerson[0];
                    }
                    // Response.Redirect ends the response, so the grids are not bound in this
                    // case.
                    Response.Redirect("Address.aspx?contactid=" + Current.ContactID);
                }
                else
                {
                    // show results in datagrid
                    CompaniesGrid.DataSource = contactCompany;
                    // Setting DataKeyNames to "contactid" is what makes SelectedValue in the
                    // selection handlers return the contact id.
                    CompaniesGrid.DataKeyNames = new string[] { "contactid" };
                    CompaniesGrid.DataBind();
                    PeopleGrid.DataSource = contactPerson;
                    PeopleGrid.DataKeyNames = new string[] { "contactid" };
                    PeopleGrid.DataBind();
                }
            }
        }

        protected void CompaniesGrid_SelectedIndexChanged(object sender, EventArgs e)
        {
            // SelectedValue is the contactid key of the chosen row, set when the grid was bound.
            Response.Redirect("Address.aspx?contactid=" + CompaniesGrid.SelectedValue);
        }

        protected void PeopleGrid_SelectedIndexChanged(object sender, EventArgs e)
        {
            Response.Redirect("Address.aspx?contactid=" + PeopleGrid.SelectedValue);
        }
    }
}
