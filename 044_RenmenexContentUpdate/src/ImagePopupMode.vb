''' <summary>
''' Popup modes for images: classic, or script compatibility.
''' </summary>
Public Enum ImagePopupMode As Integer
    Classic = 1
    ScriptCompatibility = 2
End Enum
