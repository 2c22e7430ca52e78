Option Strict On
Option Explicit On

Partial Public Class ListImportExport

    '''<summary>
    '''Form1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''ActiveTabLiteral control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ActiveTabLiteral As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ExportFieldset control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ExportFieldset As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''ExportLegend control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ExportLegend As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''ExportButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ExportButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''ClearButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ClearButton As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''ExcelRadio control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ExcelRadio As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''CSVRadio control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CSVRadio As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''ImportFieldset control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ImportFieldset As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''ImportLegend control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ImportLegend As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''FileField control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents FileField As Global.System.Web.UI.HtmlControls.HtmlInputFile

    '''<summary>
    '''ImportButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ImportButton As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''UpdateButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents UpdateButton As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''ImportPostBackButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ImportPostBackButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''AppendRadiobutton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents AppendRadiobutton As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''OverwriteRadiobutton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents OverwriteRadiobutton As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''UpdateRadiobutton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents UpdateRadiobutton As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''BackupFileNameFieldset control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents BackupFileNameFieldset As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''BackupFileNameLegend control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents BackupFileNameLegend As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''txtBackupFileName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtBackupFileName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblFileType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblFileType As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''HistoryFieldset control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HistoryFieldset As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''HistoryLegend control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HistoryLegend As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''FileTable control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents FileTable As Global.System.Web.UI.WebControls.Table

    '''<summary>
    '''ScriptLiteral control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ScriptLiteral As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ScriptLiteralUnload control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ScriptLiteralUnload As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''WarningDialog control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents WarningDialog As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''sourcefield control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents sourcefield As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''PopUpClose control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PopUpClose As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''CloseLiteral control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CloseLiteral As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''WarningLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents WarningLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''WarningTextLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents WarningTextLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''YesButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents YesButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''CancelButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CancelButton As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''OverwriteLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents OverwriteLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''NoButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents NoButton As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''Checke control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Checke As Global.System.Web.UI.WebControls.RadioButton
End Class
