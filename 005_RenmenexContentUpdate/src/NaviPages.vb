''' <summary>
''' Holds the pages to show in navigation. The constructor copies from a Pages collection only the
''' pages that are Navigable, return true from Publish() and have a Status_Obj that does not equal
''' 0.
''' </summary>
Public Class NaviPages
    Inherits System.Collections.CollectionBase

    Public Sub New()
    End Sub

    Public Sub New(ByVal pageCollection As Pages)
        If pageCollection Is Nothing Then Throw New ArgumentNullException("pageCollection")
        Dim currentPage As Page
        For Each currentPage In pageCollection
            If currentPage.Navigable AndAlso currentPage.Publish() AndAlso Not currentPage.Status_Obj.Equals(0) Then List.Add(currentPage)
        Next
    End Sub

    Default Public Property Item(ByVal index As Integer) As Page
        Get
            Return CType(List(index), Page)
        End Get
        Set(ByVal value As Page)
            List(index) = value
        End Set
    End Property

End Class
