namespace Renmenex.Shop.Admin.UI
{
    public partial class controls_ProductPoolAdmin
    {
        protected global::System.Web.UI.HtmlControls.HtmlInputHidden ProdIDTextBox;

        protected global::System.Web.UI.HtmlControls.HtmlInputHidden PoolIDTextBox;

        protected global::System.Web.UI.HtmlControls.HtmlGenericControl HeaderPart;

        protected global::System.Web.UI.HtmlControls.HtmlGenericControl ArtNrLabel;

        protected global::System.Web.UI.HtmlControls.HtmlGenericControl ArtNrTextLabel;

        protected global::System.Web.UI.HtmlControls.HtmlGenericControl ProductLabel;

        protected global::System.Web.UI.HtmlControls.HtmlGenericControl ProductTextLabel;

        protected global::System.Web.UI.WebControls.Label PoolLabel;

        protected global::System.Web.UI.WebControls.TextBox PoolTextBox;

        protected global::System.Web.UI.WebControls.ImageButton EditPoolButton;

        protected global::System.Web.UI.HtmlControls.HtmlGenericControl ProductsGridDiv;

        protected global::System.Web.UI.WebControls.GridView ProductsGrid;

        protected global::System.Web.UI.WebControls.Button AddButton;

        protected global::System.Web.UI.WebControls.Button RemoveButton;

        protected global::System.Web.UI.WebControls.Button NewPoolButton;

        protected global::System.Web.UI.HtmlControls.HtmlGenericControl SearchPoolPopUp;

        protected global::System.Web.UI.WebControls.Literal SearchTitleLiteral;

        protected global::System.Web.UI.WebControls.ImageButton SearchClose;

        protected global::System.Web.UI.WebControls.Label DescriptionSearchLabel;

        protected global::System.Web.UI.WebControls.TextBox DescriptionSearchTextBox;

        protected global::System.Web.UI.HtmlControls.HtmlGenericControl SearchPoolDiv;

        protected global::System.Web.UI.WebControls.GridView PoolGrid;

        protected global::System.Web.UI.WebControls.Button SearchDialogButton;

        protected global::System.Web.UI.WebControls.Button CancelSearchButton;

        protected global::System.Web.UI.HtmlControls.HtmlGenericControl CreatePoolPopUp;

        protected global::System.Web.UI.WebControls.Literal CreatePoolTitleLiteral;

        protected global::System.Web.UI.WebControls.ImageButton CreateClose;

        protected global::System.Web.UI.HtmlControls.HtmlGenericControl PoolNrLabel;

        protected global::System.Web.UI.HtmlControls.HtmlGenericControl PoolNrTextLabel;

        protected global::System.Web.UI.WebControls.Label CreateDescriptionLabel;

        protected global::System.Web.UI.WebControls.TextBox CreateDescriptionTextBox;

        protected global::System.Web.UI.WebControls.Button SavePoolButton;

        protected global::System.Web.UI.WebControls.Button CancelPoolButton;

        protected global::System.Web.UI.WebControls.Button DeletePoolButton;

        protected global::System.Web.UI.HtmlControls.HtmlGenericControl DeletePopUp;

        protected global::System.Web.UI.WebControls.Literal DeleteLiteral;

        protected global::System.Web.UI.WebControls.ImageButton DeleteClose;

        protected global::System.Web.UI.WebControls.Literal DeleteMessage;

        protected global::System.Web.UI.WebControls.Button DeleteOKButton;

        protected global::System.Web.UI.WebControls.Button DeleteCancelButton;
    }
}
