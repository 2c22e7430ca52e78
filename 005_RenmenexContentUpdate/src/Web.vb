' Wraps a stored object as a web site and turns its "TemplateServer", "DnDTemplateServer",
' "LiveServer", "TemplatePath", "LivePath" and "Path" properties into server URLs and
' slash-normalised paths. Absolute paths are built by joining a server getter, which strips the
' trailing slash, with a path getter, which adds slashes. The constructor that takes an Obj finds
' the web that owns any object and then applies that object's own settings on top. Webs is a
' collection of these objects keyed by ObjName, and a string lookup on a missing key returns an
' empty Web.
Imports System.IO
Imports System.Web.HttpContext
Imports Renmenex.ContentUpdate.CUDatabase
Imports Renmenex.ContentUpdate.Utility

Public Class Web : Inherits Obj

    Public Sub New(ByVal nId As Int32)
        MyBase.New(nId)
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' If the object already has class Web or class 90, its settings are copied directly. Otherwise
    ''' a positive WebId is loaded by id. Failing that, parent objects are searched by class in the
    ''' order Web, 21, 31, 61, 90, and the first item of the first non-empty result is used. A
    ''' Nothing argument leaves an unloaded Web.
    ''' </summary>
    Public Sub New(ByVal obj As Obj)
        If obj IsNot Nothing Then
            If obj.ClassId = CUClass.Web Or obj.ClassId = 90 Then
                ' schon Web
                InheritFrom(obj)
            Else
                ' InheritSettings runs after either branch, so the object's own settings override
                ' those of the web that was found.
                If obj.WebId > 0 Then
                    ' skip chain and load from this web id
                    Load(obj.WebId)
                Else
                    ' otherwise look for a parent web obj
                    Dim Webs As Objects = obj.GetParentObjects(CUClass.Web)
                    ' go up to article pool if we haven't found anything yet
                    If Webs.Count = 0 Then Webs = obj.GetParentObjects(21)
                    ' Each later lookup runs only while every earlier one has returned nothing, so
                    ' a nearer class in this list wins.
                    If Webs.Count = 0 Then Webs = obj.GetParentObjects(31)
                    If Webs.Count = 0 Then Webs = obj.GetParentObjects(61)
                    ' go up to configroot if this is a template
                    If Webs.Count = 0 Then Webs = obj.GetParentObjects(90)
                    ' information (Language, Webviewer, Rendertype etc)
                    If Webs.Count > 0 Then InheritFrom(Webs(1))
                End If
                ' inherit from media, articlepool etc.
                InheritSettings(obj)
            End If
        End If
    End Sub

    Public ReadOnly Property TemplateServer() As String
        Get
            ' Whenever a DnD server is set, it replaces the normal template server here, so every
            ' caller of TemplateServer gets it.
            If Properties("DnDTemplateServer").Value <> "" Then
                Return DnDTemplateServer
            End If
            If Properties("TemplateServer").Value = "" Then
                Return ""
            Else
                If Properties("TemplateServer").Value.StartsWith("http") Then
                    Return Utility.RemoveLastSlash(Properties("TemplateServer").Value)
                Else
                    Return "http://" & Utility.RemoveLastSlash(Properties("TemplateServer").Value)
                End If
            End If
        End Get
    End Property

    Public ReadOnly Property DnDTemplateServer() As String
        Get
            If Properties("DnDTemplateServer").Value = "" Then
                Return ""
            Else
                If Properties("DnDTemplateServer").Value.StartsWith("http") Then
                    Return Utility.RemoveLastSlash(Properties("DnDTemplateServer").Value)
                Else
                    Return "http://" & Utility.RemoveLastSlash(Properties("DnDTemplateServer").Value)
                End If
            End If
        End Get
    End Property

    Public ReadOnly Property TemplatePath() As String
        Get
            ' The path gets slashes on both ends so that AbsoluteTemplatePath can append it to a
            ' server value whose trailing slash was removed.
            TemplatePath = Utility.AddFirstSlash(Utility.AddLastSlash(Properties("TemplatePath").Value))
        End Get
    End Property

    Public ReadOnly Property TransferProtocol() As String
        Get
            If Properties("TransferProtocol").Value = "" Then
                ' An empty setting defaults to "FTP".
                Return "FTP"
            Else
                Return Properties("TransferProtocol").Value
            End If
        End Get
    End Property


    ''' <summary>
    ''' Property FTPPath() returns Path of the website on the ftpserver
    ''' </summary>
    Public ReadOnly Property FtpPath() As String
        Get
            ' FtpPath and FileSystemPath both read "Path", but only FtpPath adds a trailing slash.
            FtpPath = Utility.AddLastSlash(Properties("Path").Value)
        End Get
    End Property

    ''' <summary>
    ''' Property FileSystemPath() returns Path of the live website in filesystem
    ''' </summary>
    Public ReadOnly Property FileSystemPath() As String
        Get
            FileSystemPath = Properties("Path").Value
        End Get
    End Property

    Public ReadOnly Property LiveServer() As String
        Get
            If Properties("LiveServer").Value = "" Then
                Return ""
            Else
                If Properties("LiveServer").Value.StartsWith("http") Then
                    Return Utility.RemoveLastSlash(Properties("LiveServer").Value)
                Else
                    Return "http://" & Utility.RemoveLastSlash(Properties("LiveServer").Value)
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' Property LivePath() returns Path of the live website
    ''' </summary>
    Public ReadOnly Property LivePath() As String
        Get
            LivePath = ""
            ' An empty LivePath stays empty instead of turning into a slash.
            If Properties.Item("LivePath").Value <> "" Then LivePath = Utility.AddFirstSlash(Utility.AddLastSlash(Properties.Item("LivePath").Value))
        End Get
    End Property

    ''' <summary>
    ''' Property AbsoluteLivePath() returns Path of the webserver on the network (incl. servername)
    ''' </summary>
    Public ReadOnly Property AbsoluteLivePath() As String
        Get
            AbsoluteLivePath = ""
            ' If LiveServer is empty, the result is only the relative live path.
            AbsoluteLivePath = LiveServer & LivePath
        End Get
    End Property

    Public ReadOnly Property AbsoluteTemplatePath() As String
        Get
            AbsoluteTemplatePath = ""
            AbsoluteTemplatePath = TemplateServer & TemplatePath
        End Get
    End Property

    Public ReadOnly Property AbsoluteApplicationPath() As String
        Get
            ' The DnD server is used only when Arrange is set, the class id is 21 and the DnD
            ' property is not empty; otherwise the template server is used.
            If Arrange AndAlso ClassId = 21 AndAlso Properties.Item("DnDTemplateServer").Value <> "" Then
                AbsoluteApplicationPath = ""
                AbsoluteApplicationPath = DnDTemplateServer & ApplicationPath
            Else
                AbsoluteApplicationPath = ""
                AbsoluteApplicationPath = TemplateServer & ApplicationPath
            End If
        End Get
    End Property

    Public ReadOnly Property ApplicationPath() As String
        Get
            ' This comes from PathInfo, not from this object's own properties.
            Return PathInfo.ApplicationPath
        End Get
    End Property

End Class

Public Class Webs : Inherits CUCollection

    Public Function Add(ByVal id As Int32) As Web
        Dim Item As New Web
        Item.Load(id)
        ' Load runs before Add, so the collection key is the ObjName read from the database.
        MyBase.Add(Item, Item.ObjName)
        Return Item
    End Function
    ' Adds an Web to the webs collection
    Public Sub AddObj(ByVal obj As Obj)
        If obj IsNot Nothing Then
            MyBase.Add(obj, obj.ObjName)
        End If
    End Sub

    Default Public Shadows ReadOnly Property Item(ByVal index As Int32) As Web
        Get
            Return CType(MyBase.Item(index), Web)
        End Get
    End Property

    Default Public Shadows ReadOnly Property Item(ByVal key As String) As Web
        Get
            ' A missing key raises ArgumentException, which is caught. The caller then gets a new,
            ' unloaded Web, and nothing is added to the collection.
            Try
                Return CType(MyBase.Item(key), Web)
            Catch ex As ArgumentException
                Return New Web
            End Try
        End Get
    End Property

End Class
