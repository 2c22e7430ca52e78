Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports Renmenex.MessageHandler
Imports System.Data.SqlClient
Imports System.Web.UI.HtmlControls
Imports System.IO
Imports System.Drawing.Imaging
Imports Renmenex.ContentUpdate.UI.EditorControls
Imports System.Drawing
Imports Renmenex.ContentUpdate.UI.CUControls
Imports System.Web
Imports Microsoft.ApplicationBlocks.Data
Imports Renmenex.ContentUpdate

Partial Public Class ImageDialog
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The constructor is empty. All setup happens in the field initializers above, which run as
    ''' part of construction on each request. Page-level work belongs in the page lifecycle events,
    ''' not here.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' This instance is created with the page, so it lives only for the current request. It is not
    ''' shared between requests or users.
    ''' </summary>
    Private UtilityUI As New UtilityUI

#Region "Class Members"
    ''' <summary>
    ''' The image object the dialog edits (the content class Image, not the web control or a
    ''' System.Drawing bitmap, whose names it shares).
    ''' </summary>
    Private imageObj As Renmenex.ContentUpdate.Image = New Renmenex.ContentUpdate.Image
    ''' <summary>
    ''' This list starts empty on every request, including postbacks. Anything placed in it is gone
    ''' on the next request unless it is built again.
    ''' </summary>
    Private files As New List(Of FileInfo)
    ''' <summary>
    ''' These start as empty strings rather than Nothing. That way, comparisons and concatenations
    ''' on them cannot throw a null reference before a value is assigned. Like the other fields,
    ''' they reset on each postback.
    ''' </summary>
    Private currentFilename As String = ""
    ''' <summary>
    ''' This has the same per-request lifetime as the field above. A value set while handling one
    ''' postback is gone by the next one unless it is kept elsewhere, such as in a hidden field or
    ''' ViewState.
    ''' </summary>
    Private ReferFileName As String = ""
    ''' <summary>
    ''' The connection string is read when the page instance is constructed. Creating a
    ''' SqlConnection does not open it, so the code that uses it must open it and close it. Because
    ''' a new page instance is built for every request and postback, each request gets its own
    ''' connection object. Nothing here is shared across users.
    ''' </summary>
    Private conn As SqlConnection = New SqlConnection(Renmenex.ContentUpdate.Utility.ConnString)

    ''' <summary>
    ''' These are default tooltip image dimensions, 400 by 250. They apply unless a caller sets the
    ''' properties before the values are used. Because they are set by initializers, the defaults
    ''' come back on every new request.
    ''' </summary>
    Public Property TooltipImageWidth As Integer = 400
    Public Property TooltipImageHeight As Integer = 250

    ''' <summary>
    ''' This defaults to an empty string, so readers can test or concatenate it without checking for
    ''' Nothing. It is not persisted across postbacks by itself.
    ''' </summary>
    Public Property ContentProperty As String = ""

#End Region

End Class
