''' <summary>
''' The image dialog's list tabs, as BindSearchConditions numbers them: choose (0), unused (2), disabled (3).
''' </summary>
Public Enum ImagesStatus
    Present = 0
    Unused = 2
    Disable = 3
End Enum
