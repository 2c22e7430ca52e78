''' <summary>
''' Runs the SendNewsletter preparation as a test delivery.
''' </summary>
Public Class SendTestNewsletter
    Inherits SendNewsletter

    Public Overrides Sub OnStart()
        If (Not Task.CheckBox) Or Task.Checked Then PrepareDelivery(True)
    End Sub
End Class
