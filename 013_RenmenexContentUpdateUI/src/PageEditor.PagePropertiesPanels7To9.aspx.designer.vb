Option Strict On
Option Explicit On

Partial Public Class PageEditor
    Inherits System.Web.UI.Page

    '''<summary>
    '''PageCaptionlabel7-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents PageCaptionlabel7 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageCaptionBox7-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents PageCaptionBox7 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Filenamelabel7-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents Filenamelabel7 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''FilenameBox7-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents FilenameBox7 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''liDirectoryName7-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents liDirectoryName7 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DirectoryNamelabel7-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents DirectoryNamelabel7 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DirectoryNameBox7-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents DirectoryNameBox7 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''RenameErrorMessage7-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents RenameErrorMessage7 As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''liUrlRewrite7-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents liUrlRewrite7 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''UrlRewriteLabel7-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents UrlRewriteLabel7 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''UrlRewriteBox7-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents UrlRewriteBox7 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''PagePositionlabel7-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents PagePositionlabel7 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PagePositionBox7-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents PagePositionBox7 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''PageStatuslabel7-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents PageStatuslabel7 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageStatusDropDown7-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents PageStatusDropDown7 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''liPageStatus17-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents liPageStatus17 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageStatuslabel17-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents PageStatuslabel17 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageStatusDropDown17-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents PageStatusDropDown17 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Navigablelabel7-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents Navigablelabel7 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''NavigableCheckBox7-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents NavigableCheckBox7 As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''phWysiwygParsable7-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents phWysiwygParsable7 As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''liWysiwygParsable7-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents liWysiwygParsable7 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''WysiwygParsedlabel7-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents WysiwygParsedlabel7 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''WysiwygParsedCheckBox7-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents WysiwygParsedCheckBox7 As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''divPagePropertiesPanelRight7-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents divPagePropertiesPanelRight7 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblLanguagesTitle7-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents lblLanguagesTitle7 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''olLanguages7-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents olLanguages7 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblLanguagesInfo7-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents lblLanguagesInfo7 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''PagePropertiesPanel8-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents PagePropertiesPanel8 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''propertiesTitle8-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents propertiesTitle8 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageCaptionlabel8-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents PageCaptionlabel8 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageCaptionBox8-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents PageCaptionBox8 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Filenamelabel8-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents Filenamelabel8 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''FilenameBox8-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents FilenameBox8 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''liDirectoryName8-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents liDirectoryName8 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DirectoryNamelabel8-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents DirectoryNamelabel8 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DirectoryNameBox8-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents DirectoryNameBox8 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''RenameErrorMessage8-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents RenameErrorMessage8 As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''liUrlRewrite8-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents liUrlRewrite8 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''UrlRewriteLabel8-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents UrlRewriteLabel8 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''UrlRewriteBox8-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents UrlRewriteBox8 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''PagePositionlabel8-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents PagePositionlabel8 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PagePositionBox8-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents PagePositionBox8 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''PageStatuslabel8-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents PageStatuslabel8 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageStatusDropDown8-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents PageStatusDropDown8 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''liPageStatus18-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents liPageStatus18 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageStatuslabel18-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents PageStatuslabel18 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageStatusDropDown18-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents PageStatusDropDown18 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Navigablelabel8-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents Navigablelabel8 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''NavigableCheckBox8-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents NavigableCheckBox8 As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''phWysiwygParsable8-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents phWysiwygParsable8 As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''liWysiwygParsable8-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents liWysiwygParsable8 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''WysiwygParsedlabel8-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents WysiwygParsedlabel8 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''WysiwygParsedCheckBox8-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents WysiwygParsedCheckBox8 As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''divPagePropertiesPanelRight8-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents divPagePropertiesPanelRight8 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblLanguagesTitle8-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents lblLanguagesTitle8 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''olLanguages8-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents olLanguages8 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblLanguagesInfo8-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents lblLanguagesInfo8 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''PagePropertiesPanel9-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents PagePropertiesPanel9 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''propertiesTitle9-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents propertiesTitle9 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageCaptionlabel9-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents PageCaptionlabel9 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageCaptionBox9-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents PageCaptionBox9 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Filenamelabel9-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents Filenamelabel9 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''FilenameBox9-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents FilenameBox9 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''liDirectoryName9-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents liDirectoryName9 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DirectoryNamelabel9-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents DirectoryNamelabel9 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DirectoryNameBox9-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents DirectoryNameBox9 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''RenameErrorMessage9-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents RenameErrorMessage9 As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''liUrlRewrite9-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents liUrlRewrite9 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''UrlRewriteLabel9-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents UrlRewriteLabel9 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''UrlRewriteBox9-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents UrlRewriteBox9 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''PagePositionlabel9-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldes in die Code-Designerdatei verschieben.
    '''</remarks>
    Protected WithEvents PagePositionlabel9 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

End Class
