Option Strict On
Option Explicit On


Partial Public Class FileCategoriesForm

    '''<summary>
    '''form1 Steuerung.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designer-Datei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''ScriptManager1 Steuerung.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designer-Datei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents ScriptManager1 As Global.System.Web.UI.ScriptManager

    '''<summary>
    '''TitleLabel Steuerung.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designer-Datei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents TitleLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Tabbar Steuerung.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designer-Datei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents Tabbar As Global.Renmenex.ContentUpdate.UI.EditorControls.TabBar

    '''<summary>
    '''filecategories1 Steuerung.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designer-Datei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents filecategories1 As Global.Renmenex.ContentUpdate.UI.tool_FilecategoriesControl

    '''<summary>
    '''imagecategories1 Steuerung.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designer-Datei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents imagecategories1 As Global.Renmenex.ContentUpdate.UI.tool_ImageCategoriesManager

    '''<summary>
    '''ProgressPanel Steuerung.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designer-Datei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents ProgressPanel As Global.System.Web.UI.UpdateProgress
End Class
