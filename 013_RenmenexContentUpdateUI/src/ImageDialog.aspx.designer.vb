Partial Public Class ImageDialog

    '''<summary>
    '''Head1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead

    '''<summary>
    '''imgIDLiteral control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents imgIDLiteral As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''langLiteral control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents langLiteral As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''webidLiteral control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents webidLiteral As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''form1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''scriptmanager1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents scriptmanager1 As Global.System.Web.UI.ScriptManager

    '''<summary>
    '''HiddenUploadButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HiddenUploadButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''PageNumber control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PageNumber As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''EventBox control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents EventBox As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''PageClick control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PageClick As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''TabPanel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TabPanel As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''ChooseTab control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ChooseTab As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''ChooseTabLink control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ChooseTabLink As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''ChangeTab control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ChangeTab As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''ChangeTabLink control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ChangeTabLink As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''DeleteTab control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DeleteTab As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''DeleteTabLink control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DeleteTabLink As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''DisableTab control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DisableTab As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''DisableTabLink control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DisableTabLink As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''updPrgImage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents updPrgImage As Global.System.Web.UI.UpdateProgress

    '''<summary>
    '''ViewPanel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ViewPanel As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''Views control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Views As Global.System.Web.UI.WebControls.MultiView

    '''<summary>
    '''ChooseView control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ChooseView As Global.System.Web.UI.WebControls.View

    '''<summary>
    '''UploadPart control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents UploadPart As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''UploadLegend control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents UploadLegend As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''FileUpload control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents FileUpload As Global.System.Web.UI.WebControls.FileUpload

    '''<summary>
    '''UploadButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents UploadButton As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''ErrorMessage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ErrorMessage As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ImagesPanel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ImagesPanel As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''UpdateFieldset control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents UpdateFieldset As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''UpdateLegend control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents UpdateLegend As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''ShowImages control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ShowImages As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''ShowImagesList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ShowImagesList As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnRetrieveInformation control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnRetrieveInformation As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''pnlCTSearch control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlCTSearch As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblCTCategory control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblCTCategory As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''TagsDDL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TagsDDL As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lblCTFileName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblCTFileName As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtCTFileName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtCTFileName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''drpCTType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents drpCTType As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lblCTSize control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblCTSize As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''drpCTSize control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents drpCTSize As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lblCTDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblCTDate As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''drpCTDateFrom control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents drpCTDateFrom As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''drpCTDateTo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents drpCTDateTo As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''btnCTSearch control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnCTSearch As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''PagingControl1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PagingControl1 As Global.Renmenex.ContentUpdate.UI.Paginator

    '''<summary>
    '''ImageRepeater control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ImageRepeater As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''ImageListRepeater control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ImageListRepeater As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''PreviewPanel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PreviewPanel As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''PreviewPopUp control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PreviewPopUp As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''ClosePreviewLink control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ClosePreviewLink As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''ClosePreview control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ClosePreview As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''ClosePreviewLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ClosePreviewLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''PreviewImage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PreviewImage As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''PreviewFilename control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PreviewFilename As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''PreviewSize control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PreviewSize As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''PreviewResolution control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PreviewResolution As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''PreviewDPI control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PreviewDPI As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''PreviewChooseButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PreviewChooseButton As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''PreviewDeleteButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PreviewDeleteButton As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''PreviewDownloadButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PreviewDownloadButton As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''OverwriteLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents OverwriteLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''OverwriteImageLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents OverwriteImageLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''OverwriteButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents OverwriteButton As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''NewNameButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents NewNameButton As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''CancelOverwriteButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CancelOverwriteButton As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''DeletePanel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DeletePanel As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''DeletePopUp control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DeletePopUp As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DeleteLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DeleteLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DeleteCloseImage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DeleteCloseImage As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''OverwriteQuestionLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents OverwriteQuestionLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''OKDeleteButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents OKDeleteButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''CancelDeleteButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CancelDeleteButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''UploadErrorPopup control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents UploadErrorPopup As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''UploadErrorPopupPanel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents UploadErrorPopupPanel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''btnUploadError control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnUploadError As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''Image3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Image3 As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''Label3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Label3 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblUploadError control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblUploadError As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ChangeView control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ChangeView As Global.System.Web.UI.WebControls.View

    '''<summary>
    '''ChangePanel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ChangePanel As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''ChangeFieldset control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ChangeFieldset As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''ChangeLegend control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ChangeLegend As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''CurrentImage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CurrentImage As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''ChosenFilename control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ChosenFilename As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ChosenSize control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ChosenSize As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ChosenResolution control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ChosenResolution As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ChosenDPI control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ChosenDPI As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''DescriptionLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DescriptionLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''DescriptionBox control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DescriptionBox As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''MussTagsListAll control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents MussTagsListAll As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''MussTagsTitle control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents MussTagsTitle As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''MussTagsList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents MussTagsList As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''MussRepeater control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents MussRepeater As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''TagsListAll control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TagsListAll As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''TagsTitle control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TagsTitle As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''TagsList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TagsList As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''TagsRepeater control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TagsRepeater As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''newTag control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents newTag As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''NewTagBox control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents NewTagBox As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''NewTagButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents NewTagButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnSaveClose control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnSaveClose As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''SaveButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents SaveButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''DeleteButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DeleteButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''LastTagRemovedPanel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LastTagRemovedPanel As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''LastTagRemovedPopUp control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LastTagRemovedPopUp As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''LastTagPopUpTitle control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LastTagPopUpTitle As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''ImageButton1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ImageButton1 As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''LastTagQuestion control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LastTagQuestion As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''LastTagOKButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LastTagOKButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''DeleteViewVvw control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DeleteViewVvw As Global.System.Web.UI.WebControls.View

    '''<summary>
    '''updDelete control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents updDelete As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''lblDelCategory control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblDelCategory As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''drpDelCategory control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents drpDelCategory As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lblDelFileName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblDelFileName As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtDelFileName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtDelFileName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''drpDelFileType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents drpDelFileType As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lblDelSize control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblDelSize As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''drpDelSize control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents drpDelSize As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lblDelDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblDelDate As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''drpDelFromDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents drpDelFromDate As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''drpDelToDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents drpDelToDate As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''btnDelSearch control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnDelSearch As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''pagDelete control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pagDelete As Global.Renmenex.ContentUpdate.UI.Paginator

    '''<summary>
    '''DeleteableImageRepeater control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DeleteableImageRepeater As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''MyPreviewPopup control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents MyPreviewPopup As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''MyPreviewPopuppanel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents MyPreviewPopuppanel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''btnDeleteClose control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnDeleteClose As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''Image1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Image1 As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''Label1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''MyDeleteConfirmQuestion control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents MyDeleteConfirmQuestion As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DeletePreviewImg control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DeletePreviewImg As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''DeletePreviewFilename control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DeletePreviewFilename As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''DeletePreviewSize control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DeletePreviewSize As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''DeletePreviewResolution control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DeletePreviewResolution As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''DeletePreviewDPI control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DeletePreviewDPI As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''DeleteConfirmed control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DeleteConfirmed As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''btnDeleteCancel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnDeleteCancel As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''DisableViewVvw control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DisableViewVvw As Global.System.Web.UI.WebControls.View

    '''<summary>
    '''updDisable control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents updDisable As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''lblDisCategory control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblDisCategory As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''drpDisCategory control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents drpDisCategory As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lblDisFileName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblDisFileName As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtDisFileName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtDisFileName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''drpDisFileType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents drpDisFileType As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lblDisSize control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblDisSize As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''drpDisSize control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents drpDisSize As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lblDisDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblDisDate As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''drpDisFromDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents drpDisFromDate As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''drpDisToDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents drpDisToDate As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''btnDisSearch control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnDisSearch As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''pagDisable control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pagDisable As Global.Renmenex.ContentUpdate.UI.Paginator

    '''<summary>
    '''repDisableImage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents repDisableImage As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''DisablePreviewPopup control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DisablePreviewPopup As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''DisablePreviewPopupPanel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DisablePreviewPopupPanel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''btnDisableClose control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnDisableClose As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''Image2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Image2 As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''Label2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Label2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''DisabledConfirmQuestion control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DisabledConfirmQuestion As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''diabledPreviewImg control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents diabledPreviewImg As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''ltrDisableFileName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ltrDisableFileName As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ltrDisableSize control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ltrDisableSize As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ltrDisableResolution control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ltrDisableResolution As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ltrDisablePreviewDPI control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ltrDisablePreviewDPI As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''btnDisableConfirmed control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnDisableConfirmed As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnDisableCancel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnDisableCancel As Global.System.Web.UI.WebControls.Button

End Class
