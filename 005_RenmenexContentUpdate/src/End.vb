''' <summary>
''' Workflow step with an empty OnStart, so running it changes nothing.
''' </summary>
Public Class [End]
    Inherits ProcessBase

    Public Overrides Sub OnStart()
    End Sub
End Class
