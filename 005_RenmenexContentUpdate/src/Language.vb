Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient

''' <summary>
''' Holds one language's name, id, directory and two publish flags behind simple properties, and
''' resolves a requested language id against the LANGUAGE table.
''' </summary>
Public Class Language
    Private mstrName As String
    Private mintId As Integer
    Private mstrDir As String
    ''' <summary>
    ''' Both publish flags start as True, so a new Language counts as published, directly and as a
    ''' child, until it is set otherwise.
    ''' </summary>
    Private mPublish As Boolean = True
    Private mPublishAsChild As Boolean = True

    Public Property Name() As String
        Get
            Return mstrName
        End Get
        Set(ByVal Value As String)
            mstrName = Value
        End Set
    End Property

    Public Property Id() As Integer
        Get
            Return mintId
        End Get
        Set(ByVal Value As Integer)
            mintId = Value
        End Set
    End Property

    Public Property Directory() As String
        Get
            Return mstrDir
        End Get
        Set(ByVal Value As String)
            mstrDir = Value
        End Set
    End Property

    Public Property Publish() As Boolean

        Get
            Return mPublish
        End Get
        Set(ByVal Value As Boolean)
            mPublish = Value
        End Set

    End Property

    Public Property PublishAsChild() As Boolean

        Get
            Return mPublishAsChild
        End Get
        Set(ByVal Value As Boolean)
            mPublishAsChild = Value
        End Set

    End Property

    ''' <summary>
    ''' No values are given, so German is 0 up to Spanish at 4.
    ''' </summary>
    Public Enum DefinedLanguageId As Integer
        German
        French
        Italian
        English
        Spanish
    End Enum


    ''' <summary>
    ''' An empty or Nothing id, or one that is not an active row in LANGUAGE, falls back to the
    ''' DefaultLanguage setting, or to "0" when that setting is empty. The result is returned as
    ''' a string.
    ''' </summary>
    Public Function GetActiveLanguage(ByVal languageID As String) As String
        ' Holds the fallback, and is overwritten by either the setting or the matched row.
        Dim defaultlanguage As String = "0"
        ' Or does not short-circuit, but VB string equality treats Nothing as "", so the second
        ' test is also True for Nothing and throws nothing.
        If languageID Is Nothing Or languageID = "" Then
            If Not (Utility.GetSettingValue("DefaultLanguage") = "") Then
                defaultlanguage = Utility.GetSettingValue("DefaultLanguage")
            End If
            Return defaultlanguage
        Else
            Dim myLangReader As SqlDataReader
            Dim sqlverify As String

            Dim mySqlParams(0) As SqlParameter

            ' The parameter's type is inferred from the String value, and the comparison with
            ' language_id is left to the server.
            mySqlParams(0) = New SqlParameter("@LanguageID", languageID)

            sqlverify = "SELECT TOP 1 language_id FROM LANGUAGE WHERE(language_id = @LanguageID AND active = 1)"
            ' Any exception from running the query happens before the Try, so it reaches the
            ' caller unlogged.
            myLangReader = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, sqlverify, mySqlParams)
            Try

            If myLangReader.Read() Then
                ' The id is returned as the table stores it, converted with ToString, not as the
                ' caller passed it.
                defaultlanguage = myLangReader.Item("language_id").ToString
            Else
                If Not (Utility.GetSettingValue("DefaultLanguage") = "") Then
                    defaultlanguage = Utility.GetSettingValue("DefaultLanguage")
                End If
            End If
            Finally
                ' Closing the reader ends the query in both branches, including when Read throws.
                myLangReader.Close()
            End Try

            Return defaultlanguage
        End If
    End Function
End Class
