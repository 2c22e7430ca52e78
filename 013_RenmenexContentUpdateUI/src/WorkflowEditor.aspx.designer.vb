Partial Public Class WorkflowEditor
    
    '''<summary>
    '''Form1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern auf False, in die Datei "" des Designers verschieben.
    '''</remarks>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    
    '''<summary>
    '''WorkflowDropDown-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern auf False, in die Datei "" des Designers verschieben.
    '''</remarks>
    Protected WithEvents WorkflowDropDown As Global.System.Web.UI.WebControls.DropDownList
    
    '''<summary>
    '''CreateWorkflowLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern auf False, in die Datei "" des Designers verschieben.
    '''</remarks>
    Protected WithEvents CreateWorkflowLabel As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''CreateWorkflowBox-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern auf False, in die Datei "" des Designers verschieben.
    '''</remarks>
    Protected WithEvents CreateWorkflowBox As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>
    '''CreateWorkflowButton-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern auf False, in die Datei "" des Designers verschieben.
    '''</remarks>
    Protected WithEvents CreateWorkflowButton As Global.System.Web.UI.WebControls.Button
    
    '''<summary>
    '''TaskRepeater-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern auf False, in die Datei "" des Designers verschieben.
    '''</remarks>
    Protected WithEvents TaskRepeater As Global.System.Web.UI.WebControls.Repeater
    
    '''<summary>
    '''WorkflowTaskRepeater-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern auf False, in die Datei "" des Designers verschieben.
    '''</remarks>
    Protected WithEvents WorkflowTaskRepeater As Global.System.Web.UI.WebControls.Repeater
    
    '''<summary>
    '''draggableScript-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern auf False, in die Datei "" des Designers verschieben.
    '''</remarks>
    Protected WithEvents draggableScript As Global.System.Web.UI.WebControls.Literal
End Class
