Imports System.Collections.Generic

''' <summary>
''' Named collection of CUProperty objects for one object and language. Names are the keys, and each
''' added name also gets an entry in cachedSqlStatement.
''' </summary>
Public Class Properties
    Inherits CUCollection

    Private mObjId As Integer
    Private mLanguageId As Integer
    ' Userid is necessary for anonymous users in a web-context
    ' We cannot use ContactId, because ContactId works only for logged in Users
    Private mUserId As Integer

    ' Dictionary, where the String is the propertyname and List(Of String) represents the sql strings
    ' generated for that property
    Public cachedSqlStatement As New Dictionary(Of String, List(Of String))

    Public Overloads Function Add(ByVal propertyName As String, ByVal propertyId As Integer, ByVal objId As Integer, _
        ByVal languageId As Integer, ByVal langType As Integer, ByVal valueId As Integer, _
        ByVal valueText As String, ByVal inheritanceMode As Integer) As CUProperty

        Dim objProp As New CUProperty

        ' If the name is already present, the collection and cache stay untouched and the returned
        ' CUProperty is a fresh one that the collection does not hold.
        If Not Contains(propertyName) Then
            mObjId = objId
            mLanguageId = languageId

            ' A valueId of -1 means no value is given, so the shorter overload is used.
            If Not (valueId = -1) Then
                ' Zugelassen ist nur ein ValueText oder eine ValueId
                cachedSqlStatement(propertyName) = objProp.StoreDataAndGenerateSQLStatement(objId, propertyId, languageId, langType, valueId, valueText, propertyName, inheritanceMode)
                objProp.UserId = mUserId
            Else
                cachedSqlStatement(propertyName) = objProp.StoreDataAndGenerateSQLStatement(objId, propertyId, languageId, langType)
                objProp.UserId = mUserId
            End If

            Add(objProp, propertyName)
        End If

        Return objProp
    End Function

    ' Gibt das Property mit der angegebenen PropertyNr zurück
    Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As CUProperty
        Get
            Return DirectCast(MyBase.Item(index), CUProperty)
        End Get
    End Property


    ' Gibt das Property mit dem angegebenen Namen zurück
    Default Public Overloads ReadOnly Property Item(ByVal key As String) As CUProperty
        Get
            Dim p As CUProperty

            ' A missing name yields a placeholder filled from the current ObjId, LanguageId and
            ' key. It is not added to the collection.
            Try
                p = DirectCast(MyBase.Item(key), CUProperty)
            Catch ex As ArgumentException
                p = New CUProperty
                p.ObjId = mObjId
                p.Name = key
                p.Language = mLanguageId
            End Try
            Return p
        End Get
    End Property

    ''' <summary>
    ''' Returns the first match by PropId, or Nothing if none matches.
    ''' </summary>
    Public Function FindByPropID(ByVal ID As Integer) As CUProperty

        For Each objProp As CUProperty In Me
            If objProp.PropId = ID Then
                Return objProp
            End If
        Next

        Return Nothing

    End Function

    Public Property ObjId() As Integer
        Get
            Return mObjId
        End Get
        Set(ByVal Value As Integer)
            mObjId = Value
        End Set
    End Property

    Public Property LanguageId() As Integer
        Get
            Return mLanguageId
        End Get
        Set(ByVal Value As Integer)
            mLanguageId = Value
        End Set
    End Property

    Public Property UserId() As Integer
        Get
            Return mUserId
        End Get
        Set(ByVal Value As Integer)
            mUserId = Value
        End Set
    End Property

    Friend Sub AddProperty(ByRef objProp As CUProperty, ByVal propertyName As String)
        MyBase.Add(objProp, propertyName)
    End Sub

    ' Erzeugt eine Kopie vom übergebenen Properties-Objekt
    Public Function Clone() As Properties
        ' The copy holds the same CUProperty instances. ObjId, LanguageId and UserId are copied as
        ' well; cachedSqlStatement is not carried over.
        Dim objOldProp As CUProperty
        Dim objNew As New Properties
        objNew.ObjId = mObjId
        objNew.LanguageId = mLanguageId
        objNew.UserId = mUserId

        For Each objOldProp In Me
            objNew.AddProperty(objOldProp, objOldProp.Name)
        Next
        Return objNew
    End Function

End Class
