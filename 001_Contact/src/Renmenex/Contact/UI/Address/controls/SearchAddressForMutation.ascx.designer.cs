namespace Renmenex.Contact.UI.Address.controls
{
    public partial class SearchAddressForMutation
    {
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl divSearchAddressForMutation;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl SearchAddressForMutation_TitleLabel;
        protected global::System.Web.UI.WebControls.Label laUsername;
        protected global::System.Web.UI.WebControls.TextBox tbUsername;
        protected global::System.Web.UI.WebControls.ImageButton imbUsername;
        protected global::System.Web.UI.WebControls.Label laSurname;
        protected global::System.Web.UI.WebControls.TextBox tbSurname;
        protected global::System.Web.UI.WebControls.ImageButton imbSurname;
        protected global::System.Web.UI.WebControls.Label laFirstname;
        protected global::System.Web.UI.WebControls.TextBox tbFirstname;
        protected global::System.Web.UI.WebControls.ImageButton imbFirstname;
        protected global::System.Web.UI.WebControls.Label laStreet;
        protected global::System.Web.UI.WebControls.TextBox tbStreet;
        protected global::System.Web.UI.WebControls.ImageButton imbStreet;
        protected global::System.Web.UI.WebControls.Label laPostalcode;
        protected global::System.Web.UI.WebControls.TextBox tbPostalcode;
        protected global::System.Web.UI.WebControls.ImageButton imbPostalcode;
        protected global::System.Web.UI.WebControls.Label laCity;
        protected global::System.Web.UI.WebControls.TextBox tbCity;
        protected global::System.Web.UI.WebControls.ImageButton imbCity;
        protected global::System.Web.UI.WebControls.Label laPhone;
        protected global::System.Web.UI.WebControls.TextBox tbPhone;
        protected global::System.Web.UI.WebControls.ImageButton imbPhone;
        protected global::System.Web.UI.WebControls.Label laEmail;
        protected global::System.Web.UI.WebControls.TextBox tbEmail;
        protected global::System.Web.UI.WebControls.ImageButton imbEmail;
        protected global::System.Web.UI.WebControls.Button btnSearch;
        protected global::System.Web.UI.WebControls.Label lblMsgInfo;
        protected global::System.Web.UI.WebControls.Label lblMsgText;
        protected global::System.Web.UI.WebControls.Panel SearchPanel;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl SearchTitleLabel;
        protected global::System.Web.UI.WebControls.ImageButton SearchCloseImageButton;
        protected global::System.Web.UI.WebControls.Label PeopleLabel;
        protected global::System.Web.UI.WebControls.GridView PeopleGrid;
        protected global::System.Web.UI.WebControls.Button SearchCancelButton;
    }
}
