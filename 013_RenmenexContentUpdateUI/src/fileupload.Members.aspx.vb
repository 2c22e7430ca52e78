' Declares the per-request fields of the upload page: a file ID, a database connection, and empty
' strings for the file name, file type and content property.
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data

Imports CFileInfo
Imports Renmenex.Utility
Imports Renmenex.ContentUpdate.UI.FileTypes
Imports Renmenex.MessageHandler.Logging


Partial Public Class fileupload
    Inherits System.Web.UI.Page

    Dim FileID As Integer = 0
    ''' <summary>
    ''' Each page instance builds its own connection from Utility.ConnString, and constructing it
    ''' does not open it.
    ''' </summary>
    Dim conn As SqlConnection = New SqlConnection(Utility.ConnString)


    Private ReferFileName As String = ""
    Private selectedFileType As String = ""

    Dim ContentProperty As String = ""

End Class
