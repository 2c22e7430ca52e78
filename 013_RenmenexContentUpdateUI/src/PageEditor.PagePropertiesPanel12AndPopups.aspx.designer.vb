Partial Public Class PageEditor
    Inherits System.Web.UI.Page
    
    '''<summary>
    '''divPagePropertiesPanelRight11-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents divPagePropertiesPanelRight11 As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    
    '''<summary>
    '''lblLanguagesTitle11-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents lblLanguagesTitle11 As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    
    '''<summary>
    '''olLanguages11-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents olLanguages11 As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    
    '''<summary>
    '''lblLanguagesInfo11-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents lblLanguagesInfo11 As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''PagePropertiesPanel12-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents PagePropertiesPanel12 As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    
    '''<summary>
    '''propertiesTitle12-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents propertiesTitle12 As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    
    '''<summary>
    '''PageCaptionlabel12-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents PageCaptionlabel12 As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    
    '''<summary>
    '''PageCaptionBox12-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents PageCaptionBox12 As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>
    '''Filenamelabel12-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents Filenamelabel12 As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    
    '''<summary>
    '''FilenameBox12-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents FilenameBox12 As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>
    '''liDirectoryName12-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents liDirectoryName12 As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    
    '''<summary>
    '''DirectoryNamelabel12-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents DirectoryNamelabel12 As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    
    '''<summary>
    '''DirectoryNameBox12-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents DirectoryNameBox12 As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>
    '''RenameErrorMessage12-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents RenameErrorMessage12 As Global.System.Web.UI.WebControls.Literal
    
    '''<summary>
    '''liUrlRewrite12-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents liUrlRewrite12 As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    
    '''<summary>
    '''UrlRewriteLabel12-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents UrlRewriteLabel12 As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    
    '''<summary>
    '''UrlRewriteBox12-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents UrlRewriteBox12 As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>
    '''PagePositionlabel12-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents PagePositionlabel12 As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    
    '''<summary>
    '''PagePositionBox12-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents PagePositionBox12 As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>
    '''Label1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents Label1 As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    
    '''<summary>
    '''DropDownList1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents DropDownList1 As Global.System.Web.UI.WebControls.DropDownList
    
    '''<summary>
    '''liPageStatus112-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents liPageStatus112 As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    
    '''<summary>
    '''PageStatuslabel112-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents PageStatuslabel112 As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    
    '''<summary>
    '''PageStatusDropDown112-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents PageStatusDropDown112 As Global.System.Web.UI.WebControls.DropDownList
    
    '''<summary>
    '''Navigablelabel12-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents Navigablelabel12 As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    
    '''<summary>
    '''NavigableCheckBox12-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents NavigableCheckBox12 As Global.System.Web.UI.WebControls.CheckBox
    
    '''<summary>
    '''phWysiwygParsable12-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents phWysiwygParsable12 As Global.System.Web.UI.WebControls.PlaceHolder
    
    '''<summary>
    '''liWysiwygParsable12-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents liWysiwygParsable12 As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    
    '''<summary>
    '''WysiwygParsedlabel12-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents WysiwygParsedlabel12 As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    
    '''<summary>
    '''WysiwygParsedCheckBox12-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents WysiwygParsedCheckBox12 As Global.System.Web.UI.WebControls.CheckBox
    
    '''<summary>
    '''divPagePropertiesPanelRight12-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents divPagePropertiesPanelRight12 As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    
    '''<summary>
    '''lblLanguagesTitle12-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents lblLanguagesTitle12 As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    
    '''<summary>
    '''olLanguages12-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents olLanguages12 As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    
    '''<summary>
    '''lblLanguagesInfo12-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents lblLanguagesInfo12 As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''btnSavePageProperies-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents btnSavePageProperies As Global.System.Web.UI.WebControls.Button
    
    '''<summary>
    '''btnDeletePage-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents btnDeletePage As Global.System.Web.UI.WebControls.Button
    
    '''<summary>
    '''btnCanelPageProperties-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents btnCanelPageProperties As Global.System.Web.UI.WebControls.Button
    
    '''<summary>
    '''PartHistoryPanel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents PartHistoryPanel As Global.System.Web.UI.WebControls.Panel
    
    '''<summary>
    '''ShowHistoryTitle-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents ShowHistoryTitle As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    
    '''<summary>
    '''TimestampLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents TimestampLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    
    '''<summary>
    '''HistoryTimestampsDropDown-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents HistoryTimestampsDropDown As Global.System.Web.UI.WebControls.DropDownList
    
    '''<summary>
    '''btnShow-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents btnShow As Global.System.Web.UI.WebControls.Button
    
    '''<summary>
    '''btnCloseShowHistoryPanel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents btnCloseShowHistoryPanel As Global.System.Web.UI.WebControls.Button
    
    '''<summary>
    '''PartPropertiesPanel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents PartPropertiesPanel As Global.System.Web.UI.WebControls.Panel
    
    '''<summary>
    '''div1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents div1 As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    
    '''<summary>
    '''lblLanguagesTitlePart-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents lblLanguagesTitlePart As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    
    '''<summary>
    '''olLanguagesPart-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents olLanguagesPart As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    
    '''<summary>
    '''lblLanguagesInfoPart-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents lblLanguagesInfoPart As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''btnSavePartProperies-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents btnSavePartProperies As Global.System.Web.UI.WebControls.Button
    
    '''<summary>
    '''btnCancelPageProperties-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents btnCancelPageProperties As Global.System.Web.UI.WebControls.Button
    
    '''<summary>
    '''NewsletterPropertiesPanel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents NewsletterPropertiesPanel As Global.System.Web.UI.WebControls.Panel
    
    '''<summary>
    '''NewsletterPropertiesTitle-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents NewsletterPropertiesTitle As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    
    '''<summary>
    '''NewsletterCaptionLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents NewsletterCaptionLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    
    '''<summary>
    '''NewsletterCaptionBox-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents NewsletterCaptionBox As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>
    '''btnSaveNewsletterProperies-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents btnSaveNewsletterProperies As Global.System.Web.UI.WebControls.Button
    
    '''<summary>
    '''btnCanelNewsletterProperties-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents btnCanelNewsletterProperties As Global.System.Web.UI.WebControls.Button
    
    '''<summary>
    '''PageDeletePanel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents PageDeletePanel As Global.System.Web.UI.WebControls.Panel
    
    '''<summary>
    '''PageDeletePopUpTitle-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents PageDeletePopUpTitle As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    
    '''<summary>
    '''DeleteLiteral-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents DeleteLiteral As Global.System.Web.UI.WebControls.Literal
    
    '''<summary>
    '''btnReallyDeletePage-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents btnReallyDeletePage As Global.System.Web.UI.WebControls.Button
    
    '''<summary>
    '''btnCanelPageDelete-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents btnCanelPageDelete As Global.System.Web.UI.WebControls.Button
    
    '''<summary>
    '''ObjectSetColumnEditor-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents ObjectSetColumnEditor As Global.System.Web.UI.WebControls.Panel
    
    '''<summary>
    '''PopupTitle-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents PopupTitle As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    
    '''<summary>
    '''ColumnCaptionlabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents ColumnCaptionlabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    
    '''<summary>
    '''ColumnCaptionBox-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents ColumnCaptionBox As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>
    '''ColumnPositionlabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents ColumnPositionlabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    
    '''<summary>
    '''PositionBox-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents PositionBox As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>
    '''GroupNamelabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents GroupNamelabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    
    '''<summary>
    '''GroupnameBox-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents GroupnameBox As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>
    '''ObjIDBox-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents ObjIDBox As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    
    '''<summary>
    '''masterIDBox-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents masterIDBox As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    
    '''<summary>
    '''btnSaveColumn-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents btnSaveColumn As Global.System.Web.UI.HtmlControls.HtmlInputButton
    
    '''<summary>
    '''btnCancelColumn-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldzugriffsmodifizierer von "Private" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents btnCancelColumn As Global.System.Web.UI.WebControls.Button
    
End Class
