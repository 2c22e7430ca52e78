' Holds the languages available to an object, keyed by name, and remembers which one is active.
' Load calls the udsp_GetLanguages stored procedure for an object id and adds each row. It marks
' the row whose id equals the active id, and copies the directory and, for a non-zero object id,
' the publish flags.
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data

Public Class Languages
    Inherits CUCollection

    Private mActiveLanguage As Language

    Public Overloads Function Add(ByVal name As String, ByVal id As Integer) As Language
        Dim mylanguage As New Language
        mylanguage.Name = name
        mylanguage.Id = id

        Try
            ' A duplicate name raises ArgumentException, which is ignored. The new Language is
            ' returned but is not part of the collection.
            Add(mylanguage, name)
        Catch ex As ArgumentException
            ' ignore
        End Try
        Return mylanguage

    End Function

    Public ReadOnly Property ActiveLanguage() As Language
        Get
            Return mActiveLanguage
        End Get
    End Property

    Default Public Shadows ReadOnly Property Item(ByVal index As Integer) As Language
        Get
            Return MyBase.Item(index)
        End Get
    End Property

    Default Public Shadows ReadOnly Property Item(ByVal indexKey As String) As Language
        Get
            Dim mylang As Language
            Try
                mylang = MyBase.Item(indexKey)
            Catch ex As ArgumentException
                ' An unknown key returns a new Language instead of throwing.
                mylang = New Language
            End Try
            Return mylang

        End Get
    End Property


    Public Sub Load(ByVal objectId As Integer)
        Dim activelang As Nullable(Of Integer) = Nothing
        Dim tmpid As Integer
        ' A missing or non-numeric active language falls back to 0, so no row is marked active
        ' unless one has id 0.
        If Integer.TryParse((New Language).GetActiveLanguage(Nothing), tmpid) Then
            activelang = tmpid
        End If

        Load(objectId, If(activelang, 0))
    End Sub

    Public Sub Load(ByVal aObjectId As Integer, ByVal aActiveLangId As Integer)
        Dim myLangReader As SqlClient.SqlDataReader
        Dim myLang As Language
        Dim myParams As SqlParameter() = New SqlParameter(0) {}
        myParams(0) = New SqlParameter("@obj_id", SqlDbType.Int)
        myParams(0).Value = aObjectId
        myLangReader = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.StoredProcedure, "udsp_GetLanguages", myParams)
        While myLangReader.Read()
            myLang = Add(myLangReader.Item("name").ToString, myLangReader.Item("language_id"))

            ' When two rows share the active id, the last one read wins.
            If myLang.Id = aActiveLangId Then
                mActiveLanguage = myLang
            End If
            ' Appending an empty string makes sure Directory is never Nothing.
            myLang.Directory = myLangReader.Item("dir").ToString() & ""
            ' The integer is converted to Boolean, so the publish flags are read for any non-zero
            ' object id and left unset when the id is 0.
            If aObjectId Then
                myLang.Publish = myLangReader.Item("Publish")
                myLang.PublishAsChild = myLangReader.Item("PublishAsChild")
            End If
        End While
        myLangReader.Close()
        myLang = Nothing
    End Sub
End Class
