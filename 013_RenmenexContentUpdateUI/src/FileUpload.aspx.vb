' Declares the server controls and page-wide state of a file upload page as fields of a partial
' page class. Tab link buttons sit in an update panel above a multi-view that switches between a
' choose view and a change view. The choose view holds the file input, an upload properties panel
' with name, legend and PDF options, and search filters feeding a paged list. The private fields
' at the end hold labelling, language, the current URL, the working directory and the names of
' linked files.
Imports Renmenex.Labelling
Imports Renmenex.Utility
Imports Renmenex.ContentUpdate.UI.CUControls
Imports Renmenex.ContentUpdate.BusinessLogic
Imports Renmenex.ContentUpdate.UI.EditorControls
Imports System.IO
Imports CanvasDevelopment
Imports System.Web.UI
Imports Ionic.Zip
Imports Renmenex.ContentUpdate.BusinessLogic.Arbeitsvorrat
Imports DataBase.Global.DataEngine
Imports System.Web.UI.WebControls

Partial Public Class fileupload
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Each Protected WithEvents field is matched to the markup control with the same ID, so
    ''' renaming one on only one side leaves it Nothing at run time; WithEvents lets handlers attach
    ''' with Handles clauses.
    ''' </summary>
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead
    ''' <summary>
    ''' A Literal renders its Text unencoded in its default mode, so these literals can inject
    ''' script or markup straight into the output.
    ''' </summary>
    Protected WithEvents ScriptLiteral1 As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents ReloadLiteral As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents ScriptLiteral2 As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    ''' <summary>
    ''' Any UpdatePanel on the page requires this ScriptManager, so removing it breaks the tab, view
    ''' and choose panels below.
    ''' </summary>
    Protected WithEvents scriptmanager1 As Global.System.Web.UI.ScriptManager
    Protected WithEvents HiddenUploadButton As Global.System.Web.UI.WebControls.Button
    ''' <summary>
    ''' The tab cells and links inside this panel can be redrawn by a partial postback without
    ''' reloading the whole page.
    ''' </summary>
    Protected WithEvents TabPanel As Global.System.Web.UI.UpdatePanel
    ''' <summary>
    ''' Each tab pairs a table cell with a LinkButton, so the cell can carry the tab's look while
    ''' the link raises the server click.
    ''' </summary>
    Protected WithEvents ChooseTab As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents ChooseTabLink As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents ChangeTab As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents ChangeTabLink As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents DeleteTab As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents DeleteTabLink As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents DisableTab As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents DisableTabLink As Global.System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' An UpdateProgress shows its content only while an asynchronous postback from an update panel
    ''' is running.
    ''' </summary>
    Protected WithEvents updPrgImage As Global.System.Web.UI.UpdateProgress
    Protected WithEvents ViewPanel As Global.System.Web.UI.UpdatePanel
    ''' <summary>
    ''' A MultiView shows at most one of its views at a time, here ChooseView or ChangeView, chosen
    ''' through its active view.
    ''' </summary>
    Protected WithEvents Views As Global.System.Web.UI.WebControls.MultiView
    Protected WithEvents ChooseView As Global.System.Web.UI.WebControls.View
    Protected WithEvents Validation As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents MessageText As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents TitleLegend As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' A file input's content is not sent by an UpdatePanel partial postback, so reading the
    ''' uploaded file needs a full postback.
    ''' </summary>
    Protected WithEvents filefield As Global.System.Web.UI.HtmlControls.HtmlInputFile
    ''' <summary>
    ''' HtmlInputSubmit and HtmlInputButton controls raise ServerClick rather than Click, unlike the
    ''' WebControls buttons on this page.
    ''' </summary>
    Protected WithEvents UploadButton As Global.System.Web.UI.HtmlControls.HtmlInputSubmit
    ''' <summary>
    ''' A hidden input's value is posted back with the form, so it keeps a value across round trips
    ''' without view state.
    ''' </summary>
    Protected WithEvents imageid As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents TemplatePathCaptionChooseLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents TemplatePathValueChooseLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents message As Global.System.Web.UI.WebControls.Label
    Protected WithEvents updChooseView As Global.System.Web.UI.UpdatePanel
    ''' <summary>
    ''' The Panel groups the name, legend and PDF fields so they can be shown or hidden together.
    ''' </summary>
    Protected WithEvents UploadProperties As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents filenameLabel As Global.System.Web.UI.WebControls.Label
    Protected WithEvents FilenameBox As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents FiletypeLiteral As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents DescriptionLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Legend As Global.System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Each PDF option has its own list item, so the whole row with label and check box can be
    ''' hidden at once.
    ''' </summary>
    Protected WithEvents liPDFbrowser As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblPDFBrowser As Global.System.Web.UI.WebControls.Label
    Protected WithEvents cbkPDFBrowser As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents liPDFdownload As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblPDFDownload As Global.System.Web.UI.WebControls.Label
    Protected WithEvents cbkPDFDownload As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents liPDFPrint As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblPDFPrint As Global.System.Web.UI.WebControls.Label
    Protected WithEvents cbkPDFPrint As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents btnSaveClose As Global.System.Web.UI.WebControls.Button
    Protected WithEvents SaveButton As Global.System.Web.UI.WebControls.Button
    Protected WithEvents DeleteButton As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents CloseButton As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnFlashViewer As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents DeleteLiteral As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents lblCTCategory As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' The category, name, type, size and date drop-downs and text box together form the search
    ''' filters for the file list.
    ''' </summary>
    Protected WithEvents drpCTCategory As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblCTFileName As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtCTFileName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents drpCTType As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblCTSize As Global.System.Web.UI.WebControls.Label
    Protected WithEvents drpCTSize As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblCTDate As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' The date range is picked with two separate drop-downs, one for the start and one for the
    ''' end.
    ''' </summary>
    Protected WithEvents drpCTDateFrom As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents drpCTDateTo As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents btnCTSearch As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnRetrieveInformation As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnImportFiles As Global.System.Web.UI.WebControls.Button
    ''' <summary>
    ''' A Repeater has no paging of its own, so this paginator sits beside the list.
    ''' </summary>
    Protected WithEvents pagCTList As Global.Renmenex.ContentUpdate.UI.FilePaginator
    ''' <summary>
    ''' The Repeater renders one template per item of its data source and keeps no selection state.
    ''' </summary>
    Protected WithEvents repCTList As Global.System.Web.UI.WebControls.Repeater
    Protected WithEvents ChangeView As Global.System.Web.UI.WebControls.View
    ''' <summary>
    ''' The change view has its own update panel, so its fields refresh apart from the choose view.
    ''' </summary>
    Protected WithEvents updChangeView As Global.System.Web.UI.UpdatePanel
    Protected WithEvents ChangeFieldset As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents ChangeLegend As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' These literals show the chosen file's name and size in the change view.
    ''' </summary>
    Protected WithEvents ChosenFilename As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents ChosenSize As Global.System.Web.UI.WebControls.Literal

    ''' <summary>
    ''' Labelling Object for the page
    ''' </summary>
    ''' <remarks></remarks>
    Private CULabelling As Renmenex.Labelling.Labelling
    ''' <summary>
    ''' path of file used for reload of the preview iframe
    ''' </summary>
    ''' <remarks></remarks>
    Public previewLinkFileUrl As String

    ''' <summary>
    ''' current file object which every method in this page has access to
    ''' </summary>
    ''' <remarks></remarks>
    Public File As File
    ''' <summary>
    ''' Content of client script that should be printed at the begin of the output
    ''' </summary>
    ''' <remarks></remarks>
    Public ClientScriptString As String
    ''' <summary>
    ''' string which contains the script that should be executed on page load
    ''' </summary>
    ''' <remarks></remarks>
    Public strOnLoad As String
    ''' <summary>
    ''' language for the current assigned user
    ''' </summary>
    ''' <remarks></remarks>
    Public lang As String

    ''' <summary>
    ''' language of the mask
    ''' </summary>
    ''' <remarks></remarks>
    Private MaskLanguage As String
    ''' <summary>
    ''' The URL of the current Page
    ''' </summary>
    ''' <remarks></remarks>
    Private strAbsoluteUri As String
    ''' <summary>
    ''' Collection of Files which cannot be deleted, beacause of a link
    ''' </summary>
    ''' <remarks></remarks>
    Private inusedFiles As List(Of String)
    ''' <summary>
    ''' Current working directory
    ''' </summary>
    ''' <remarks></remarks>
    Private folder As DirectoryInfo

End Class
