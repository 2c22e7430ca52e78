''' <summary>
''' The tabs of the file dialog's file lists (fileupload.BindFiles' tabIndex).
''' </summary>
Public Enum UploadTypeFileDirectory
    ChooseUploadedFile = 0
    Delete = 1
    Disable = 2
End Enum
