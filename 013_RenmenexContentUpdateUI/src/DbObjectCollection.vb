''' <summary>
''' The editor's collection of loaded objects (PageEditor.mDbObjects).
''' </summary>
Public Class DbObjectCollection
    Inherits System.Collections.ObjectModel.Collection(Of Obj)
End Class
