Imports Renmenex.ContentUpdate
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports Renmenex.MessageHandler
Imports Renmenex.Labelling

Public Class bar
    Inherits System.Web.UI.Page

    Private Obj As Obj
    Public strLinkEditor, strLabelSprache, strLabelHelp As String
    Dim MaskLanguage As String
    Dim CULabelling As Renmenex.Labelling.Labelling
    ''' <summary>
    ''' Starts at the default language, then the Lang cookie and then a posted language override it.
    ''' </summary>
    Public intLang As Integer = UtilCommon.GetDefaultLanguage
    Public strProfile As String
    Public strLink As String
    Public strLogout As String = "Logout"
    Public strLogoutConfirm As String = "Are you sure to log out"

#Region " Vom Web Form-Designer generierter Code "

    'Hinweis: Die folgende Prozedur ist für den Web Form-Designer erforderlich.
    'Das Bearbeiten kann mit dem Web Form-Designer erfolgen.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: Der Web Form-Designer erfordert diesen Methodenaufruf.
        'Nicht mit dem Code-Editor ändern.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Obj = New Obj
            '*** LANGUAGE ***
            If Not Request.Cookies("Lang") Is Nothing Then intLang = Request.Cookies("Lang").Value
            ' A posted language overrides the cookie and is written back to the Lang cookie for
            ' later requests.
            If Not Request.Form("language") = "" Then
                Response.Cookies("Lang").Value = Request.Form("language")
                intLang = Request.Form("language")
            End If

            ' If Identity.UILanguageId throws, labels are loaded for mask language 0.
            MaskLanguage = "0"
            Try
                MaskLanguage = CStr(Identity.UILanguageId)
            Catch
            End Try

            CULabelling = New Renmenex.Labelling.Labelling(CInt(MaskLanguage))
            strLabelSprache = CULabelling.getString("LanguageLabel")
            strLabelHelp = CULabelling.getString("HelpButton")

            ' The profile link is shown only when the UserProfilLink setting is exactly "1"; the
            ' link carries the current user's ContactID.
            If Utility.GetSettingValue("UserProfilLink") <> "1" Then
                divProfile.Visible = False
            Else
                divProfile.Visible = True
                strProfile = CULabelling.getString("ProfileLabel")
                strLink = $"../tool/address/ChangePassword.aspx?ContactID={Utility.UserID(Request)}"
            End If

            'Benutzer editormodus
            strLinkEditor = "Modus: "
            strLinkEditor = strLinkEditor & "<select name='modus' Onchange='modusChange(this.options[this.selectedIndex].value);'>"

            strLinkEditor = strLinkEditor & "<option value=0 >Editor</option>"

            'DragNDrop aktiviert
            If Identity.RoleId > 0 Or Utility.GetSettingValue("NoDragNDropEditor") = "" Then
                strLinkEditor = strLinkEditor & "<option value=1 >Drag'N'Drop</option>"
            End If

            ' The Administrator mode uses the same role threshold above 4 that adminIndex uses to
            ' list webs.
            If Identity.RoleId > 4 Then
                strLinkEditor = strLinkEditor & "<option value=3 >Administrator</option>"
            End If

            strLinkEditor = strLinkEditor & "</select>"

            strLogout = CULabelling.getString("LogOutButton")

            strLogoutConfirm = CULabelling.getString("LogOutConfirmMessage")

        Catch ex As Exception
            ' Any failure while loading is logged, and the user is sent to LogOut.aspx.
            DevLog.Write("ContentUpdateUI", "bar.aspx", "PageLoad", ex.Message)
            Response.Redirect("LogOut.aspx")
        End Try

    End Sub

    ''' <summary>
    ''' Uses the Obj created in Page_Load, so it works only when called after the page has loaded.
    ''' It builds one option per language and marks as selected the one matching the Lang request
    ''' cookie.
    ''' </summary>
    Public Function Lang() As String

        Dim strOption As String = ""
        Dim strSelected As String
        For Each Language As Language In Obj.Languages

            strSelected = ""
            If Not Request.Cookies("Lang") Is Nothing AndAlso Request.Cookies("Lang").Value = CStr(Language.Id) Then strSelected = "selected"
            strOption = strOption & "<option value=" & Language.Id & " " & strSelected & " >" & Language.Name & "</option>"

        Next
        Lang = strOption

    End Function


End Class
