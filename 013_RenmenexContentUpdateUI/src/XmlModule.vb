Imports System.IO

''' <summary>
''' One XML exchange file of the XML library (XMLLibrary.ShowFileInfo): its name and description (those given at
''' export, 046 XMLExport's document/info; else the file's name), link, icon and dates.
''' </summary>
Public Class XmlModule
    Private mFile As FileInfo
    Private mInfo As System.Xml.XmlNode

    Public Sub New(ByVal file As FileInfo)
        mFile = file
        Try
            Dim doc As New System.Xml.XmlDocument
            doc.Load(file.FullName)
            mInfo = doc.SelectSingleNode("/document/info")
        Catch
        End Try
    End Sub

    Private Function InfoText(ByVal name As String) As String
        If mInfo Is Nothing OrElse mInfo.SelectSingleNode(name) Is Nothing Then Return ""
        Return mInfo.SelectSingleNode(name).InnerText
    End Function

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
            If InfoText("name") <> "" Then Return InfoText("name")
            Return System.IO.Path.GetFileNameWithoutExtension(mFile.Name)
        End Get
    End Property

    Public ReadOnly Property Description() As String
        Get
            Return InfoText("description")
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
