''' <summary>
''' Renders a link the same way as Link, but reads every property from a PropertiesHistory set,
''' either the regular history or the set of a deleted object. Its Properties, Tag, Intern,
''' TargetPage and Url hide Link's members rather than override them. They therefore apply only when
''' the object is used through a LinkHistory reference, and Link's own code keeps reading the
''' inherited properties. LoadDeleted fills the property set eagerly; otherwise the first read of
''' Properties loads it. Url here recognises e-mail addresses by their shape and has no phone
''' handling.
''' </summary>
Public Class LinkHistory
    Inherits Link
    Dim mTargetPage As Page
    Dim mCaption As String

    ''' <summary>
    ''' Stays Nothing until LoadDeleted or the first read of Properties fills it.
    ''' </summary>
    Private mProperties As PropertiesHistory


    Public Overloads Sub LoadDeleted(ByVal objectId As Integer)
        MyBase.LoadDeleted(objectId)
        ' Runs after the base load because this object is passed in; it replaces any property set
        ' read earlier.
        mProperties = UtilHistory.LoadPropertiesForDeletedObject(Me)
    End Sub

    Public Overloads Sub LoadDeleted(ByVal objectId As Integer, ByVal timestampId As Integer)
        MyBase.LoadDeleted(objectId, timestampId)
        mProperties = UtilHistory.LoadPropertiesForDeletedObject(Me)
    End Sub

    Property Caption() As String
        Get
            ' Re-read from the property set on every call, so mCaption is only a scratch copy.
            ' Nothing becomes "", and HtmlEncode then encodes the text.
            mCaption = Me.Properties("Caption").Value
            If mCaption Is Nothing Then
                mCaption = ""
            End If
            If HtmlEncode Then
                mCaption = Utility.EncodeToHtml(mCaption)
            End If

            Return mCaption
        End Get
        Set(ByVal value As String)
            Me.Properties("Caption").Value = value
            mCaption = value
        End Set
    End Property

    ReadOnly Property Tag() As String
        Get
            Dim s As String = ""
            If EditMode Then
                s = "<a href=""" & PathInfo.EditPath & """ target=""edit"" ><img src=""" & _
                  Web.TemplateServer & "/contentupdate/tool/img/cu.gif"" border=0 ></a>"
            End If

            ' Same branches as Link.Tag, except that the values come from the history property
            ' set.
            If Me.Properties("Target").Value <> "" Then
                If IsMail = False Then
                    s = s & String.Format("<a href=""{0}"" target=""{1}"">{2}</a>", UtilWysiwyg.EditorEmailEncrypt(Url, True, True), Me.Properties("Target").Value, UtilWysiwyg.EditorEmailEncrypt(Me.Properties("Caption").Value, False, True))
                Else
                    s = s & String.Format("<a href=""{0}"" target=""{1}"">{2}</a>", Url, Me.Properties("Target").Value, Me.Properties("Caption").Value)
                End If
            Else
                If IsMail = False Then
                    s = s & String.Format("<a href=""{0}"" >{1}</a>", UtilWysiwyg.EditorEmailEncrypt(Url, True, True), UtilWysiwyg.EditorEmailEncrypt(Me.Properties("Caption").Value, False, True))
                Else
                    s = s & String.Format("<a href=""{0}"" >{1}</a>", Url, Me.Properties("Caption").Value)
                End If
            End If
            Return s
        End Get
    End Property

    Property Intern() As Boolean
        Get
            Dim value As String = Me.Properties("Intern").Value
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
            ' A separate cache from Link's private one, filled on first read.
            If mTargetPage Is Nothing Then
                mTargetPage = New Page
                If Intern Then
                    If IsNumeric(Me.Properties("value").Value) Then
                        mTargetPage.Load(CType(Me.Properties("value").Value, Integer))
                        mTargetPage.LanguageCode = Me.LanguageCode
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
            Dim posAt As Integer
            Dim posLastDot As Integer
            If Intern Then
                mUrl = Me.Properties("value").Value
            Else

                mUrl = Me.Properties("value").Value
                posAt = mUrl.IndexOf("@")
                posLastDot = mUrl.LastIndexOf(".")
                If (posAt > -1 AndAlso posLastDot > -1 AndAlso posAt < posLastDot) AndAlso mUrl.IndexOf("://") = -1 Then
                    ' Unlike Link.Url, this check is case-sensitive.
                    If Not mUrl.IndexOf("mailto:") >= 0 Then
                        mUrl = "mailto:" & mUrl
                    End If

                End If
            End If

            If Intern Then
                mUrl = TargetPage.Link
            End If
            Return mUrl
        End Get
    End Property


    Public ReadOnly Property Properties() As PropertiesHistory
        Get
            ' Loads the regular history properties lazily when LoadDeleted was not called.
            If mProperties Is Nothing Then
                mProperties = UtilHistory.LoadProperties(Me)
            End If
            Return mProperties
        End Get
    End Property


End Class
