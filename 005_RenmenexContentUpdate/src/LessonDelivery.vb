' Creates or reuses the delivery record for one lesson of a course in one language, then records
' the course–lesson mapping and queues the lesson's recipients. The wrapped mail object supplies
' the course (its parent id), the lesson (its id), the language and the subject. DeliveryID is
' looked up lazily from NL_COURSE_LESSON and is cleared whenever the language changes, so
' CreateLessonDelivery must set the language before it reads DeliveryID. A delivery that already
' exists is reset to status 1 instead of being inserted again.
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data

Public Class LessonDelivery
    Inherits Delivery
    ''' <summary>
    ''' The same object passed to the base constructor, kept here to reach its ids, language and
    ''' properties.
    ''' </summary>
    Private mMail As Obj
    Private mLastLessonID As Integer

    Sub New(ByVal mail As Obj)
        MyBase.New(mail)
        mMail = mail
    End Sub

    Public ReadOnly Property CourseID() As Integer
        Get
            Return mMail.ParentId
        End Get
    End Property

    Public ReadOnly Property LessonID() As Integer
        Get
            Return mMail.Id
        End Get
    End Property
    Public Property LastLessonID() As Integer
        Get
            Return mLastLessonID
        End Get
        Set(ByVal value As Integer)
            mLastLessonID = value
        End Set
    End Property
    ''' <summary>
    ''' Reading returns the cached base value, or queries the mapping table when that value is 0. A
    ''' miss keeps 0, so every read repeats the query until a row exists or a value is assigned.
    ''' </summary>
    Public Overloads Property DeliveryID() As Integer
        Get
            If (MyBase.DeliveryID = 0) Then
                MyBase.DeliveryID = getDeliveryID()
            End If
            Return MyBase.DeliveryID
        End Get
        Set(ByVal value As Integer)
            MyBase.DeliveryID = value
        End Set
    End Property

    Public Property LanguageCode() As Integer
        Get
            Return mMail.LanguageCode
        End Get
        Set(ByVal value As Integer)
            mMail.LanguageCode = value
            ' Zero clears the cached id, so the next read looks up the delivery for the new
            ' language.
            DeliveryID = 0
        End Set
    End Property
    ' Lesson Delivery
    Public Sub CreateLessonDelivery(ByVal languageId As Integer)
        LanguageCode = languageId
        Caption = mMail.Properties("Subject").Value()
        ' With the language just set, this read runs the lookup; 0 means no delivery exists yet
        ' for this course, lesson and language.
        If (DeliveryID = 0) Then
            DeliveryID = InsertDelivery(mMail.Id, 0, mMail.Id, languageId, Caption, Status, Type)
        Else
            ' An existing delivery is reused, and only a delivery in status 3 is moved back to
            ' status 1.
            Me.SetDeliveryBack()


        End If
        ' These steps run after DeliveryID is settled, so the field updates, the mapping row and
        ' the recipient insert all target the same delivery; the mapping row is what later lookups
        ' find.
        UpdateField("Sender", mMail.Properties("Sender").Value, DeliveryID)
        UpdateField("Titel", Caption, DeliveryID)

        'Save in delivery course lesson table
        SaveCourseLesson()

        'insert in NL_DELIVERY_LESSON_CONTACT
        NrOfRecipients = InsertLessonContacts()

    End Sub

    Private Function InsertLessonContacts() As Integer
        ' VB array bounds are inclusive, so params(3) holds four parameters; the last one is
        ' output-only.
        Dim params(3) As SqlParameter
        params(0) = New SqlParameter("@Delivery_id", SqlDbType.Int)
        params(0).Value = DeliveryID

        params(1) = New SqlParameter("@LastLesson_id", SqlDbType.Int)
        params(1).Value = LastLessonID

        params(2) = New SqlParameter("@Lesson_id", SqlDbType.Int)
        params(2).Value = LessonID

        params(3) = New SqlParameter("@inserted", SqlDbType.Int)
        params(3).Direction = ParameterDirection.Output
        SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.StoredProcedure, "NL_InsertLessonDeliveryContacts", params)
        Return params(3).Value
    End Function

    Private Sub SaveCourseLesson()


        ' Records the course, lesson and language against this delivery with status 3. This is the
        ' row getDeliveryID reads on later runs.
        Dim params(4) As SqlParameter
        params(0) = New SqlParameter("@CourseID", SqlDbType.Int)
        params(0).Value = CourseID

        params(1) = New SqlParameter("@LessonID ", SqlDbType.Int)
        params(1).Value = LessonID

        params(2) = New SqlParameter("@LanguageID", SqlDbType.Int)
        params(2).Value = LanguageCode

        params(3) = New SqlParameter("@DeliveryID", SqlDbType.Int)
        params(3).Value = DeliveryID

        params(4) = New SqlParameter("@Status", SqlDbType.Int)
        params(4).Value = 3

        SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.StoredProcedure, "NL_SaveCourseLesson", params)
    End Sub

    ''' <summary>
    ''' Returns fk_delivery_id from the first matching NL_COURSE_LESSON row, or 0 when no row
    ''' matches.
    ''' </summary>
    Private Function getDeliveryID() As Integer
        Dim result As Integer = 0

        Dim oReader As SqlDataReader
        Dim sSql As String

        Dim params(2) As SqlParameter
        params(0) = New SqlParameter("@CourseID", SqlDbType.Int)
        params(0).Value = CourseID

        params(1) = New SqlParameter("@LessonID ", SqlDbType.Int)
        params(1).Value = LessonID

        params(2) = New SqlParameter("@LanguageID", SqlDbType.Int)
        ' Read from the mail directly rather than through LanguageCode; both give the same value.
        params(2).Value = mMail.LanguageCode

        sSql = "Select fk_delivery_id " & _
                "FROM NL_COURSE_LESSON " & _
                "WHERE fk_course_Id = @CourseID AND fk_lesson_id =@LessonID AND fk_language_id = @LanguageID  "

        oReader = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, sSql, params)

        If (oReader.Read()) Then
            result = oReader.Item("fk_delivery_id")
        End If
        oReader.Close()
        Return result
    End Function


    'Update Delivery Status to 1
    Private Sub SetDeliveryBack()
        ' Only a delivery currently in status 3 changes, and its processid is also set to 0. In
        ' any other status the update matches no row.
        Dim params(0) As SqlParameter
        params(0) = New SqlParameter("@DeliveryID", SqlDbType.Int)
        params(0).Value = DeliveryID

        Dim sSql As String = "Update NL_DELIVERY " & _
            "SET status = 1, processid =  0  " & _
            "Where status = 3 and delivery_id = @DeliveryID "

        SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, sSql, params)
    End Sub
End Class
