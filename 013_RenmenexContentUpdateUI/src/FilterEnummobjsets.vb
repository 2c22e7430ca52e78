''' <summary>
''' Keys of a part's object sets (Obj.ObjectSets) that the upload pages look up.
''' </summary>
Public Class FilterEnummobjsets
    Public Const ContactSharing As String = "ContactSharing"
End Class
