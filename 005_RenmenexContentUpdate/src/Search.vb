''' <summary>
''' Declares a class with no members; both of its regions are empty.
''' </summary>
Public Class Search

#Region " Public Methods "

#End Region

#Region " Private Methods "

#End Region

End Class
