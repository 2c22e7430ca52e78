' Loads one object property value as it stood at a given history timestamp, reading the
' obj_prop_value_hist and longtext_hist tables through SqlHelper readers. A Load overload stores
' the timestamp and then either takes the value from the caller or queries the newest history row
' at or before it. For language type 2 fields it can fall back to another language's value. Value
' and LongValue resolve later: Value re-reads by value id when empty, and LongValue follows the
' "LongText" marker into the long-text history. Every query filters on TimestampId, so it must be
' set through Load or the property before these reads.
Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient

Public Class CUPropertyHistory
    Inherits CUProperty


#Region " Eigenschaften "

    Dim mLookupParent As Integer = 0
    Dim mPropValue As String = ""
    ''' <summary>
    ''' "-1" marks the long value as not yet fetched, so for PropId 1 it is read at most once per
    ''' instance.
    ''' </summary>
    Dim mPropLongValue As String = "-1"
    ''' <summary>
    ''' Int32.MaxValue lets every "timestamp &lt;= TimestampId" filter pass, so an instance given no
    ''' timestamp reads the newest history row.
    ''' </summary>
    Dim mTimestampId As Int32 = Int32.MaxValue

    Public Property Value() As String
        Get
            ' An empty value triggers a query by Id on each read; getValue returns "" when nothing
            ' is found, so the lookup repeats until a non-empty value is stored.
            If mPropValue = "" Then mPropValue = getValue()
            ' A stored "-1" is shown to callers as an empty value.
            If mPropValue = "-1" Then mPropValue = ""
            Return mPropValue
        End Get
        Set(ByVal Value As String)
            mPropValue = Value
        End Set
    End Property

    Public ReadOnly Property LongValue() As String
        Get
            ' For PropId 1 the long text is read straight from longtext_hist and also replaces
            ' mPropValue, so Value afterwards returns the long text too.
            If PropId = 1 Then
                If mPropLongValue = "-1" Then mPropLongValue = GetLongValue(True)
                mPropValue = mPropLongValue
            Else
                ' For other fields, "-1" means read the plain history value first; if that or the
                ' stored value is the "LongText" marker, the real text is then taken from
                ' longtext_hist.
                If mPropValue = "-1" Then mPropValue = GetLongValue(False)
                If mPropValue = "LongText" Then mPropValue = GetLongValue(True)
            End If
            Return mPropValue
        End Get
    End Property

    Public Property TimestampId() As Int32
        Get
            Return mTimestampId
        End Get
        Set(ByVal Value As Int32)
            mTimestampId = Value
        End Set
    End Property

#End Region 'Eigenschaften

#Region " Interne Funktionen "

    ''' <summary>
    ''' Passes langType -1 so the full overload looks up the field's language type from its class
    ''' definition.
    ''' </summary>
    Public Overloads Sub Load(ByVal objId As Integer, _
                              ByVal propField As Integer, _
                              ByVal languageId As Integer, _
                              ByVal timestampId As Integer)
        Load(objId:=objId, _
               propField:=propField, _
               languageId:=languageId, _
               langType:=-1, _
               valueId:=-1, _
               valueText:="", _
               nameText:="", _
               timestampId:=timestampId)
    End Sub

    ''' <summary>
    ''' Uses the caller's language type but still queries the database for the value, since valueId
    ''' is -1.
    ''' </summary>
    Public Overloads Sub Load(ByVal objId As Integer, _
                              ByVal propField As Integer, _
                              ByVal languageId As Integer, _
                              ByVal langType As Integer, _
                              ByVal timestampId As Integer)
        Load(objId:=objId, _
               propField:=propField, _
               languageId:=languageId, _
               langType:=langType, _
               valueId:=-1, _
               valueText:="", _
               nameText:="", _
               timestampId:=timestampId)
    End Sub

    Public Overloads Sub Load(ByVal objId As Integer, _
                              ByVal propField As Integer, _
                              ByVal languageId As Integer, _
                              ByVal langType As Integer, _
                              ByVal valueId As Integer, _
                              ByVal valueText As String, _
                              ByVal nameText As String, _
                              ByVal timestampId As Integer)

        ' Stored first because each query below reads it through the TimestampId property.
        mTimestampId = timestampId


        ' A valueId other than -1 means the caller already holds the row, so the fields are filled
        ' without any database access.
        If valueId <> -1 Then
            PropId = propField
            Me.ObjId = objId
            Language = languageId
            Me.LangType = langType
            Name = nameText
            Id = valueId
            mPropValue = valueText
        Else
            Dim strSQL As String
            ' langType -1 asks for the field's lang_type as defined for the object's class in
            ' obj_class_prop_field.
            If langType = -1 Then
                strSQL = "SELECT obj_class_prop_field.lang_type" & _
                         ", obj_class_prop_field.inheritance_mode " & _
                         "FROM obj_class_prop_field " & _
                         "INNER JOIN obj ON obj_class_prop_field.obj_class_id = obj.obj_class_id " & _
                         "Where (Obj.obj_id = " & objId & ") " & _
                         "And (obj_class_prop_field.obj_prop_field_id = " & propField & ")"

                Dim drOther As SqlDataReader = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, strSQL)
                If drOther.Read Then
                    PropId = propField
                    Me.ObjId = objId
                    Language = languageId
                    ' VB names are case-insensitive, so this assigns the langType parameter, which
                    ' shadows the property; the next line copies it to the property, and the check
                    ' near the end of the method sees the looked-up value. With no matching row,
                    ' langType stays -1.
                    LangType = drOther("lang_type")
                    Me.LangType = langType
                End If
                drOther.Close()
            End If

            ' Picks the newest history row at or before the timestamp that is either
            ' language-neutral (lang_type 0 with language 0) or in the requested language.
            ' Example: language 2 rows at timestamps 30 and 45 with TimestampId 40 give the row at
            ' 30.
            strSQL = "SELECT top 1 obj_prop_value_hist.[value], " & _
                               "       obj_prop_value_hist.obj_prop_value_id, " & _
                               "       obj_prop_field.propertyname " & _
                               " FROM   obj_prop_value_hist " & _
                               "        INNER JOIN obj_prop_field " & _
                               "             ON  obj_prop_value_hist.obj_prop_field_id = obj_prop_field.obj_prop_field_id " & _
                               "        INNER JOIN obj_class_prop_field " & _
                               "             ON  obj_prop_field.obj_prop_field_id = obj_class_prop_field.obj_prop_field_id " & _
                               "        INNER JOIN obj " & _
                               "             ON  obj_prop_value_hist.obj_id = obj.obj_id " & _
                               "             AND obj_class_prop_field.obj_class_id = obj.obj_class_id " & _
                               " WHERE  (obj_prop_value_hist.obj_id = {0}) " & _
                               "        AND (obj_prop_value_hist.obj_prop_field_id = {1}) " & _
                               "        AND ( " & _
                               "                ( " & _
                               "                    obj_class_prop_field.lang_type = 0 AND obj_prop_value_hist.language_id = 0 " & _
                               "                ) " & _
                               "                OR (obj_prop_value_hist.language_id = {2})" & _
                               "        ) " & _
                               "        AND obj_prop_value_hist.fk_obj_hist_timestamp_id <={3} " & _
                               " ORDER BY obj_prop_value_hist.fk_obj_hist_timestamp_id desc"
            strSQL = String.Format(strSQL, objId, propField, languageId, TimestampId)
            Dim dr As SqlDataReader = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, strSQL)

            ' With no matching row, Name, Id and mPropValue keep whatever they held before.
            If dr.Read Then
                Name = dr("PropertyName").ToString()
                Id = dr("obj_prop_value_id")
                mPropValue = dr("value").ToString() & ""
            End If
            dr.Close()
        End If

        ' For language type 2 in a non-zero language, a blank or whitespace-only value falls back
        ' to an entry in any language.
        If langtype = 2 And Language > 0 Then
            If Trim(mPropValue) = "" And mPropValue <> "-1" Then
                ' Ordering by language_id, then timestamp descending, picks the lowest language id
                ' with a non-null value, newest first within it; language 0 rows at 10 and 20 plus
                ' a language 1 row at 35 give the row at 20.
                Dim strSQL As String = "SELECT top 1 obj_prop_value_hist.value FROM   obj_prop_value_hist " & _
                                       "        INNER JOIN obj_prop_field " & _
                                       "             ON  obj_prop_value_hist.obj_prop_field_id = obj_prop_field.obj_prop_field_id " & _
                                       "WHERE  (obj_prop_value_hist.obj_id = {0}) " & _
                                          "        AND (obj_prop_value_hist.obj_prop_field_id = {1})" & _
                                           "        AND (obj_prop_value_hist.value IS NOT NULL)" & _
                                           "        AND obj_prop_value_hist.fk_obj_hist_timestamp_id <={2} " & _
                                       "ORDER BY language_id, obj_prop_value_hist.fk_obj_hist_timestamp_id DESC"
                strSQL = String.Format(strSQL, objId, propField, TimestampId)
                Dim dr As SqlDataReader = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, strSQL)
                If dr.Read Then
                    mPropValue = dr("value").ToString() & ""
                End If
                dr.Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns "" when Id is below 0 or no row exists at or before the timestamp; Convert.ToString
    ''' turns a database null into "".
    ''' </summary>
    Private Function getValue() As String
        Dim result = ""
        If Id > -1 Then
            Dim strSQL As String = " SELECT top 1 value FROM obj_prop_value_hist " & _
                                   " WHERE obj_prop_value_id = {0} AND obj_prop_value_hist.fk_obj_hist_timestamp_id <={1} " & _
                                   " ORDER BY obj_prop_value_hist.fk_obj_hist_timestamp_id DESC "
            strSQL = String.Format(strSQL, Id, TimestampId)
            Dim dr As SqlDataReader = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, strSQL)

            If dr.Read Then
                result = Convert.ToString(dr("value")) & ""
            End If
            dr.Close()
        End If
        Return result
    End Function

    ''' <summary>
    ''' With onlyLongValue False, reads the plain history value first and only goes on to
    ''' longtext_hist when that value is the "LongText" marker; with True it goes straight to
    ''' longtext_hist.
    ''' </summary>
    Private Function GetLongValue(Optional ByVal onlyLongValue As Boolean = False) As String
        Dim result As String
        Dim strSql As String
        result = ""
        If Not onlyLongValue Then
            strSql = "SELECT TOP 1 VALUE " & _
                     " FROM   obj_prop_value_hist " & _
                     " WHERE  obj_prop_value_id =  " & Id & "" & _
                     "       AND fk_obj_hist_timestamp_id <=  " & TimestampId & " ORDER BY        fk_obj_hist_timestamp_id DESC"
            Dim drLongValue As SqlDataReader = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, strSql)

            If drLongValue.Read Then
                result = drLongValue("value").ToString & ""
            End If
            drLongValue.Close()
        End If
        If onlyLongValue Or result = "LongText" Then ' Now try to avoid longtext field rendering trouble
            ' Without a value id above 0 on a language type 2 field, the long text is reached
            ' through obj_prop_value for this object, field and language 0, then the newest
            ' longtext_hist row at or before the timestamp.
            If Id < 1 And LangType = 2 Then
                strSql = "SELECT top 1 longtext_hist.[value] " & vbCrLf & _
                         "FROM   obj_prop_value " & vbCrLf & _
                         "       INNER JOIN longtext_hist " & vbCrLf & _
                         "            ON  obj_prop_value.obj_prop_value_id = longtext_hist.obj_prop_value_id " & vbCrLf & _
                         "WHERE  (obj_prop_value.obj_id = {0}) " & vbCrLf & _
                         "       AND (obj_prop_value.obj_prop_field_id = {1}) " & vbCrLf & _
                         "       AND (obj_prop_value.language_id = 0) " & vbCrLf & _
                         "       AND fk_obj_hist_timestamp_id <={2} " & vbCrLf & _
                         "ORDER BY fk_obj_hist_timestamp_id DESC "
                strSql = String.Format(strSql, ObjId, PropId, TimestampId)
            Else
                ' Otherwise the long text is keyed directly by the value id, newest row at or
                ' before the timestamp.
                strSql = String.Format("SELECT TOP 1 value " & _
                                         "FROM   longtext_hist " & _
                                         "WHERE  obj_prop_value_id ={0} " & _
                                         "AND fk_obj_hist_timestamp_id <= {1} " & _
                                         "ORDER BY fk_obj_hist_timestamp_id DESC", Id, TimestampId)
            End If
            Dim drLongValue As SqlDataReader = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, strSql)
            If drLongValue.Read Then
                result = drLongValue("value").ToString & ""
            End If
            drLongValue.Close()
        End If
        ' Stays "" when neither query finds a row, or when the plain value is neither found nor
        ' the marker.
        Return result
    End Function

#End Region

End Class
