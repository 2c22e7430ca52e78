Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient

''' <summary>
''' Represents a stored file object built on Obj, with its file name kept in the Properties entry
''' "filename", which drives most other members. Tag turns Src and Caption into an HTML anchor. The
''' two CubFile getters load the related CubFile either by the "TemplatePath" property plus the name
''' or by Id. IsValid pairs a non-empty name with a database check through the stored procedure
''' udsp_CheckFileContentExist. The CubFile getters turn any failure into an empty CubFile, while
''' the content check lets database errors reach the caller.
''' </summary>
Public Class File
    Inherits Obj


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

        ' Only FileName is tested; Caption and Src are inserted as they are, so an empty Caption
        ' still yields an anchor with empty link text.
        If FileName <> "" Then
            Return "<a href='" & Src & "' >" & Caption & "</a>"
        Else
            Return ""
        End If
    End Function

    Public Function GetCubFileByPathAndName() As CubFile
        Try
            ' An empty FileName skips the lookup. Both this branch and the Catch return an
            ' unloaded CubFile, so a caller cannot tell a missing name from a failed load.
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

    Public Function IsValid() As Boolean

        ' AndAlso keeps the database round trip from happening when FileName is Nothing or empty.
        Return Not String.IsNullOrEmpty(FileName) AndAlso IsFileContentExist()

    End Function

    Public Function IsFileContentExist() As Boolean

        Dim lConnection As New SqlConnection(Utility.ConnString)
        Try
            Dim lArPm(1) As SqlParameter
            lArPm(0) = New SqlParameter("@fileObjId", SqlDbType.Int)
            lArPm(0).Value = Id

            Dim lPmExists As New SqlParameter("@exists", SqlDbType.Bit)
            lPmExists.Direction = ParameterDirection.Output
            lArPm(1) = lPmExists

            lConnection.Open()
            Dim lCmd As New SqlCommand("udsp_CheckFileContentExist", lConnection)
            lCmd.CommandTimeout = 2000
            lCmd.CommandType = CommandType.StoredProcedure
            lCmd.Parameters.AddRange(lArPm)
            lCmd.ExecuteNonQuery()

            ' Relies on the procedure assigning @exists, because Convert.ToBoolean throws on a
            ' DBNull value.
            Return Convert.ToBoolean(lPmExists.Value)

        Catch ex As Exception
            ' Rethrows with the original stack; the Finally block still closes the connection
            ' before the exception leaves the method.
            Throw
        Finally
            If lConnection IsNot Nothing Then
                lConnection.Close()
            End If
        End Try

    End Function
End Class
