/*
 * A user control that searches contacts by name, address, phone, e-mail or username and lets the
 * user pick one result from a grid. There are two search paths. search() copies every text box
 * into ContactToSearch and calls Search, while the magnifier buttons run SearchByField, which
 * picks one column and one value and calls SearchField. Both paths store the DataSet in ViewState
 * through DSSearch and call showResultsInGrid. SearchButtonIdUsed remembers which path ran, so
 * paging reruns that same path. Clicking a grid row posts back "Select$n", and the control then
 * raises ContactChosen with the id read from the row's first cell.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Data;

using Renmenex.ContentUpdate;


namespace Renmenex.Contact.UI.Address.controls
{
    public partial class SearchAddressForMutation : System.Web.UI.UserControl
    {
        
        /// <summary>
        /// Set by SearchByField during the current request only, because it is not kept in
        /// ViewState. PeopleGrid_PreRender shows the username column only when this equals
        /// "username", so after a button search or a plain load that column is hidden.
        /// </summary>
        protected string searchField = "";
        protected Labelling LocRM;
        protected Renmenex.Labelling.Labelling CULabelling;
        /// <summary>
        /// Stays null when the Identity lookup in Page_Load throws, and MaskLanguage then falls
        /// back to language 0.
        /// </summary>
        private int? _maskLanguage;
        private Renmenex.Contact.Contact _contactToSearch;

        #region Properties

        private int MaskLanguage
        {
            get
            {
                return _maskLanguage.GetValueOrDefault(0);
            }
        }


        /// <summary>
        /// speichert die Suchwerte um die Suche zurückzusetzen</summary>
        public IOldAddressData originalSearchValues
        {
            get
            {
                return ViewState["originalSearchValues"] as IOldAddressData;
            }
            set
            {
                ViewState["originalSearchValues"] = value;
            }
        }

        public string usernameFromContact
        {
            get
            {
                return ViewState["usernameFromContact"] as string;
            }
            set
            {
                ViewState["usernameFromContact"] = value;
            }
        }

        /// <summary>searchResult</summary>
        public System.Data.DataSet DSSearch
        {
            get
            {
                return ViewState["DSSearchForMutation"] as System.Data.DataSet;
            }
            set
            {
                ViewState["DSSearchForMutation"] = value;
            }
        }

        /// <returns>the contacts found in the search or null</returns>
        public System.Data.DataRowCollection FoundRowsFromDSSearch
        {
            get
            {
                // Returns null when no search has run yet. Only the first table of the DataSet is
                // used.
                if (DSSearch == null)
                    return null;
                if (DSSearch.Tables.Count < 1)
                    return null;
                return DSSearch.Tables[0].Rows;

            }
        }

        public string SearchButtonIdUsed
        {
            get
            {
                // Holds either "button" for the full search or the ID of the clicked magnifier
                // button. PeopleGrid_PageIndexChanging reads it to repeat the same kind of search.
                return ViewState["SearchType"] as string;
            }
            set
            {
                ViewState["SearchType"] = value;
            }
        }

        public Renmenex.Contact.Contact ContactToSearch
        {
            get
            {
                // Created once per request instance, and search() overwrites all eight search
                // fields each time.
                if (_contactToSearch == null)
                {
                    _contactToSearch = new Renmenex.Contact.Contact();
                }

                return _contactToSearch;
            }
        }
        #endregion Properties

        protected override void OnInit(EventArgs e)
        {
            // Click handlers are attached during Init, before the postback events for the image
            // buttons are raised.
            InitializeComponent();
            base.OnInit(e);
        }

        
        private void InitializeComponent()
        {

            imbSurname.Click += new ImageClickEventHandler(imgSearch);
            imbFirstname.Click += new ImageClickEventHandler(imgSearch);
            imbUsername.Click += new ImageClickEventHandler(imgSearch);
            imbStreet.Click += new ImageClickEventHandler(imgSearch);
            imbPostalcode.Click += new ImageClickEventHandler(imgSearch);
            imbCity.Click += new ImageClickEventHandler(imgSearch);
            imbEmail.Click += new ImageClickEventHandler(imgSearch);
            imbPhone.Click += new ImageClickEventHandler(imgSearch);
        }


        protected void Page_Load(object sender, EventArgs e)
        {
            try
            {
                // If Identity.UILanguageId throws, the exception is swallowed and the labels below
                // use language 0.
                _maskLanguage = Renmenex.ContentUpdate.Identity.UILanguageId;
            }
            catch { }

            CULabelling = new Renmenex.Labelling.Labelling(MaskLanguage);
            LocRM = new Labelling(MaskLanguage.ToString());

            DoLabels();

            if (!IsPostBack)
            {
                lblMsgInfo.Text = "";
            }
        }

        protected void DoLabels()
        {
            SearchAddressForMutation_TitleLabel.InnerHtml = CULabelling.getString("SearchLabel");
            btnSearch.Text = CULabelling.getString("SearchAgain");

            SearchTitleLabel.InnerHtml = CULabelling.getString("SearchLabel");
            SearchCancelButton.Text = CULabelling.getString("CancelButton");

            // Indexes 0 to 6 must follow the column order of PeopleGrid. Column 1 is the username
            // column that PeopleGrid_PreRender shows or hides.
            PeopleGrid.Columns[0].HeaderText = CULabelling.getString("ContactIDLabel");
            PeopleGrid.Columns[1].HeaderText = LocRM.GetString("Username");
            PeopleGrid.Columns[2].HeaderText = LocRM.GetString("SurName");
            PeopleGrid.Columns[3].HeaderText = LocRM.GetString("FirstName");
            PeopleGrid.Columns[4].HeaderText = LocRM.GetString("Company");
            PeopleGrid.Columns[5].HeaderText = LocRM.GetString("City");
            PeopleGrid.Columns[6].HeaderText = LocRM.GetString("EMail");

            PeopleLabel.Text = CULabelling.getString("NaturalPersonsLabel");

        }



        public event ContactChosenEventHandler ContactChosen;
        public delegate void ContactChosenEventHandler(object sender, ContactChosenEventArgs e);
        /// <summary>
        /// empfangen wird dieser Event vom übergeordneten Formular</summary>
        protected void OnContactChosen(ContactChosenEventArgs e)
        {
            if (ContactChosen != null)
                ContactChosen(this, e);
        }
        
        /// <summary>
        /// Handles manual searches triggered by the search button</summary>
        protected void btnSearch_Click(object sender, EventArgs e)
        {
            SearchButtonIdUsed = "button";
            search();
        }
        //------------------ Search --------------------
        protected void search()
        {

            // An empty text box becomes null rather than an empty string. The same rule applies to
            // each field below.
            ContactToSearch.Username = string.IsNullOrEmpty(tbUsername.Text)
                ? null
                : tbUsername.Text;
            ContactToSearch.SurName = string.IsNullOrEmpty(tbSurname.Text)
                ? null
                : tbSurname.Text;
            ContactToSearch.FirstName = string.IsNullOrEmpty(tbFirstname.Text)
                ? null
                : tbFirstname.Text;
            ContactToSearch.Address1 = string.IsNullOrEmpty(tbStreet.Text)
                ? null
                : tbStreet.Text;
            ContactToSearch.PostalCode = string.IsNullOrEmpty(tbPostalcode.Text)
                ? null
                : tbPostalcode.Text;
            ContactToSearch.City = string.IsNullOrEmpty(tbCity.Text)
                ? null
                : tbCity.Text;
            ContactToSearch.Phone = string.IsNullOrEmpty(tbPhone.Text)
                ? null
                : tbPhone.Text;
            ContactToSearch.Email = string.IsNullOrEmpty(tbEmail.Text)
                ? null
                : tbEmail.Text;

            // The result goes to ViewState, so paging, Render and later postbacks can reach it
            // without searching again.
            DSSearch = ContactToSearch.Search();

            showResultsInGrid();
        }


        /// <summary>
        /// shows the search result in the grid</summary>
        protected void showResultsInGrid()
        {
            
            // If rows were found, the grid is bound and the count is shown, for example 3 rows
            // gives "3 " followed by the messageSearch text. If not, the panel is hidden and a
            // hint to use the magnifier is shown.
            if (FoundRowsFromDSSearch.Count > 0)
            {
                PeopleGrid.DataKeyNames = new[] { "contact_id" };
                PeopleGrid.DataSource = DSSearch;
                PeopleGrid.DataBind();
                SearchPanel.Visible = true;
                lblMsgInfo.Text = FoundRowsFromDSSearch.Count + " " + LocRM.GetString("messageSearch");
            }
            else
            {
                SearchPanel.Visible = false;
                lblMsgInfo.Text = CULabelling.getString("SearchNothingFoundForCombinationUseMagnifier");
            }
        }


        /// <summary>
        /// Select-Button on searchresult grid</summary>
        protected void PeopleGrid_RowDataBound(object sender, GridViewRowEventArgs e)
        {
            // Header and footer rows have DataItemIndex -1. Each data row gets an onclick that
            // posts back "Select$<RowIndex>", which the GridView handles as a select command and
            // turns into SelectedIndexChanging.
            if (e.Row.DataItemIndex > -1)
            {
                e.Row.Attributes.Add("onclick", Page.ClientScript.GetPostBackEventReference(PeopleGrid, "Select$" + e.Row.RowIndex.ToString()));
            }
        }

        protected override void Render(HtmlTextWriter writer)
        {
            // Registers "Select$0" up to "Select$count-1" for event validation, so the row-click
            // postbacks built in RowDataBound are accepted. Using the total row count covers every
            // row index that a page can hold.
            if (FoundRowsFromDSSearch != null)
            {
                for (int i = 0, count = FoundRowsFromDSSearch.Count; i < count; i++)
                {
                    Page.ClientScript.RegisterForEventValidation(PeopleGrid.UniqueID, "Select$" + i);
                }
            }

            base.Render(writer);
        }

        protected void PeopleGrid_PreRender(object sender, EventArgs e)
        {
            if (searchField == "username")
            {
                PeopleGrid.Columns[1].Visible = true;
            }
            else 
            {
                PeopleGrid.Columns[1].Visible = false; 
            }
        }

        /// <summary>
        /// SelectedIndexChanging stuff</summary>
        protected void PeopleGrid_SelectedIndexChanging(object sender, GridViewSelectEventArgs e)
        {
            // Reads the first cell, which is the contact id column. Text "1234" gives ContactId
            // 1234, while empty or non-numeric text gives null.
            DataControlFieldCell cell = (DataControlFieldCell)PeopleGrid.Rows[e.NewSelectedIndex].Controls[0];

            int? i = null;
            int z = 0;
            if (int.TryParse(cell.Text, out z))
            {
                i = z;
            }

            // The result panel is hidden before the parent form is notified.
            SearchPanel.Visible = false;
            OnContactChosen(new ContactChosenEventArgs(i));
        }

        protected void PeopleGrid_PageIndexChanging(object sender, GridViewPageEventArgs e)
        {
            // The new page index is set, and then the data is fetched and bound again by the same
            // path as before. When no magnifier search or button search has run,
            // SearchButtonIdUsed is null and SearchByField falls into its default branch.
            PeopleGrid.PageIndex = e.NewPageIndex;

            if (SearchButtonIdUsed != "button")
            {
                SearchByField();
            }
            else 
            {
                search();
            }
        }

        protected void SearchCancelButton_Click(object sender, EventArgs e)
        {
            SearchPanel.Visible = false;
        }

        /// <summary>
        /// belegt die Suchfelder und startet die Suche
        /// </summary>
        public void SetFieldsToOriginalSearchValues(IOldAddressData originalData, string username)
        {
            // Both values are kept in ViewState, so MapOriginalData can refill the boxes on a
            // later postback.
            originalSearchValues = originalData;
            usernameFromContact = username;
            MapOriginalData();
        }


        public void MapOriginalData()
        {
            // The username box is always overwritten, even with null. The other boxes change only
            // when original data exists. A full search then runs immediately with the refilled
            // values.
            tbUsername.Text = usernameFromContact;
            if (originalSearchValues != null)
            {
                tbSurname.Text = originalSearchValues.surname;
                tbFirstname.Text = originalSearchValues.firstname;
                tbStreet.Text = originalSearchValues.address_1;
                tbPostalcode.Text = originalSearchValues.postalcode;
                tbCity.Text = originalSearchValues.city;
                tbPhone.Text = originalSearchValues.phone;                
                tbEmail.Text = originalSearchValues.email;
            }
            lblMsgInfo.Text = "";
            

            search();
        }

        

        #region magnifierbutton functionality


        private void imgSearch(object sender, ImageClickEventArgs e)
        {
            // The clicked button's ID decides the field in SearchByField and is remembered for
            // paging.
            SearchButtonIdUsed = (sender as Control).ID;
            SearchByField();
        }

        private string replace(string value, bool search)
        {
            // Apostrophes become backticks, and when search is true, * becomes %. For example,
            // "O'Br*" becomes "O`Br%".
            value = value.Replace("'", "`");
            if (search)
            {
                value = value.Replace("*", "%");
            }

            return value;
        }


        private void SearchByField()
        {
            string searchvalue = "";

            // Each magnifier button searches only its own field.
            switch (SearchButtonIdUsed)
            {
                case "imbSurname":
                    searchField = "surname";
                    searchvalue = replace(tbSurname.Text, true);
                    break;
                case "imbFirstname":
                    searchField = "firstname";
                    searchvalue = replace(tbFirstname.Text, true);
                    break;
                case "imbStreet":
                    searchField = "address_1";
                    searchvalue = replace(tbStreet.Text, true);
                    break;
                case "imbPostalcode":
                    searchField = "postalcode";
                    searchvalue = replace(tbPostalcode.Text, true);
                    break;
                case "imbCity":
                    searchField = "city";
                    searchvalue = replace(tbCity.Text, true);
                    break;
                case "imbEmail":
                    searchField = "email";
                    searchvalue = replace(tbEmail.Text, true);
                    break;
                case "imbPhone":
                    // Both sides drop spaces and "+": the column expression does this to the
                    // stored phone and the typed value is stripped the same way. So "+41 44 123"
                    // is compared as "4144123". Apostrophes in the phone become spaces rather than
                    // backticks.
                    searchField = "REPLACE(REPLACE(phone,' ',''),'+','')";
                    searchvalue = tbPhone.Text.Replace("+", "").Replace(" ", "").Replace("'", " ");
                    break;
                case "imbUsername":
                    searchField = "username";
                    searchvalue = replace(tbUsername.Text, true);
                    break;
                default:

                    // Used for "button" or no value at all. It tries surname, e-mail, first name,
                    // street and city in that order and takes the first non-empty one. Postal
                    // code, phone and username are never chosen here.
                    if (tbSurname.Text != "")
                    {
                        searchField = "surname";
                        searchvalue = replace(tbSurname.Text, true);
                    }
                    else if (tbEmail.Text != "")
                    {
                        searchField = "email";
                        searchvalue = replace(tbEmail.Text, true);
                    }
                    else if (tbFirstname.Text != "")
                    {
                        searchField = "firstname";
                        searchvalue = replace(tbFirstname.Text, true);
                    }
                    else if (tbStreet.Text != "")
                    {
                        searchField = "address_1";
                        searchvalue = replace(tbStreet.Text, true);
                    }
                    else if (tbCity.Text != "")
                    {
                        searchField = "city";
                        searchvalue = replace(tbCity.Text, true);
                    }
                    break;
            }

            // When every relevant box is empty, no search runs and DSSearch and the grid keep
            // their previous contents.
            if (searchvalue != "")
            {
                DSSearch = ContactToSearch.SearchField(searchField, searchvalue);

                showResultsInGrid();
            }
        }


        #endregion magnifierbutton functionality

        public class ContactChosenEventArgs : EventArgs
        {
            /// <summary>
            /// Null when the id cell of the chosen row was not an integer.
            /// </summary>
            public readonly int? ContactId;

            public ContactChosenEventArgs(int? chosenContactId)
            {
                ContactId = chosenContactId;
            }
        }
    }
}
