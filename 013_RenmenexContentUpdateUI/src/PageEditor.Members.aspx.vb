' Holds the editor page's member state, with every field given a starting value (zero, empty,
' False, True or a new instance) so it holds a value before any method assigns it.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Drawing
Imports System.Web
Imports System.Web.HttpUtility
Imports Renmenex.ContentUpdate.UI.EditorControls
Imports Renmenex.ContentUpdate.UI.EditorControls.TableEditotControls
Imports Renmenex.ContentUpdate.UI.CUControls
Imports Renmenex.MessageHandler
Imports Renmenex.ContentUpdate.UI.CUControls.LabelLibrary
Imports Renmenex.ContentUpdate.BLL


Partial Public Class PageEditor
    Inherits System.Web.UI.Page

    Public Sub New()
    End Sub

#Region "Properties"

    Protected mDbObjects As DbObjectCollection
    Protected userID As Integer = 0
    Protected MaskLanguageID As Integer = 0
    ''' <summary>
    ''' A User is created with the page, so CurrentUser is not Nothing on construction.
    ''' </summary>
    Private CurrentUser As User = New User

    Private _mIsList As Boolean = False

    ''' <summary>
    ''' Starts as an empty list rather than Nothing.
    ''' </summary>
    Protected mLanguagesPublishNot As ArrayList = New ArrayList()

    Property DisplayOutputLanguages() As Boolean = True

#End Region

    Public ClientJavaScript As String = ""
    ''' <summary>
    ''' The String counterpart of the Integer MaskLanguageID; both start at zero.
    ''' </summary>
    Public MaskLanguage As String = "0"
    Public PreviousConditionGroup As String = String.Empty
#Region "Copy&Paste Category oder Standardpage"

    Protected BlogJavaScript As String = ""

    Protected _fromContentList As Boolean = False
    Protected ContentProperty As String = ""

#End Region

End Class
