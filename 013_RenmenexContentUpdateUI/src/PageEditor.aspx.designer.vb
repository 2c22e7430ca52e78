Option Strict On
Option Explicit On

Imports System.Web

Partial Public Class PageEditor

    '''<summary>
    '''form1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''ObjectsetColumn-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents ObjectsetColumn As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''ObjectSetID-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents ObjectSetID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''ColumnChanged-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents ColumnChanged As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''ColumnDeleted-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents ColumnDeleted As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''ColumnAdded-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents ColumnAdded As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''IsList-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents IsList As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''TitleLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents TitleLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''btnPublish-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents btnPublish As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnNotification-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents btnNotification As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnPreview-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents btnPreview As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnPlainText-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents btnPlainText As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnCategories-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents btnCategories As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnStatistic-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents btnStatistic As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnSurveyOptions-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents btnSurveyOptions As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnSurveyStatistic-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents btnSurveyStatistic As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnPageProperties-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents btnPageProperties As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnNewsletterProperties-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents btnNewsletterProperties As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnAddSubPage-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents btnAddSubPage As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnAddPartControl-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents btnAddPartControl As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnPartProperty-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents btnPartProperty As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnSearchDirectory-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents btnSearchDirectory As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnIndividualContent-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents btnIndividualContent As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnShowHistory-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents btnShowHistory As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''lblStatus-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents lblStatus As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''lblPageStatus-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents lblPageStatus As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblLanguage-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents lblLanguage As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''lblActiveLang-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents lblActiveLang As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''lblUser-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents lblUser As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''lblActiveUser-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents lblActiveUser As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''btnBackToList-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents btnBackToList As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''MailSubject-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents MailSubject As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblSubject-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents lblSubject As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Subject-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents Subject As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''MaskContainer1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents MaskContainer1 As Global.Renmenex.ContentUpdate.UI.EditorControls.ContainerEditor

    '''<summary>
    '''InFrame-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents InFrame As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PagePropertiesPanel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents PagePropertiesPanel As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''propertiesTitle-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents propertiesTitle As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageCaptionlabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents PageCaptionlabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageCaptionBox-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents PageCaptionBox As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Filenamelabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents Filenamelabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''FilenameBox-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents FilenameBox As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''liDirectoryName-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents liDirectoryName As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DirectoryNamelabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents DirectoryNamelabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DirectoryNameBox-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents DirectoryNameBox As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''RenameErrorMessage-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents RenameErrorMessage As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''liUrlRewrite-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents liUrlRewrite As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''UrlRewriteLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents UrlRewriteLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''UrlRewriteBox-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents UrlRewriteBox As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''PagePositionlabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents PagePositionlabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PagePositionBox-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents PagePositionBox As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''PageStatuslabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents PageStatuslabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageStatusDropDown-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents PageStatusDropDown As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''liPageStatus1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents liPageStatus1 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageStatuslabel1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents PageStatuslabel1 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageStatusDropDown1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents PageStatusDropDown1 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Navigablelabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents Navigablelabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''NavigableCheckBox-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents NavigableCheckBox As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''phWysiwygParsable-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents phWysiwygParsable As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''liWysiwygParsable-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents liWysiwygParsable As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''WysiwygParsedlabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents WysiwygParsedlabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''WysiwygParsedCheckBox-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents WysiwygParsedCheckBox As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''divPagePropertiesPanelRight-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents divPagePropertiesPanelRight As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblLanguagesTitle-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents lblLanguagesTitle As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''olLanguages-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents olLanguages As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblLanguagesInfo-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents lblLanguagesInfo As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''PagePropertiesPanel2-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents PagePropertiesPanel2 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''propertiesTitle2-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents propertiesTitle2 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageCaptionlabel2-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents PageCaptionlabel2 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageCaptionBox2-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents PageCaptionBox2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Filenamelabel2-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents Filenamelabel2 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''FilenameBox2-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents FilenameBox2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''liDirectoryName2-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents liDirectoryName2 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DirectoryNamelabel2-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren move-Deklaration aus Designerdatei in Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents DirectoryNamelabel2 As Global.System.Web.UI.HtmlControls.HtmlGenericControl


End Class
