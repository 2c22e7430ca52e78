Imports System.Collections

Imports Renmenex.ContentUpdate.UI.CUControls
Imports Renmenex.MultiText

Imports Renmenex.ContentUpdate.UI.EditorControls
Imports System.Web
Imports Renmenex.Labelling
Imports System.Web.UI

Partial Public Class PageEditor
    Inherits System.Web.UI.Page






    ''' <summary>
    ''' A new PageEditor instance serves every request, so none of these private fields keep their
    ''' values between postbacks. Each one must be set again during the request before it is read.
    ''' Page and Container are unqualified here, while the base type is written out as
    ''' System.Web.UI.Page. These names resolve through the enclosing Renmenex namespaces first and
    ''' then through the Imports. Adding an Imports for another namespace that declares a type
    ''' called Page or Container can make them ambiguous.
    ''' </summary>
    Private CUPage As Page
    Private CUPart As Container
    Private CUDetailPage As Page
    Private PageRelation As Relation
    ''' <summary>
    ''' Until assigned, the Integer fields hold 0. A 0 here therefore cannot be told apart from an
    ''' ID that was never loaded on this request.
    ''' </summary>
    Private intLanguageID As Integer
    Private intWebID As Integer
    Private intParentID As Integer
    Private strPath As String
    Private intReload As Integer
    Private Mode As Integer

    'contains an arraylist of integers, the integers are ElementIDs of elements that have been published but are not live yet
    Private NewsletterObj As Newsletter

    ''' <summary>
    ''' The type name is written in full because, inside Renmenex.ContentUpdate.UI, the bare name
    ''' Labelling resolves to the namespace Renmenex.Labelling before the Imports are consulted.
    ''' That name therefore cannot refer to the type.
    ''' </summary>
    Private CULabelling As Renmenex.Labelling.Labelling

    ''' <summary>
    ''' naviFrameUrl is Public rather than Protected, so any code holding the page instance can read
    ''' and change it, not only the page and its markup.
    ''' </summary>
    Public naviFrameUrl As String

End Class
