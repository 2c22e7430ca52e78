''' <summary>
''' Snapshot of an Obj's file details: id, class, language, file name and path. Images also get a
''' large-file name and three width/height pairs. The parameterless constructor leaves everything at
''' defaults for callers that fill properties one by one. The Obj constructor copies values once, so
''' later changes to the Obj are not reflected.
''' </summary>
Public Class PhysicalFileDto

    Public Sub New()

    End Sub

    ''' <summary>
    ''' A Nothing argument is accepted and yields the same empty object as New().
    ''' </summary>
    Public Sub New(_obj As Obj)
        If _obj IsNot Nothing Then
            _objId = _obj.Id
            _classId = _obj.ClassId
            _languageCode = _obj.LanguageCode

            ' Id, class, language, Filename and Path are copied for every class.
            _fileName = _obj.Properties("Filename").Value
            _path = _obj.Properties("Path").Value

            ' The image-only fields are filled only when ClassId is CUClass.Image; for every other
            ' class they stay Nothing.
            If _obj.ClassId = CUClass.Image Then
                _largeFileName = _obj.Properties("L-Filename").Value
                ' Sizes are stored as strings, so callers must parse them before doing arithmetic.
                _height = _obj.Properties("L-height").Value
                _width = _obj.Properties("L-width").Value
                _height3 = _obj.Properties("image3-height").Value
                _width3 = _obj.Properties("image3-width").Value
                _height4 = _obj.Properties("image4-height").Value
                _width4 = _obj.Properties("image4-width").Value
            End If
        End If
    End Sub

    Public Property ObjId() As Integer
        Get
            Return _objId
        End Get
        Set(ByVal value As Integer)
            _objId = value
        End Set
    End Property


    Public Property ClassId() As Integer
        Get
            Return _classId
        End Get
        Set(ByVal value As Integer)
            _classId = value
        End Set
    End Property


    Public Property LanguageCode() As Integer
        Get
            Return _languageCode
        End Get
        Set(ByVal value As Integer)
            _languageCode = value
        End Set
    End Property


    Public Property FileName() As String
        Get
            Return _fileName
        End Get
        Set(ByVal value As String)
            _fileName = value
        End Set
    End Property


    Public Property Path() As String
        Get
            Return _path
        End Get
        Set(ByVal value As String)
            _path = value
        End Set
    End Property


    Public Property LargeFileName() As String
        Get
            Return _largeFileName
        End Get
        Set(ByVal value As String)
            _largeFileName = value
        End Set
    End Property


    ''' <summary>
    ''' Height and Width go with LargeFileName, read from the L- prefixed properties; Height3/Width3
    ''' and Height4/Width4 come from the image3 and image4 properties.
    ''' </summary>
    Public Property Height() As String
        Get
            Return _height
        End Get
        Set(ByVal value As String)
            _height = value
        End Set
    End Property


    Public Property Width() As String
        Get
            Return _width
        End Get
        Set(ByVal value As String)
            _width = value
        End Set
    End Property


    Public Property Height3() As String
        Get
            Return _height3
        End Get
        Set(ByVal value As String)
            _height3 = value
        End Set
    End Property

    Public Property Width3() As String
        Get
            Return _width3
        End Get
        Set(ByVal value As String)
            _width3 = value
        End Set
    End Property


    Public Property Height4() As String
        Get
            Return _height4
        End Get
        Set(ByVal value As String)
            _height4 = value
        End Set
    End Property


    Public Property Width4() As String
        Get
            Return _width4
        End Get
        Set(ByVal value As String)
            _width4 = value
        End Set
    End Property

#Region "Private"
    Private _objId As Integer
    Private _classId As Integer
    Private _languageCode As Integer
    Private _fileName As String
    Private _path As String
    Private _largeFileName As String
    Private _height As String
    Private _width As String

    Private _height3 As String
    Private _width3 As String
    Private _height4 As String
    Private _width4 As String
#End Region

End Class
