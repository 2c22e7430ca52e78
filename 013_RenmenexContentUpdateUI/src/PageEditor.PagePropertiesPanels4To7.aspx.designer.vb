Option Strict On
Option Explicit On


Partial Public Class PageEditor
    Inherits Global.System.Web.UI.Page

    '''<summary>
    '''Navigablelabel4-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents Navigablelabel4 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''NavigableCheckBox4-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents NavigableCheckBox4 As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''phWysiwygParsable4-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents phWysiwygParsable4 As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''liWysiwygParsable4-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents liWysiwygParsable4 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''WysiwygParsedlabel4-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents WysiwygParsedlabel4 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''WysiwygParsedCheckBox4-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents WysiwygParsedCheckBox4 As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''divPagePropertiesPanelRight4-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents divPagePropertiesPanelRight4 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblLanguagesTitle4-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents lblLanguagesTitle4 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''olLanguages4-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents olLanguages4 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblLanguagesInfo4-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents lblLanguagesInfo4 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''PagePropertiesPanel5-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents PagePropertiesPanel5 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''propertiesTitle5-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents propertiesTitle5 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageCaptionlabel5-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents PageCaptionlabel5 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageCaptionBox5-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents PageCaptionBox5 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Filenamelabel5-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents Filenamelabel5 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''FilenameBox5-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents FilenameBox5 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''liDirectoryName5-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents liDirectoryName5 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DirectoryNamelabel5-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents DirectoryNamelabel5 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DirectoryNameBox5-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents DirectoryNameBox5 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''RenameErrorMessage5-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents RenameErrorMessage5 As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''liUrlRewrite5-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents liUrlRewrite5 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''UrlRewriteLabel5-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents UrlRewriteLabel5 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''UrlRewriteBox5-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents UrlRewriteBox5 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''PagePositionlabel5-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents PagePositionlabel5 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PagePositionBox5-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents PagePositionBox5 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''PageStatuslabel5-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents PageStatuslabel5 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageStatusDropDown5-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents PageStatusDropDown5 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''liPageStatus15-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents liPageStatus15 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageStatuslabel15-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents PageStatuslabel15 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageStatusDropDown15-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents PageStatusDropDown15 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Navigablelabel5-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents Navigablelabel5 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''NavigableCheckBox5-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents NavigableCheckBox5 As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''phWysiwygParsable5-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents phWysiwygParsable5 As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''liWysiwygParsable5-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents liWysiwygParsable5 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''WysiwygParsedlabel5-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents WysiwygParsedlabel5 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''WysiwygParsedCheckBox5-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents WysiwygParsedCheckBox5 As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''divPagePropertiesPanelRight5-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents divPagePropertiesPanelRight5 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblLanguagesTitle5-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents lblLanguagesTitle5 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''olLanguages5-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents olLanguages5 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblLanguagesInfo5-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents lblLanguagesInfo5 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''PagePropertiesPanel6-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents PagePropertiesPanel6 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''propertiesTitle6-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents propertiesTitle6 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageCaptionlabel6-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents PageCaptionlabel6 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageCaptionBox6-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents PageCaptionBox6 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Filenamelabel6-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents Filenamelabel6 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''FilenameBox6-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents FilenameBox6 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''liDirectoryName6-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents liDirectoryName6 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DirectoryNamelabel6-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents DirectoryNamelabel6 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DirectoryNameBox6-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents DirectoryNameBox6 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''RenameErrorMessage6-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents RenameErrorMessage6 As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''liUrlRewrite6-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents liUrlRewrite6 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''UrlRewriteLabel6-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents UrlRewriteLabel6 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''UrlRewriteBox6-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents UrlRewriteBox6 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''PagePositionlabel6-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents PagePositionlabel6 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PagePositionBox6-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents PagePositionBox6 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''PageStatuslabel6-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents PageStatuslabel6 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageStatusDropDown6-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents PageStatusDropDown6 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''liPageStatus16-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents liPageStatus16 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageStatuslabel16-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents PageStatuslabel16 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageStatusDropDown16-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents PageStatusDropDown16 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Navigablelabel6-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents Navigablelabel6 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''NavigableCheckBox6-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents NavigableCheckBox6 As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''phWysiwygParsable6-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents phWysiwygParsable6 As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''liWysiwygParsable6-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents liWysiwygParsable6 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''WysiwygParsedlabel6-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents WysiwygParsedlabel6 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''WysiwygParsedCheckBox6-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents WysiwygParsedCheckBox6 As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''divPagePropertiesPanelRight6-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents divPagePropertiesPanelRight6 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblLanguagesTitle6-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents lblLanguagesTitle6 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''olLanguages6-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents olLanguages6 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblLanguagesInfo6-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents lblLanguagesInfo6 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''PagePropertiesPanel7-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents PagePropertiesPanel7 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''propertiesTitle7-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wenn das Feld verschoben oder dessen Typ geändert wurde, verschieben Sie die
    '''Deklaration des Felds in die Designerdatei, oder ändern Sie den Typ in der
    '''Codedatei.
    '''</remarks>
    Protected WithEvents propertiesTitle7 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

End Class
