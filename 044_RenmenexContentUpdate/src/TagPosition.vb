''' <summary>
''' Position marker: none, the begin index or the end index.
''' </summary>
Public Enum TagPosition As Integer
    None = 0
    BeginIndex = 1
    EndIndex = 2
End Enum
