''' <summary>
''' Renders the markup for a page-list content property: the caption and source labels, then an
''' optional add-page link, then an iframe that loads the PageContentList view for this object with
''' its web id, language and URL-escaped caption. The link appears only when PageLibraryID is
''' non-empty, and it is written both before and after the iframe.
''' </summary>
Public Class ContentPageList
    Inherits Obj
    Private Prop As CUProperty = New CUProperty()

    Public Overridable Function MaskBox(ByVal containerId As Integer, ByVal name As String, ByVal addLabel As String) As String
        Dim captionLabel As String = UtilCommon.RenderContentPropertySourcePage(Me)
        Dim sourceLabel As String = UtilCommon.RenderContentPropertySelectionDefSrc(Me)

        Dim linkAddNewPage As String = ""
        If Not String.IsNullOrEmpty(Me.Properties("PageLibraryID").Value) Then
            linkAddNewPage = String.Format("<a href=""#"" class=""icon icon-add-new new-page-content"" data-obj-id=""{1}"" data-page-lib-id=""{2}"" data-web-id=""{3}"" data-lang-id=""{4}""> {0}</a>", addLabel, Me.Id, Me.Properties("PageLibraryID").Value, Me.Web.Id, Me.LanguageCode)
        End If

        Return String.Format("{1}{2}{3}{4}<iframe id=""{0}"" class=""content-property"" style=""border: none;"" src=""../ContentProperty/PageContentList?id={0}&WebId={5}&langId={6}&caption={7}"" data-objid=""{0}-content""></iframe>{4}", Me.Id, captionLabel, sourceLabel, vbCrLf, linkAddNewPage, Me.Web.Id, Me.LanguageCode, Uri.EscapeDataString(If(Me.Caption, "")))
    End Function
End Class
