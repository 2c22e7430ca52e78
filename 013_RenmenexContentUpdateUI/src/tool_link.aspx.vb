''' <summary>
''' Labels a link tool page in the user's interface language: each load reads the language id,
''' keeping "0" if reading fails, and fills five HTML elements from the labelling lookup, with a
''' colon appended to three of them.
''' </summary>
Public Class tool_link
    Inherits System.Web.UI.Page


    Private MaskLanguage As String

    Dim CULabelling As Labelling.Labelling
    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Liest aus der Identityklasse die Masklanguage
        MaskLanguage = "0"
        Try
            MaskLanguage = Identity.UILanguageId
        Catch
        End Try

        CULabelling = New Labelling.Labelling(MaskLanguage)
        LinkTD.InnerText = CULabelling.getString("LinkLabel") & ":"
        sameframe.InnerText = CULabelling.getString("SameFrameLabel")
        newframe.InnerText = CULabelling.getString("NewWindowLabel")
        otherframe.InnerText = CULabelling.getString("OtherLabel") & ":"
        target.InnerText = CULabelling.getString("OpenInLabel") & ":"
    End Sub
End Class
