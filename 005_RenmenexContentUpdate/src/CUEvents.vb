Imports System.Data.SqlClient 

''' <summary>
''' <para>Summary of CUEvents.</para>
''' </summary>
Public Class CUEvents
    Inherits CUCollection

    ''' <summary>
    ''' Starts as a blank Obj. Events built through the CUClass constructor are bound to this blank
    ''' object, not to a real one.
    ''' </summary>
    Private mEventObj As New Obj
    Private mCol As Collection

    ''' <summary>
    ''' <para>constructor</para>
    ''' </summary>
    ''' <param name="cuClass">CUClass</param>
    Public Sub New(ByVal cuClass As CUClass)
        loadClassEvents(cuClass)
    End Sub
    Public Sub New(ByVal eventObj As Obj)
        ' Checked before loading, because the class id is read from eventObj.
        If eventObj Is Nothing Then Throw New System.ArgumentNullException("eventObj")
        Me.mEventObj = eventObj
        loadClassEvents(eventObj.ClassId)
    End Sub
    ''' <summary>
    ''' <para>property get return cuEvent object</para>
    ''' </summary>
    ''' <param name="index">int</param>
    ''' <returns>cuEvent</returns>
    Default Public ReadOnly Property Item(ByVal index As Integer) As CUEvent
        Get
            Return CType(MyBase.Item(index), CUEvent)
        End Get
    End Property
    ''' <summary>
    ''' <para>property get retun cuEvent object</para>
    ''' </summary>
    ''' <param name="key">string</param>
    ''' <returns>cuEvent</returns>
    Default Public ReadOnly Property Item(ByVal key As String) As CUEvent
        Get
            Try
                Return CType(MyBase.Item(key), CUEvent)
            Catch e As ArgumentException
                Dim cuEv As New CUEvent
                If Me.mEventObj IsNot Nothing Then
                    cuEv.Obj = Me.mEventObj
                End If
                Return cuEv
            End Try
        End Get
    End Property


    ''' <summary>
    ''' <para>Sub to load class Events Object</para>
    ''' </summary>
    ''' <param name="cuClassId">int</param>
    Private Sub loadClassEvents(ByVal cuClassId As Integer)
        ' Open Database Object reader
        Dim rs As SqlDataReader = Utility.getReader("SELECT event_id, eventname FROM EVENT WHERE (class_id = " & cuClassId & ")")
        While rs.Read
            ' Each event is keyed by its eventname, so name lookups through the string indexer use
            ' the database spelling.
            Dim classEvent As New CUEvent(CInt(rs("event_id")), rs("eventname").ToString)
            If Me.mEventObj IsNot Nothing Then
                classEvent.Obj = Me.mEventObj
            End If
            Add(classEvent, rs("eventname").ToString)
        End While
        ' Close the Database Object reader
        rs.Close()
    End Sub

    ''' <summary>
    ''' Linear scan that compares each event Id with the given CU_EVENT value.
    ''' </summary>
    Public Function IsEventExist(ByVal eventId As CUEvent.CU_EVENT) As Boolean
        For Each classEvent As CUEvent In Me
            If classEvent.Id = eventId Then
                Return True
            End If
        Next
        Return False
    End Function

End Class
