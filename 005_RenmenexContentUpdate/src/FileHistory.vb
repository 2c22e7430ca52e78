Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient

Public Class FileHistory
    Inherits File

    Private mCaption As String

    Private mProperties As PropertiesHistory


    Public Sub LoadDeleted(ByVal objectId As Integer)
        MyBase.LoadDeleted(objectId)
        mProperties = UtilHistory.LoadPropertiesForDeletedObject(Me)

    End Sub

    Public Sub LoadDeleted(ByVal objectId As Integer, ByVal timestampId As Integer)
        MyBase.LoadDeleted(objectId, timestampId)
        mProperties = UtilHistory.LoadPropertiesForDeletedObject(Me)

    End Sub

    Public Property Caption() As String
        Get
            mCaption = Properties("Caption").Value
            If mCaption Is Nothing Then
                mCaption = ""
            End If

            If HtmlEncode Then
                mCaption = EncodeToHtml(mCaption)
            End If

            Return mCaption
        End Get
        Set(ByVal Value As String)

            Properties("Caption").Value = Value
            mCaption = Value

        End Set
    End Property

    ''' <summary>
    ''' liefert den Tag wenn Caption vorhanden ist andernfalls wird ein leerstring zurückgeliefert  
    ''' </summary>
    Public ReadOnly Property Tag() As String
        Get
            Return makeTag()
        End Get
    End Property
    ''' <summary>
    ''' liefert den Dateinamen oder setzt den Dateinamen wenn Properties filename exisitert.
    ''' </summary>
    ''' <remarks>Property filename existiert</remarks>
    Public Property FileName() As String
        Get

            Return Properties("filename").Value
        End Get
        Set(ByVal Value As String)
            Properties("filename").Value = Value
        End Set
    End Property
    ''' <summary>
    ''' liefert  den Path der Datei
    ''' </summary>
    Public ReadOnly Property Path() As String
        Get
            Return PathInfo.Path
        End Get
    End Property
    ''' <summary>
    ''' liefert  den Pfad der Datei
    ''' </summary>
    Public Function GetLink() As String
        Return Me.Link
    End Function
    ''' <summary>
    ''' liefert Source der Datei
    ''' </summary>
    Public ReadOnly Property Src() As String
        Get
            Return PathInfo.Source
        End Get
    End Property

    ''' <summary>
    ''' liefert einen halbfertigen Tag z.B. <a href="fuss1.pdf" >Rückruf</a>
    ''' </summary>
    Private Function makeTag() As String

        If FileName <> "" Then
            Return "<a href='" & Src & "' >" & Caption & "</a>"
        Else
            Return ""
        End If
    End Function

    Public Function GetCubFileByPathAndName() As CubFile
        Try
            If FileName <> "" Then
                Dim lObj As New CubFile
                lObj.LoadByFilePath(Properties("TemplatePath").Value, FileName)
                Return lObj
            Else

                Return New CubFile
            End If

        Catch ex As Exception
            Return New CubFile
        End Try
    End Function
    Public Function GetCubFile() As CubFile
        Try


            Dim lObj As New CubFile
            lObj.LoadForFile(Id)
            Return lObj


        Catch ex As Exception
            Return New CubFile
        End Try
    End Function

    ''' <summary>
    ''' liefert alle Properties zum File
    ''' </summary>
    Public ReadOnly Property Properties() As PropertiesHistory
        Get
            If mProperties Is Nothing Then
                mProperties = UtilHistory.LoadProperties(Me)
            End If
            Return mProperties
        End Get
    End Property

End Class
