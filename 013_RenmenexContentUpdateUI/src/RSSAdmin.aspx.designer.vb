Option Strict On
Option Explicit On


Partial Public Class RSSAdmin

    '''<summary>
    '''Form1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld-Deklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''TabLiteral-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld-Deklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents TabLiteral As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''FeedPropertiesLiteral-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld-Deklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents FeedPropertiesLiteral As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''CaptionLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld-Deklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents CaptionLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''CaptionTextBox-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld-Deklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents CaptionTextBox As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''LinkLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld-Deklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents LinkLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''LinkTextBox-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld-Deklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents LinkTextBox As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''DescriptionLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld-Deklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents DescriptionLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DescriptionTextBox-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld-Deklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents DescriptionTextBox As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''CopyrightLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld-Deklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents CopyrightLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''CopyrightTextBox-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld-Deklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents CopyrightTextBox As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''AuthorLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld-Deklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents AuthorLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''AuthorTextBox-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld-Deklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents AuthorTextBox As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ImageURLLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld-Deklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents ImageURLLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''ImageURLTextBox-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld-Deklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents ImageURLTextBox As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''FileNameLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld-Deklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents FileNameLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''FileNameTextBox-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld-Deklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents FileNameTextBox As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ItemPropertiesLiteral-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld-Deklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents ItemPropertiesLiteral As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ItemCategoryLiteral-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld-Deklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents ItemCategoryLiteral As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ItemCategoryLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld-Deklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents ItemCategoryLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''ItemCategoryDropDown-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld-Deklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents ItemCategoryDropDown As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ltrCategoryValueDropDown-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld-Deklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents ltrCategoryValueDropDown As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ItemTitleLiteral-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld-Deklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents ItemTitleLiteral As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ItemTitleLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld-Deklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents ItemTitleLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''ItemTitleDropDown-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld-Deklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents ItemTitleDropDown As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ItemDescriptionLiteral-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld-Deklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents ItemDescriptionLiteral As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ItemLinkLiteral-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld-Deklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents ItemLinkLiteral As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ItemLinkLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld-Deklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents ItemLinkLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''ItemLinkDropDown-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld-Deklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents ItemLinkDropDown As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ItemDateLiteral-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld-Deklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents ItemDateLiteral As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ItemDateLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld-Deklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents ItemDateLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''ItemDateDropDown-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld-Deklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents ItemDateDropDown As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ItemAuthorLiteral-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld-Deklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents ItemAuthorLiteral As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ItemAuthorLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld-Deklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents ItemAuthorLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''ItemAuthorDropDown-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld-Deklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents ItemAuthorDropDown As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ItemOutputCategoryLiteral-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld-Deklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents ItemOutputCategoryLiteral As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''SaveButton-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld-Deklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents SaveButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''PreviewSubmit-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld-Deklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents PreviewSubmit As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''ContainerInfo-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld-Deklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents ContainerInfo As Global.System.Web.UI.WebControls.Literal
End Class
