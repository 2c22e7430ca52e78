/*
 * Lists the people or companies related to a contact, chosen by the contact's type, and lets each
 * row copy a name and address block to the clipboard through a client-side script call. Page_Load
 * loads the contact and binds the grid only on the first request. RowDataBound reads the same
 * loaded contact, so it depends on that binding. Selecting a row reloads the page for the related
 * contact.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using Renmenex.Labelling;
using Renmenex.ContentUpdate;
using Renmenex.Utility;


using Renmenex.Contact;
using Image = System.Web.UI.WebControls.Image;

public partial class infocontrols_RelationInfo : System.Web.UI.UserControl
{
    protected Renmenex.Labelling.Labelling CULabelling;
    protected Renmenex.Contact.Contact Contact;
    protected Renmenex.Contact.Address Address;
    protected System.Data.DataSet RelationDataSet;
    private int MaskLanguage;

    /// <summary>
    /// Alternate text for each row's copy icon, read from the labels once per first request.
    /// </summary>
    protected string CopyToClipBoard;

    #region Eventhandler

    protected void Page_Load(object sender, EventArgs e)
    {
        MaskLanguage = 0;
        try
        {
            // If reading the UI language throws, the language stays 0.
            MaskLanguage = Renmenex.ContentUpdate.Identity.UILanguageId;
        }
        catch
        { }
        
        CULabelling = new Renmenex.Labelling.Labelling(MaskLanguage);

        if (!IsPostBack)
        {
            Address = new Renmenex.Contact.Address();
            Contact = new Renmenex.Contact.Contact();
            Contact.Load(this.Page.Request.QueryString["ContactID"]);
            
           
            TitleLink.InnerText = CULabelling.getString("RelationLabel");
            TitleLink.Attributes.Add("href", "../address.aspx?contactid=" + Contact.ContactID);

            CopyToClipBoard = CULabelling.getString("ClipBoardCopyLabel");
            // Type "1" binds the Employers list through BoundCompany; any other type binds
            // Employees through BoundContact.
            if (Contact.ContactTypeID == "1")
            {
                BoundCompany();
                
                RelationGrid.Columns[0].HeaderText = CULabelling.getString("EmployeesLabel"); 
                RelationGrid.Columns[1].HeaderText = "";
            }
            else
            {
                  BoundContact();
                
                RelationGrid.Columns[0].HeaderText = CULabelling.getString("EmployerLabel");
                RelationGrid.Columns[1].HeaderText = "";
            }
                

           
        }

    }

    #endregion

    #region Methods

    /// <summary>
    /// Bindet die Beziehungen des Kontakts an das Grid.
    /// </summary>
    private void BoundCompany()
    {
       
        RelationGrid.DataSource = Contact.Employers;
        // The ContactID key is what RelationGrid_SelectedIndexChanged reads as SelectedValue.
        RelationGrid.DataKeyNames = new string[] { "ContactID" };
        RelationGrid.DataBind();
    }

    private void BoundContact()
    {
        RelationGrid.DataSource = Contact.Employees;
        RelationGrid.DataKeyNames = new string[] { "ContactID" };
        RelationGrid.DataBind();
    }

    protected void RelationGrid_RowDataBound(Object sender, GridViewRowEventArgs e)
    {
        string CopyString;

        int index = e.Row.RowIndex;
        if (e.Row.DataItemIndex > -1)
        {
            //Copy-Button
            Image Copy = (Image)e.Row.Cells[1].FindControl("CopyRelationImage");

            // For type "1", the block combines each employer's company and address with this
            // contact's own name. Otherwise it combines this contact's company and address with
            // each employee's name.
            if (Contact.ContactTypeID == "1")
            {
                CopyString = Contact.Employers[index].Company;
                // Parts are joined with the marker "#n" rather than a real line break, so the text
                // fits in one script argument.
                CopyString += "#n" + Contact.Salutation + " " + Contact.Title + " " + Contact.FirstName + " " + Contact.SurName;
                CopyString += "#n" + Contact.Employers[index].Address1;
                CopyString += "#n" + Contact.Employers[index].PostalCode + " " + Contact.Employers[index].City;


                Copy.AlternateText = CopyToClipBoard;
                // Apostrophes are replaced so they cannot close the single-quoted script argument.
                CopyString = CopyString.Replace("'", ";apos;");
                Copy.Attributes.Add("onclick", "javascript:CopyToClipboard('" + CopyString + "');");

                ///Spalten "Betriff" wird belegt.
                e.Row.Cells[0].Text = HttpUtility.HtmlEncode(Contact.Employers[index].Company) + "<br/>" + HttpUtility.HtmlEncode(Contact.Employers[index].Address1);
            }
            else
            {

                string Contactperson = Contact.Employees[index].Salutation + " " + Contact.Employees[index].Title + " " + Contact.Employees[index].FirstName + " " + Contact.Employees[index].SurName;

                CopyString = Contact.Company;
                CopyString += "#n" + Contactperson;
                CopyString += "#n" + Contact.Address1;
                CopyString += "#n" + Contact.PostalCode + " " + Contact.City;


                Copy.AlternateText = CopyToClipBoard;
                CopyString = CopyString.Replace("'", ";apos;");
                Copy.Attributes.Add("onclick", "javascript:CopyToClipboard('" + CopyString + "');");

                ///Spalten "Betriff" wird belegt.
                e.Row.Cells[0].Text = HttpUtility.HtmlEncode(Contactperson);
            }
        }
    }

    protected void RelationGrid_SelectedIndexChanged(object sender, EventArgs e)
    {
        // Reloads the current page for the chosen contact and carries over the page_ID query
        // value.
        Response.Redirect(Request.Url.AbsolutePath + "?ContactID=" +
            RelationGrid.SelectedValue.ToString() +
            "&page_ID=" + Request.QueryString["page_ID"]);
    }

    #endregion
}
