Option Strict On
Option Explicit On


Partial Public Class FileManager

    '''<summary>
    '''form1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Ändern verschieben Sie die Deklaration des Steuerelements aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''TitleLabel Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Ändern verschieben Sie die Deklaration des Steuerelements aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents TitleLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PermissionPanel Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Ändern verschieben Sie die Deklaration des Steuerelements aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents PermissionPanel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''MainPanel Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Ändern verschieben Sie die Deklaration des Steuerelements aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents MainPanel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''TabLiteral Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Ändern verschieben Sie die Deklaration des Steuerelements aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents TabLiteral As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''BrowsePathLegend Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Ändern verschieben Sie die Deklaration des Steuerelements aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents BrowsePathLegend As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''NewFolderDiv Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Ändern verschieben Sie die Deklaration des Steuerelements aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents NewFolderDiv As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''NewFolderTextBox Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Ändern verschieben Sie die Deklaration des Steuerelements aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents NewFolderTextBox As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''NewFolderButton Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Ändern verschieben Sie die Deklaration des Steuerelements aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents NewFolderButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''NewFileDiv Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Ändern verschieben Sie die Deklaration des Steuerelements aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents NewFileDiv As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''NewFileTextBox Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Ändern verschieben Sie die Deklaration des Steuerelements aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents NewFileTextBox As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''NewFileButton Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Ändern verschieben Sie die Deklaration des Steuerelements aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents NewFileButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''DeleteButton Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Ändern verschieben Sie die Deklaration des Steuerelements aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents DeleteButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''ContainerInfoPanel Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Ändern verschieben Sie die Deklaration des Steuerelements aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents ContainerInfoPanel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DeleteLiteral Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Ändern verschieben Sie die Deklaration des Steuerelements aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents DeleteLiteral As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''FileUpload Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Ändern verschieben Sie die Deklaration des Steuerelements aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents FileUpload As Global.System.Web.UI.WebControls.FileUpload

    '''<summary>
    '''UploadButton Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Ändern verschieben Sie die Deklaration des Steuerelements aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents UploadButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''UploadLiteral Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Ändern verschieben Sie die Deklaration des Steuerelements aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents UploadLiteral As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ExistedFilenameLiteral Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Ändern verschieben Sie die Deklaration des Steuerelements aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents ExistedFilenameLiteral As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ZipPanel Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Ändern verschieben Sie die Deklaration des Steuerelements aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents ZipPanel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''ShowZip Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Ändern verschieben Sie die Deklaration des Steuerelements aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents ShowZip As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''ZipButton Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Ändern verschieben Sie die Deklaration des Steuerelements aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents ZipButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''ZipCancelButton Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Ändern verschieben Sie die Deklaration des Steuerelements aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents ZipCancelButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''ZipCaptionLiteral Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Ändern verschieben Sie die Deklaration des Steuerelements aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents ZipCaptionLiteral As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ZipInfoLiteral Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Ändern verschieben Sie die Deklaration des Steuerelements aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents ZipInfoLiteral As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ExistedZipFilenameLiteral Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Ändern verschieben Sie die Deklaration des Steuerelements aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents ExistedZipFilenameLiteral As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''UnZipButton Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Ändern verschieben Sie die Deklaration des Steuerelements aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents UnZipButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''UnZipCaptionLiteral Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Ändern verschieben Sie die Deklaration des Steuerelements aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents UnZipCaptionLiteral As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''UnZipOverwriteLiteral Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Ändern verschieben Sie die Deklaration des Steuerelements aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents UnZipOverwriteLiteral As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''MoveButton Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Ändern verschieben Sie die Deklaration des Steuerelements aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents MoveButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''MoveCaptionLiteral Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Ändern verschieben Sie die Deklaration des Steuerelements aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents MoveCaptionLiteral As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''MoveOverwriteLiteral Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Ändern verschieben Sie die Deklaration des Steuerelements aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents MoveOverwriteLiteral As Global.System.Web.UI.WebControls.Literal
End Class
