Imports System.Web.UI.WebControls
Imports Renmenex.ContentUpdate.UI.EditorControls
Imports System.IO
Imports System.Web.UI

Partial Public Class ImageDialog
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Dim at class level makes these fields private to the page, unlike the public
    ''' strLabelSprache.
    ''' </summary>
    Dim MaskLanguage As String

    Dim CULabelling As Labelling.Labelling

    Dim templatePath As String
    Dim filepath As String
    Dim folder As DirectoryInfo
    Public strLabelSprache As String 'Sprache in der die HTML-Page angezeigt werden soll

    ''' <summary>
    ''' Declared without New, so this holds Nothing until a list is assigned.
    ''' </summary>
    Dim inusedImages As Generic.List(Of String)


End Class
