''' <summary>
''' Wraps a stored link object and renders it as an HTML anchor, taking the href from the "value"
''' property. For external links, Url adds "tel:" or "mailto:" to phone and email values. An
''' internal link (Intern true) instead takes its href from TargetPage, a Page loaded once from the
''' numeric value. Tag combines Url, Caption and the optional Target, and encodes them through
''' UtilWysiwyg unless the link sits in a mail. In edit mode it prefixes an edit icon.
''' </summary>
Public Class Link
    Inherits Obj

    ''' <summary>
    ''' Cache for TargetPage; it is filled on first read and never reset.
    ''' </summary>
    Dim mTargetPage As Page
    Public Enum LinkType
        Unknown
        Email
        PhoneNumber
        Web
    End Enum


    ReadOnly Property Tag() As String
        Get
            Dim s As String = ""
            Dim strA As String = Me.Properties("Target").Value
            Dim strC As String = Me.Properties("Caption").Value

            If EditMode Then
                s = "<a href=""" & PathInfo.EditPath & """ target=""edit"" ><img src=""" & _
                    Web.TemplateServer & "/contentupdate/tool/img/cu.gif"" border=0 ></a>"
            End If

            If strA <> "" Then
                ' In mail output the href and caption go in unchanged. Elsewhere both pass through
                ' EditorEmailEncrypt, with the second flag true for the href and false for the
                ' caption.
                If IsMail = False Then
                    s = s & String.Format("<a href=""{0}"" target=""{1}"">{2}</a>", UtilWysiwyg.EditorEmailEncrypt(Url, True, True), strA, UtilWysiwyg.EditorEmailEncrypt(strC, False, True))
                Else
                    s = s & String.Format("<a href=""{0}"" target=""{1}"">{2}</a>", Url, strA, strC)
                End If
            Else
                If IsMail = False Then
                    s = s & String.Format("<a href=""{0}"" >{1}</a>", UtilWysiwyg.EditorEmailEncrypt(Url, True, True), UtilWysiwyg.EditorEmailEncrypt(strC, False, True))
                Else
                    s = s & String.Format("<a href=""{0}"" >{1}</a>", Url, strC)
                End If
            End If
            Return s
        End Get
    End Property

    Property Intern() As Boolean
        Get
            Dim value As String = Me.Properties("Intern").Value
            ' The comparison ignores case, so both "True" written by the setter and "true" count.
            ' An empty value or any other text means false.
            If String.Compare(value, "true", True) = 0 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            Me.Properties("Intern").Value = value.ToString
        End Set
    End Property

    Public ReadOnly Property TargetPage() As Page
        Get
            ' Always returns a Page object. It is only loaded when the link is internal and its
            ' value is numeric; otherwise it stays empty.
            If mTargetPage Is Nothing Then
                mTargetPage = New Page
                If Intern Then
                    If IsNumeric(Me.Properties("value").Value) Then
                        mTargetPage.Load(CType(Me.Properties("value").Value, Integer))
                        mTargetPage.LanguageCode = Me.LanguageCode
                        ' Item(1) is the first parent Web; without one, WebId is left unchanged.
                        If mTargetPage.GetParentObjects(CUClass.Web).Count > 0 Then
                            mTargetPage.WebId = mTargetPage.GetParentObjects(CUClass.Web).Item(1).Id
                        End If
                        mTargetPage.Preview = Me.Preview
                    End If
                End If
            End If
            Return mTargetPage
        End Get
    End Property


    ReadOnly Property Url() As String
        Get
            Dim mUrl As String
            If Intern Then
                mUrl = Me.Properties("value").Value
            Else
                mUrl = Me.Properties("value").Value
                ' Phone example: "0123 456" becomes "tel:0123 456". No prefix is added if the
                ' DisablePhoneEncode setting is true or if "tel:" already appears anywhere in the
                ' value, in any case.
                If Type = LinkType.PhoneNumber Then
                    If Not UtilCommon.IsSettingTrue("DisablePhoneEncode") Then
                        If mUrl.IndexOf("tel:", StringComparison.OrdinalIgnoreCase) < 0 Then
                            mUrl = "tel:" & mUrl
                        End If
                    End If
                ElseIf Type = LinkType.Email Then
                    If mUrl.IndexOf("mailto:", StringComparison.OrdinalIgnoreCase) < 0 Then
                        mUrl = "mailto:" & mUrl
                    End If
                End If
            End If

            ' For internal links, the raw value read above is replaced by the target page's link.
            If Intern Then
                mUrl = TargetPage.Link
            End If
            Return mUrl
        End Get
    End Property

    Public ReadOnly Property Type() As LinkType
        Get
            ' Recomputed from the value on every read.
            Dim linkValue As String = Me.Properties("value").Value
            Return UtilCommon.GetLinkType(linkValue)
        End Get
    End Property

End Class
