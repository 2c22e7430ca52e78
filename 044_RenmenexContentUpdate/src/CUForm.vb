' Renders an HTML form around the panel's child controls for a Form object. On each Render,
' getParentContainer reloads the form from the immediate parent's container when Name is set,
' replacing any form assigned through the Form property. The form id and name are built as
' Name_Id, and that same string is passed to the summary div, the alert script and the validation
' script so they refer to the same element. If Property is set, only that form property's value is
' written and no form tag or children are written.
Imports System
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.ComponentModel
Imports Renmenex.Utility
Imports Renmenex.BusinessLogic

''' <summary>
''' The CUForm control generates form lines Text or Date fields.
''' </summary>
Public Class CUForm
    Inherits System.Web.UI.WebControls.Panel

    ''' <summary>
    ''' Used only for AmpReplace on the form's action URL.
    ''' </summary>
    Private CUField As New CUField

    Public Property Multipart() As Boolean
        Get
            Return mMultipart
        End Get
        Set(ByVal value As Boolean)
            mMultipart = value
        End Set
    End Property

    ''' <summary>
    ''' Overwritten during Render when Name is set and the parent is a CUContainer or CUControl;
    ''' otherwise the value assigned through the Form property is kept.
    ''' </summary>
    Private mForm As Form
    Private mName As String
    Private mHtmlID As String
    Private mMethod As String
    Private mFormTest As Boolean
    Private mNoScript As Boolean
    Private mProperty As String
    Private mSubmitButton As Boolean
    Private mClass As String
    Private mSummary As String
    Private mAcceptCharset As String
    Private mMultipart As Boolean
    Private mOnSubmitFunction As String
    Private mValidationText As String

    ''' <summary>
    ''' Gets or sets the wanted form.
    ''' </summary>
    Public Property Form() As Form
        Get
            Return mForm
        End Get
        Set(ByVal value As Form)
            mForm = value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return mName
        End Get
        Set(ByVal value As String)
            mName = value
        End Set
    End Property

    Public Property Method() As String
        Get
            Return mMethod
        End Get
        Set(ByVal value As String)
            mMethod = value
        End Set
    End Property

    Public Property [Class]() As String
        Get
            Return mClass
        End Get
        Set(ByVal value As String)
            mClass = value
        End Set
    End Property

    Public Property SubmitButton() As Boolean
        Get
            Return mSubmitButton
        End Get
        Set(ByVal value As Boolean)
            mSubmitButton = value
        End Set
    End Property

    Public Property [Property]() As String
        Get
            Return mProperty
        End Get
        Set(ByVal value As String)
            mProperty = value
        End Set
    End Property

    Public Property FormTest() As Boolean
        Get
            Return mFormTest
        End Get
        Set(ByVal value As Boolean)
            mFormTest = value
        End Set
    End Property

    Public Property NoScript() As Boolean
        Get
            Return mNoScript
        End Get
        Set(ByVal value As Boolean)
            mNoScript = value
        End Set
    End Property

    Public Property HtmlID() As String
        Get
            Return mHtmlID
        End Get
        Set(ByVal value As String)
            mHtmlID = value
        End Set
    End Property

    Public Property [Summary]() As String
        Get
            Return mSummary
        End Get
        Set(ByVal value As String)
            mSummary = value
        End Set
    End Property

    ''' <summary>
    ''' Stored trimmed; Render passes "" to Script in place of an empty or missing value.
    ''' </summary>
    Public Property [OnSubmitFunction]() As String
        Get
            Return mOnSubmitFunction
        End Get
        Set(ByVal value As String)
            If String.IsNullOrEmpty(value) Then
                Me.mOnSubmitFunction = value
            Else
                Me.mOnSubmitFunction = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' Nothing or "" becomes "Value"; if the property is never set, the getter returns Nothing and
    ''' Script receives that.
    ''' </summary>
    Public Property [ValidationText]() As String
        Get
            Return mValidationText
        End Get
        Set(ByVal value As String)
            If String.IsNullOrEmpty(value) = True Then
                mValidationText = "Value"
            Else
                mValidationText = value.Trim
            End If

        End Set
    End Property

    Public Property [AcceptCharset]() As String
        Get
            Return mAcceptCharset
        End Get
        Set(ByVal value As String)
            mAcceptCharset = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing is loaded here; the form is resolved in Render.
    ''' </summary>
    Protected Overrides Sub OnInit(ByVal e As System.EventArgs)
        MyBase.OnInit(e)
    End Sub

    ''' <summary>
    ''' Only the direct parent is checked, not further ancestors. A CUControl parent must have a
    ''' Container, since its Id and LanguageCode are read.
    ''' </summary>
    Private Sub getParentContainer()
        Dim c As Control
        Dim cc As CUControl
        c = Me.Parent

        If mName <> "" Then

            If TypeOf c Is CUContainer Then
                Dim cuc As CUContainer = CType(c, CUContainer)
                mForm = New Form
                mForm.Load(cuc.Container.Id)
                mForm.LanguageCode = cuc.Container.LanguageCode
            End If
            If TypeOf c Is CUControl Then
                cc = CType(c, CUControl)
                mForm = New Form
                mForm.Load(cc.Container.Id)
                mForm.LanguageCode = cc.Container.LanguageCode
            End If
        End If

    End Sub

    ''' <summary>
    ''' Produces an empty div whose id is "Summary" plus the form name, for example
    ''' "SummaryContact_7".
    ''' </summary>
    Private Function ValidationSummary(ByVal WebForm As String) As String
        Return "<div id=""Summary" & WebForm & """ class=""ValidationSummary""></div>"
    End Function

    Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
        ' Runs on every render, so the parent's container determines the form even after the Form
        ' property is assigned.
        getParentContainer()

        If Not mForm Is Nothing Then
            If mProperty <> "" Then
                writer.Write(mForm.Properties(mProperty).Value)
            Else
                writer.WriteBeginTag("form")
                writer.WriteAttribute("action", CUField.AmpReplace(mForm.Action))
                writer.WriteAttribute("method", Method)
                If Multipart Then
                    writer.WriteAttribute("enctype", "multipart/form-data")
                End If
                ' Name "Contact" and form id 7 give "Contact_7" for both id and name.
                writer.WriteAttribute("id", mName & "_" & mForm.Id.ToString)
                writer.WriteAttribute("name", mName & "_" & mForm.Id.ToString)
                If Not String.IsNullOrEmpty(mAcceptCharset) Then
                    writer.WriteAttribute("accept-charset", mAcceptCharset)
                End If
                writer.Write(HtmlTextWriter.TagRightChar)
                ' A Summary of "Header" puts the summary div at the top, and "Footer" puts it
                ' after the children. Any other non-empty value writes no summary div; an empty
                ' Summary writes the alert script instead.
                If mSummary <> "" Then
                    If mSummary = "Header" Then
                        writer.Write(ValidationSummary(mName & "_" & mForm.Id.ToString))
                    End If
                Else
                    writer.Write(mForm.AlertScript(mName & "_" & mForm.Id.ToString))
                End If

                writer.Flush()

                RenderContents(writer)

                If mSummary = "Footer" Then
                    writer.Write(ValidationSummary(mName & "_" & mForm.Id.ToString))
                End If

                If mSubmitButton Then
                    writer.WriteBeginTag("p")
                    writer.Write(HtmlTextWriter.TagRightChar)
                    writer.WriteBeginTag("input")
                    writer.WriteAttribute("type", "submit")
                    writer.WriteAttribute("name", "submitbutton")
                    If mClass <> "" Then
                        writer.WriteAttribute("class", mClass)
                    End If
                    ' The button label comes from the form's ButtonLabelling property and is
                    ' HTML-encoded.
                    writer.WriteAttribute("value", System.Web.HttpUtility.HtmlEncode(mForm.Properties("ButtonLabelling").Value))
                    writer.Write(" />")
                    writer.WriteEndTag("p")
                End If

                ' The validation script is written only when NoScript is False and Summary is
                ' non-empty, so the alert script and this script are never both written.
                If Not (NoScript) Then
                    If Me.Summary <> "" Then
                        If String.IsNullOrEmpty(Me.OnSubmitFunction) Then
                            writer.Write(mForm.Script(mName & "_" & mForm.Id.ToString, mFormTest, "", ValidationText))
                        Else
                            writer.Write(mForm.Script(mName & "_" & mForm.Id.ToString, mFormTest, OnSubmitFunction, ValidationText))
                        End If
                    End If
                End If

                writer.WriteEndTag("form")

            End If
        End If

    End Sub

End Class
