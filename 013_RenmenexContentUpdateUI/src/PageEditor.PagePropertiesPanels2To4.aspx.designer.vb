Option Strict On
Option Explicit On

Partial Public Class PageEditor
    Inherits Global.System.Web.UI.Page

    '''<summary>
    '''DirectoryNameBox2 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents DirectoryNameBox2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''RenameErrorMessage2 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents RenameErrorMessage2 As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''liUrlRewrite2 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents liUrlRewrite2 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''UrlRewriteLabel2 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents UrlRewriteLabel2 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''UrlRewriteBox2 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents UrlRewriteBox2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''PagePositionlabel2 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents PagePositionlabel2 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PagePositionBox2 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents PagePositionBox2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''PageStatuslabel2 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents PageStatuslabel2 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageStatusDropDown2 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents PageStatusDropDown2 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''liPageStatus12 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents liPageStatus12 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageStatuslabel12 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents PageStatuslabel12 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageStatusDropDown12 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents PageStatusDropDown12 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Navigablelabel2 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents Navigablelabel2 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''NavigableCheckBox2 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents NavigableCheckBox2 As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''phWysiwygParsable2 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents phWysiwygParsable2 As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''liWysiwygParsable2 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents liWysiwygParsable2 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''WysiwygParsedlabel2 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents WysiwygParsedlabel2 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''WysiwygParsedCheckBox2 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents WysiwygParsedCheckBox2 As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''divPagePropertiesPanelRight2 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents divPagePropertiesPanelRight2 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblLanguagesTitle2 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents lblLanguagesTitle2 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''olLanguages2 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents olLanguages2 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblLanguagesInfo2 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents lblLanguagesInfo2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''PagePropertiesPanel3 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents PagePropertiesPanel3 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''propertiesTitle3 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents propertiesTitle3 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageCaptionlabel3 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents PageCaptionlabel3 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageCaptionBox3 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents PageCaptionBox3 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Filenamelabel3 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents Filenamelabel3 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''FilenameBox3 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents FilenameBox3 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''liDirectoryName3 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents liDirectoryName3 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DirectoryNamelabel3 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents DirectoryNamelabel3 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DirectoryNameBox3 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents DirectoryNameBox3 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''RenameErrorMessage3 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents RenameErrorMessage3 As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''liUrlRewrite3 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents liUrlRewrite3 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''UrlRewriteLabel3 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents UrlRewriteLabel3 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''UrlRewriteBox3 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents UrlRewriteBox3 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''PagePositionlabel3 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents PagePositionlabel3 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PagePositionBox3 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents PagePositionBox3 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''PageStatuslabel3 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents PageStatuslabel3 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageStatusDropDown3 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents PageStatusDropDown3 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''liPageStatus13 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents liPageStatus13 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageStatuslabel13 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents PageStatuslabel13 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageStatusDropDown13 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents PageStatusDropDown13 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Navigablelabel3 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents Navigablelabel3 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''NavigableCheckBox3 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents NavigableCheckBox3 As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''phWysiwygParsable3 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents phWysiwygParsable3 As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''liWysiwygParsable3 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents liWysiwygParsable3 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''WysiwygParsedlabel3 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents WysiwygParsedlabel3 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''WysiwygParsedCheckBox3 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents WysiwygParsedCheckBox3 As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''divPagePropertiesPanelRight3 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents divPagePropertiesPanelRight3 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblLanguagesTitle3 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents lblLanguagesTitle3 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''olLanguages3 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents olLanguages3 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblLanguagesInfo3 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents lblLanguagesInfo3 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''PagePropertiesPanel4 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents PagePropertiesPanel4 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''propertiesTitle4 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents propertiesTitle4 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageCaptionlabel4 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents PageCaptionlabel4 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageCaptionBox4 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents PageCaptionBox4 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Filenamelabel4 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents Filenamelabel4 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''FilenameBox4 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents FilenameBox4 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''liDirectoryName4 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents liDirectoryName4 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DirectoryNamelabel4 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents DirectoryNamelabel4 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DirectoryNameBox4 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents DirectoryNameBox4 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''RenameErrorMessage4 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents RenameErrorMessage4 As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''liUrlRewrite4 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents liUrlRewrite4 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''UrlRewriteLabel4 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents UrlRewriteLabel4 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''UrlRewriteBox4 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents UrlRewriteBox4 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''PagePositionlabel4 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents PagePositionlabel4 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PagePositionBox4 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents PagePositionBox4 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''PageStatuslabel4 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents PageStatuslabel4 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageStatusDropDown4 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents PageStatusDropDown4 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''liPageStatus14 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents liPageStatus14 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageStatuslabel14 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents PageStatuslabel14 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageStatusDropDown14 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld in Designerdatei aus der Code-Behind-Datei in Designeransicht verschieben.
    '''</remarks>
    Protected WithEvents PageStatusDropDown14 As Global.System.Web.UI.WebControls.DropDownList

End Class
