Imports System.IO

''' <summary>
''' One XML exchange file of the XML library (XMLLibrary.ShowFileInfo): its name, link, icon and dates.
''' </summary>
Public Class XmlModule
    Private mFile As FileInfo

    Public Sub New(ByVal file As FileInfo)
        mFile = file
    End Sub

    ''' <summary>The value of XMLimporter's Filename parameter: the file's full path.</summary>
    Public ReadOnly Property Path() As String
        Get
            Return mFile.FullName
        End Get
    End Property

    Public ReadOnly Property FileName() As String
        Get
            Return mFile.Name
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return System.IO.Path.GetFileNameWithoutExtension(mFile.Name)
        End Get
    End Property

    Public ReadOnly Property Description() As String
        Get
            Return mFile.Length.ToString() & " Bytes"
        End Get
    End Property

    Public ReadOnly Property Created() As String
        Get
            Return mFile.CreationTime.ToString()
        End Get
    End Property

    Public ReadOnly Property Image() As String
        Get
            Return "<img src=img/class/class15.gif border=0 >"
        End Get
    End Property
End Class
