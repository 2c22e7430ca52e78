''' <summary>
''' Named collection of CUPropertyHistory objects. Unlike Properties, it keeps no SQL cache and
''' loads each entry directly.
''' </summary>
Public Class PropertiesHistory
    Inherits CUCollection

    Private mObjId As Integer
    Private mLanguageId As Integer
    ' Userid is necessary for anonymous users in a web-context
    ' We cannot use ContactId, because ContactId works only for logged in Users
    Private mUserId As Integer

    Public Overloads Function Add(ByVal propertyName As String, ByVal propertyId As Integer, ByVal objId As Integer, _
        ByVal languageId As Integer, ByVal langType As Integer, ByVal valueId As Integer, _
        ByVal valueText As String, ByVal timestampId As Integer) As CUPropertyHistory

        Dim objProp As New CUPropertyHistory

        ' ObjId and LanguageId are overwritten on every call, even when the name is rejected
        ' below.
        mObjId = objId
        mLanguageId = languageId

        If Not (valueId = -1) Then
            ' Zugelassen ist nur ein ValueText oder eine ValueId
            objProp.Load(objId, propertyId, languageId, langType, valueId, valueText, propertyName, timestampId)
            objProp.UserId = mUserId
        Else
            objProp.Load(objId, propertyId, languageId, langType, timestampId)
            objProp.UserId = mUserId
        End If
        ' If the base Add rejects the name with ArgumentException, the error is ignored. The
        ' earlier entry stays, and the returned object is not in the collection.
        Try
            Add(objProp, propertyName)
        Catch ex As ArgumentException

        End Try

        Return objProp
    End Function

    ' Gibt das Property mit der angegebenen PropertyNr zurück
    Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As CUPropertyHistory
        Get
            Return DirectCast(MyBase.Item(index), CUPropertyHistory)
        End Get
    End Property

    ' Gibt das Property mit dem angegebenen Namen zurück
    Default Public Overloads ReadOnly Property Item(ByVal key As String) As CUPropertyHistory
        Get
            Dim p As CUPropertyHistory

            ' A missing name yields an unattached placeholder built from the current ObjId,
            ' LanguageId and key.
            Try
                p = DirectCast(MyBase.Item(key), CUPropertyHistory)
            Catch ex As ArgumentException
                p = New CUPropertyHistory
                p.ObjId = mObjId
                p.Name = key
                p.Language = mLanguageId
            End Try
            Return p
        End Get
    End Property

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

    Friend Sub AddProperty(ByRef objProp As CUPropertyHistory, ByVal propertyName As String)
        MyBase.Add(objProp, propertyName)
    End Sub


    ' Erzeugt eine Kopie vom übergebenen Properties-Objekt
    Public Function Clone() As PropertiesHistory
        ' The copy holds the same CUPropertyHistory instances. ObjId, LanguageId and UserId are
        ' copied as well.
        Dim objOldProp As CUPropertyHistory
        Dim objNew As New PropertiesHistory
        objNew.ObjId = mObjId
        objNew.LanguageId = mLanguageId
        objNew.UserId = mUserId

        For Each objOldProp In Me
            objNew.AddProperty(objOldProp, objOldProp.Name)
        Next
        Return objNew
    End Function

End Class
