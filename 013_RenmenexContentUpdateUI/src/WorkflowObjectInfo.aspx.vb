Partial Public Class WorkflowObjectInfo
    Inherits ObjectInfo

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    ''' <summary>
    ''' Overrides AssignLink so PrefixLink points one directory level up.
    ''' </summary>
    Public Overrides Sub AssignLink()
        PrefixLink = "../"
    End Sub

End Class
