Namespace Global.Renmenex.ContentUpdate.EditorControls

    ''' <summary>
    ''' Sends the browser on to Url by script (Default.aspx's "Accessible"); without script the link is shown.
    ''' </summary>
    Public Class ClientSideRedirect
        Inherits System.Web.UI.Control

        ''' <summary>
        ''' The Url is kept in ViewState, so a value set before state is saved is still there on
        ''' postbacks.
        ''' </summary>
        Public Property Url As String
            Get
                Return CStr(ViewState("Url"))
            End Get
            Set(ByVal value As String)
                ViewState("Url") = value
            End Set
        End Property

        Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
            ' With no Url the control renders nothing at all.
            If String.IsNullOrEmpty(Url) Then Return
            ' ResolveUrl turns "~/" paths into application-relative ones. location.replace leaves
            ' no history entry, so Back skips this page. The target is script-encoded for the
            ' script and HTML-encoded for the noscript link.
            Dim target As String = ResolveUrl(Url)
            writer.Write("<script type=""text/javascript"">window.location.replace('" & HttpUtility.JavaScriptStringEncode(target) & "');</script>")
            writer.Write("<noscript><a href=""" & HttpUtility.HtmlAttributeEncode(target) & """>" & HttpUtility.HtmlEncode(target) & "</a></noscript>")
        End Sub

    End Class

End Namespace
