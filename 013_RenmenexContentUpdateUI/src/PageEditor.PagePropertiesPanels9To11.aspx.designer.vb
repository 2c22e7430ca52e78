Option Strict On
Option Explicit On


Partial Public Class PageEditor
    Inherits Global.System.Web.UI.Page

    '''<summary>
    '''PagePositionBox9-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents PagePositionBox9 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''PageStatuslabel9-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents PageStatuslabel9 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageStatusDropDown9-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents PageStatusDropDown9 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''liPageStatus19-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents liPageStatus19 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageStatuslabel19-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents PageStatuslabel19 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageStatusDropDown19-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents PageStatusDropDown19 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Navigablelabel9-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents Navigablelabel9 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''NavigableCheckBox9-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents NavigableCheckBox9 As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''phWysiwygParsable9-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents phWysiwygParsable9 As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''liWysiwygParsable9-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents liWysiwygParsable9 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''WysiwygParsedlabel9-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents WysiwygParsedlabel9 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''WysiwygParsedCheckBox9-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents WysiwygParsedCheckBox9 As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''divPagePropertiesPanelRight9-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents divPagePropertiesPanelRight9 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblLanguagesTitle9-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents lblLanguagesTitle9 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''olLanguages9-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents olLanguages9 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblLanguagesInfo9-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents lblLanguagesInfo9 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''PagePropertiesPanel10-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents PagePropertiesPanel10 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''propertiesTitle10-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents propertiesTitle10 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageCaptionlabel10-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents PageCaptionlabel10 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageCaptionBox10-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents PageCaptionBox10 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Filenamelabel10-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents Filenamelabel10 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''FilenameBox10-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents FilenameBox10 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''liDirectoryName10-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents liDirectoryName10 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DirectoryNamelabel10-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents DirectoryNamelabel10 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DirectoryNameBox10-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents DirectoryNameBox10 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''RenameErrorMessage10-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents RenameErrorMessage10 As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''liUrlRewrite10-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents liUrlRewrite10 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''UrlRewriteLabel10-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents UrlRewriteLabel10 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''UrlRewriteBox10-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents UrlRewriteBox10 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''PagePositionlabel10-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents PagePositionlabel10 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PagePositionBox10-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents PagePositionBox10 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''PageStatuslabel10-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents PageStatuslabel10 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageStatusDropDown10-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents PageStatusDropDown10 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''liPageStatus110-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents liPageStatus110 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageStatuslabel110-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents PageStatuslabel110 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageStatusDropDown110-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents PageStatusDropDown110 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Navigablelabel10-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents Navigablelabel10 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''NavigableCheckBox10-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents NavigableCheckBox10 As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''phWysiwygParsable10-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents phWysiwygParsable10 As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''liWysiwygParsable10-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents liWysiwygParsable10 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''WysiwygParsedlabel10-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents WysiwygParsedlabel10 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''WysiwygParsedCheckBox10-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents WysiwygParsedCheckBox10 As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''divPagePropertiesPanelRight10-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents divPagePropertiesPanelRight10 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblLanguagesTitle10-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents lblLanguagesTitle10 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''olLanguages10-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents olLanguages10 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblLanguagesInfo10-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents lblLanguagesInfo10 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''PagePropertiesPanel11-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents PagePropertiesPanel11 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''propertiesTitle11-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents propertiesTitle11 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageCaptionlabel11-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents PageCaptionlabel11 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageCaptionBox11-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents PageCaptionBox11 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Filenamelabel11-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents Filenamelabel11 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''FilenameBox11-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents FilenameBox11 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''liDirectoryName11-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents liDirectoryName11 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DirectoryNamelabel11-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents DirectoryNamelabel11 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DirectoryNameBox11-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents DirectoryNameBox11 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''RenameErrorMessage11-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents RenameErrorMessage11 As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''liUrlRewrite11-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents liUrlRewrite11 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''UrlRewriteLabel11-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents UrlRewriteLabel11 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''UrlRewriteBox11-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents UrlRewriteBox11 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''PagePositionlabel11-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents PagePositionlabel11 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PagePositionBox11-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents PagePositionBox11 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''PageStatuslabel11-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents PageStatuslabel11 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageStatusDropDown11-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents PageStatusDropDown11 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''liPageStatus111-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents liPageStatus111 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageStatuslabel111-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents PageStatuslabel111 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageStatusDropDown111-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents PageStatusDropDown111 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Navigablelabel11-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents Navigablelabel11 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''NavigableCheckBox11-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents NavigableCheckBox11 As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''phWysiwygParsable11-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents phWysiwygParsable11 As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''liWysiwygParsable11-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents liWysiwygParsable11 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''WysiwygParsedlabel11-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents WysiwygParsedlabel11 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''WysiwygParsedCheckBox11-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um die Werte der Eigenschaft zu ändern, verschieben Sie die Deklaration der Eigenschaft
    '''aus dem Designer-Dateicode in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents WysiwygParsedCheckBox11 As Global.System.Web.UI.WebControls.CheckBox

End Class
