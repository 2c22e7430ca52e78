' Represents one object property value in one language, backed by the obj_prop_value and longtext
' tables, and reads and writes it through SqlHelper. An instance is filled either by Load, which
' runs its own queries, or by StoreDataAndGenerateSQLStatement followed by a PopulateData
' overload, which take ids and values from a reader the caller supplies. Value and LongValue fetch
' text on demand and cache it in mPropValue and mPropLongValue. Assigning Value calls saveValue,
' which can create the row, copy it to inheriting child objects, update it and record history, so
' Id, ObjId, Name and PropId must be set first.
Imports Microsoft.ApplicationBlocks.Data

Public Class CUProperty
    ''' <summary>
    ''' When mPropId equals this value the property is always stored as long text: saveValue sends
    ''' the full text as long text plus the first 500 characters as the short value, and LongValue
    ''' reads only the longtext table.
    ''' </summary>
    Const DB_PROPGUI_PROPVALID As Integer = 1
    ''' <summary>
    ''' Nothing means the value has not been read yet, and the Value getter then queries it. "-1" is
    ''' also treated as empty by the getters.
    ''' </summary>
    Private mPropValue As String = Nothing
    ''' <summary>
    ''' "-1" marks the long text as not yet fetched. It is only used when mPropId equals
    ''' DB_PROPGUI_PROPVALID.
    ''' </summary>
    Private mPropLongValue As String = "-1"
    ''' <summary>
    ''' A value of zero or less means no obj_prop_value row is known, and saveValue will try to
    ''' create one.
    ''' </summary>
    Private mId As Integer = -1
    Private mPropId As Integer
    Private mObjId As Integer
    Private mName As String
    Private mLanguage As Integer
    Private mLangType As Integer
    Private mInheritanceMode As Integer
    Private mUserId As Integer
    Private ReadOnly DEFAULT_LOOKUPPARENT_VALUE As Integer = -1
    ''' <summary>
    ''' Stays -1 when no lookup parent was found, which keeps BlockEditing false. Integer.TryParse
    ''' sets it to 0 when the text it is given cannot be parsed.
    ''' </summary>
    Private mLookupParent As Integer = DEFAULT_LOOKUPPARENT_VALUE
    Private mParentContainer As Container
    ''' <summary>
    ''' When False, saveValue will not create a missing obj_prop_value row and only updates an
    ''' existing one.
    ''' </summary>
    Private mIsCreateProperty As Boolean = True


    Private Function DumpData( _
      ByVal columns As DataColumnCollection, _
      ByVal reader As SqlClient.SqlDataReader) As String
        Dim sb As New List(Of String)
        For i As Integer = 0 To reader.VisibleFieldCount - 1
            sb.Add( _
                  String.Format( _
                    "'{0}': '{1}'{2}", _
                    reader.GetName(i), reader.GetValue(i), vbTab))
        Next
        Return String.Join(", ", sb.ToArray()) & vbNewLine
    End Function
#Region "Class Properties"
    Public Property Id() As Integer
        Get
            Return mId
        End Get
        Set(ByVal value As Integer)
            mId = value
        End Set
    End Property
    Public Property IsCreateProperty() As Boolean
        Get
            Return mIsCreateProperty
        End Get
        Set(ByVal value As Boolean)
            mIsCreateProperty = value
        End Set
    End Property
    Public Property Name() As String
        Get
            Return mName
        End Get
        Set(ByVal value As String)
            mName = value
        End Set
    End Property

    Public Property UserId() As Integer
        Get
            Return mUserId
        End Get
        Set(ByVal value As Integer)
            mUserId = value
        End Set
    End Property

    ''' <summary>
    ''' Reads the stored short value on first access and caches it. If the database returns "", that
    ''' empty string is cached and no further query is made.
    ''' </summary>
    Public Property Value() As String
        Get
            If mPropValue Is Nothing Then
                mPropValue = getValue()
            End If
            ' "-1" is treated as no value. Resetting the cache to Nothing makes the next read
            ' query the database again.
            If mPropValue = "-1" Then
                mPropValue = Nothing
            End If
            'is null or empty will return string.empty
            If String.IsNullOrEmpty(mPropValue) Then
                Return String.Empty
            End If
            Return mPropValue
        End Get
        Set(ByVal strValue As String)
            ' The database write runs before the cache is updated, so if saveValue throws, the
            ' cached value is left unchanged.
            saveValue(strValue)
            Me.SetValue(strValue)
        End Set
    End Property

    ''' <summary>
    ''' Updates only the cached copies and writes nothing to the database. Callers use it to seed a
    ''' value they already have.
    ''' </summary>
    Public Sub SetValue(ByVal val As String)
        mPropValue = val
        If mPropId = DB_PROPGUI_PROPVALID Then
            mPropLongValue = val
        End If
    End Sub

    ''' <summary>
    ''' For DB_PROPGUI_PROPVALID fields the full text is read only from longtext and is cached once.
    ''' For other fields the "LongText" marker in the short value means the real text is in
    ''' longtext. The result overwrites mPropValue, so later Value reads return the full text as
    ''' well.
    ''' </summary>
    Public ReadOnly Property LongValue() As String
        Get
            If mPropId = DB_PROPGUI_PROPVALID Then
                If mPropLongValue = "-1" Then
                    mPropLongValue = GetLongValue(True)
                End If
                mPropValue = mPropLongValue
            Else
                ' "-1" means nothing usable is cached. GetLongValue with no argument reads the
                ' short value first and then follows a "LongText" marker to the longtext table.
                If mPropValue = "-1" Then
                    mPropValue = GetLongValue
                End If
                If mPropValue = "LongText" Then
                    mPropValue = GetLongValue(True)
                End If
            End If

            'is null or empty will return string.empty
            If String.IsNullOrEmpty(mPropValue) Then
                Return String.Empty
            End If
            Return mPropValue
        End Get
    End Property

    Public Property LangType() As Integer
        Get
            Return mLangType
        End Get
        Set(ByVal Value As Integer)
            mLangType = Value
        End Set
    End Property
    Public Property InheritanceMode() As Integer
        Get
            Return mInheritanceMode
        End Get
        Set(ByVal Value As Integer)
            mInheritanceMode = Value
        End Set
    End Property
    Public Property PropId() As Integer
        Get
            Return mPropId
        End Get
        Set(ByVal Value As Integer)
            mPropId = Value
        End Set
    End Property
    Public Property ObjId() As Integer
        Get
            Return mObjId
        End Get
        Set(ByVal Value As Integer)
            mObjId = Value
        End Set
    End Property
    Public Property Language() As Integer
        Get
            Return mLanguage
        End Get
        Set(ByVal Value As Integer)
            mLanguage = Value
        End Set
    End Property
    ''' <summary>
    ''' True only when a lookup parent was found, that parent is a different object, and the
    ''' inheritance mode is not 1. Example: ObjId 10, lookup parent 7 and mode 0 give True. A lookup
    ''' parent of 10, or mode 1, gives False.
    ''' </summary>
    Public ReadOnly Property BlockEditing() As Boolean
        Get
            'Block content for editing if its inherited
            Dim blockEdit As Boolean = False
            If mLookupParent <> DEFAULT_LOOKUPPARENT_VALUE And _
                mObjId <> mLookupParent And mInheritanceMode <> 1 Then
                blockEdit = True
            End If
            Return blockEdit
        End Get
    End Property

    Public Property ParentContainer() As Container
        Get
            Return mParentContainer
        End Get
        Set(ByVal value As Container)
            mParentContainer = value
        End Set
    End Property
#End Region


    ''' <summary>
    ''' Passes -1 for the language type and the value id, so the full overload queries both from the
    ''' database.
    ''' </summary>
    Public Sub Load(ByVal objId As Integer, ByVal propField As Integer, ByVal languageId As Integer)
        Load(objId, propField, languageId, -1, -1, "", "", 0)
    End Sub

    ''' <summary>
    ''' Passes -1 for the value id, so the value row is always queried.
    ''' </summary>
    Public Sub Load(ByVal objId As Integer, ByVal propField As Integer, ByVal languageId As Integer, _
                    ByVal langType As Integer)
        Load(objId, propField, languageId, langType, -1, "", "", 0)
    End Sub

    ''' <summary>
    ''' A valueId other than -1 means the caller already holds the row: fields are copied from the
    ''' arguments without a value query. Otherwise the language type and the value row are read from
    ''' the database. Both paths then resolve the lookup parent when that setting is on and apply
    ''' the default-language fallback.
    ''' </summary>
    Public Sub Load(ByVal objId As Integer, ByVal propField As Integer, ByVal languageId As Integer, _
                    ByVal langType As Integer, _
                    ByVal valueId As Integer, _
                    ByVal valueText As String, _
                    ByVal nameText As String, _
                    ByVal inheritanceMode As Integer)

        Dim strSQL As String
        Dim sdr As SqlClient.SqlDataReader
        Dim sdrProp As SqlClient.SqlDataReader

        If valueId <> -1 Then
            mPropId = propField
            mObjId = objId
            mLanguage = languageId
            mLangType = langType
            mName = nameText
            mId = valueId
            mPropValue = valueText
            mInheritanceMode = inheritanceMode
        Else
            'GET: inheritance_mode and lang_type from obj_class_prop_field
            If langType = -1 Then
                strSQL = "SELECT obj_class_prop_field.lang_type, obj_class_prop_field.inheritance_mode " & _
                    "FROM obj_class_prop_field INNER JOIN " & _
                    "obj ON obj_class_prop_field.obj_class_id = obj.obj_class_id " & _
                    "Where (Obj.obj_id = " & objId & ") " & _
                    "And (obj_class_prop_field.obj_prop_field_id = " & propField & ")"

                sdr = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, strSQL)

                Try
                    If sdr.Read Then
                        mPropId = propField
                        mObjId = objId
                        mLanguage = languageId
                        mLangType = CType(sdr("lang_type"), Integer)
                        mInheritanceMode = CType(sdr("inheritance_mode"), Integer)
                    End If
                Finally
                    sdr.Close()
                End Try
            End If

            'GET ID + Name
            strSQL = "SELECT obj_prop_value.[value], " & _
                    "obj_prop_value.obj_prop_value_id, " & _
                    "obj_prop_field.propertyname  " & _
            "FROM obj_prop_value " & _
            "INNER JOIN obj_prop_field " & _
            vbTab & "ON obj_prop_value.obj_prop_field_id = obj_prop_field.obj_prop_field_id " & _
            "INNER JOIN obj_class_prop_field " & _
            vbTab & "ON obj_prop_field.obj_prop_field_id = obj_class_prop_field.obj_prop_field_id " & _
            "INNER JOIN obj ON obj_prop_value.obj_id = obj.obj_id " & _
            vbTab & "AND obj_class_prop_field.obj_class_id = obj.obj_class_id " & _
            "Where (obj_prop_value.obj_id = {0}) " & _
            vbTab & "And (obj_prop_value.obj_prop_field_id = {1} ) " & _
            vbTab & "And ((obj_class_prop_field.lang_type = 0 AND obj_prop_value.language_id = {3}) " & _
            vbTab & "Or (obj_prop_value.language_id = {2} ))"

            ' {3} is the default language and is only matched when the class field has lang_type
            ' 0. {2} is the requested language. Only the first row returned is used.
            strSQL = String.Format(strSQL, objId, propField, languageId, UtilCommon.GetSettingDefaultLanguage())

            sdrProp = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, strSQL)
            If sdrProp.Read Then
                mName = sdrProp.Item("PropertyName").ToString
                mId = CType(sdrProp.Item("obj_prop_value_id"), Integer)
                ' ToString turns a DBNull value into "", so a null value is cached as an empty
                ' string and not as Nothing.
                mPropValue = If(sdrProp.Item("value").ToString(), "")
            End If
            sdrProp.Close()
        End If

        'GET: Lookup parent for this property
        If UtilCommon.CheckUsingPropertyValueLookup Then
            strSQL = ";WITH tmp AS ( " & vbNewLine & _
             "                 SELECT obj_id, 0 AS sort " & vbNewLine & _
             "                 FROM   OBJ_PROP_VALUE " & vbNewLine & _
             "                 WHERE  obj_prop_value_id = {0} " & vbNewLine & _
             "                 UNION ALL  " & vbNewLine & _
             "                 SELECT parent_obj_id AS obj_id,1 AS sort " & vbNewLine & _
             "                 FROM   OBJ_RELATIONS " & vbNewLine & _
             "                 WHERE  child_obj_id = {1} " & vbNewLine & _
             "                        AND TYPE = 3 " & vbNewLine & _
             "             ) " & vbNewLine & _
             "SELECT TOP 1 obj_id FROM   tmp ORDER BY sort "
            strSQL = String.Format(strSQL, mId, mObjId)
            Dim re As SqlClient.SqlDataReader = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, strSQL)

            If re.Read Then
                If re.Item("obj_id") IsNot Nothing Then
                    Integer.TryParse(re.Item("obj_id").ToString, mLookupParent)
                End If
            End If
            re.Close()
        End If


        'GET Fallback value
        If mLangType = 2 And mLanguage <> UtilCommon.GetSettingDefaultLanguage AndAlso _
            Trim(mPropValue) = "" Then

            strSQL = "SELECT obj_prop_value.value, " & vbNewLine & _
                " case when obj_prop_value.language_id = {3} then " & vbNewLine & _
                " 2 -- use default language only when individual language not defined " & vbNewLine & _
                " else " & vbNewLine & _
                " 1 -- normally use the correct individual language " & vbNewLine & _
                " end as sortVal " & vbNewLine & _
                " FROM obj_prop_value " & vbNewLine & _
                " INNER JOIN obj_prop_field " & vbNewLine & _
                "   ON obj_prop_value.obj_prop_field_id = obj_prop_field.obj_prop_field_id " & vbNewLine & _
                " WHERE obj_prop_value.obj_id = {0} " & vbNewLine & _
                "   AND obj_prop_value.obj_prop_field_id = {1} " & vbNewLine & _
                "   AND obj_prop_value.value is Not Null " & vbNewLine & _
                "   AND ( obj_prop_value.language_id = {2} " & vbNewLine & _
                "   OR obj_prop_value.language_id = {3} ) " & vbNewLine & _
                " ORDER BY sortVal "

            ' sortVal 1 for the requested language sorts ahead of sortVal 2 for the default
            ' language. Example: language 3 with default 1 returns the language 3 row when one
            ' exists, otherwise the default-language row.
            strSQL = String.Format(strSQL, objId, propField, mLanguage, UtilCommon.GetSettingDefaultLanguage())

            sdr = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, strSQL)
            If sdr.Read Then
                mPropValue = If(sdr.Item("value").ToString(), "")
            End If
            sdr.Close()
        End If
    End Sub


    ''' <summary>
    ''' Reads only the first row, and treats every column as optional by checking the lowercased
    ''' column names first. It does not set mPropId, mObjId or mLanguage, so these must already be
    ''' set, for example by StoreDataAndGenerateSQLStatement.
    ''' </summary>
    Public Sub PopulateData(ByVal sdrProp As SqlClient.SqlDataReader)
        If sdrProp.HasRows Then
            Dim colNames As List(Of String) = getColumnsName(sdrProp)

            If sdrProp.Read Then
                If colNames.Contains("lang_type") AndAlso Not sdrProp.Item("lang_type") Is DBNull.Value Then
                    mLangType = CType(sdrProp.Item("lang_type"), Integer)
                End If

                If colNames.Contains("inheritance_mode") AndAlso Not sdrProp.Item("inheritance_mode") Is Nothing Then
                    mInheritanceMode = CType(sdrProp.Item("inheritance_mode"), Integer)
                End If

                If colNames.Contains("propertyname") AndAlso Not sdrProp.Item("propertyname") Is Nothing _
                    AndAlso Not String.IsNullOrEmpty(sdrProp.Item("propertyname").ToString) Then
                    mName = sdrProp.Item("propertyname").ToString
                End If

                ' A value id of 0 is ignored, so an id that is already set is kept.
                If colNames.Contains("obj_prop_value_id") AndAlso Not sdrProp.Item("obj_prop_value_id") Is DBNull.Value Then
                    If CType(sdrProp.Item("obj_prop_value_id"), Integer) <> 0 Then
                        mId = CType(sdrProp.Item("obj_prop_value_id"), Integer)
                    End If

                End If
                ' An empty or null value leaves the current mPropValue untouched instead of
                ' clearing it.
                If colNames.Contains("value") AndAlso Not sdrProp.Item("value") Is Nothing _
                    AndAlso Not String.IsNullOrEmpty(sdrProp.Item("value").ToString) Then

                    mPropValue = If(sdrProp.Item("value").ToString(), "")
                End If

                ' The lookup parent is taken from obj_id only when the row also carries
                ' obj_prop_value_id and obj_id is non-zero. Otherwise the -1 default is kept.
                If colNames.Contains("obj_prop_value_id") AndAlso colNames.Contains("obj_id") Then
                    If Not sdrProp.Item("obj_id") Is DBNull.Value Then
                        If CType(sdrProp.Item("obj_id"), Integer) <> 0 Then
                            Integer.TryParse(sdrProp.Item("obj_id").ToString, mLookupParent)
                        End If
                    End If
                End If
            End If

            colNames.Clear()
            colNames = Nothing
        End If
    End Sub


    ''' <summary>
    ''' Uses the reader's current row without calling Read, so the caller must position the reader
    ''' first. Every named column must be present. A DBNull value becomes "" and a DBNull obj_id
    ''' leaves the lookup parent unchanged.
    ''' </summary>
    Public Sub PopulateData(ByVal propReader As SqlClient.SqlDataReader, ByVal objId As Integer, _
                            ByVal userId As Integer, ByVal languageId As Integer)
        mUserId = userId
        mPropId = CType(propReader("obj_prop_field_id"), Integer)
        mObjId = objId
        mLanguage = languageId
        mLangType = CType(propReader("lang_type"), Integer)
        mName = propReader("propertyname").ToString
        mId = CType(propReader("obj_prop_value_id"), Integer)
        mInheritanceMode = CType(propReader("inheritance_mode"), Integer)
        mPropValue = ""
        If Not propReader("value") Is DBNull.Value Then
            mPropValue = propReader("value").ToString
        End If
        If Not propReader("obj_id") Is DBNull.Value Then
            Integer.TryParse(propReader("obj_id").ToString, mLookupParent)
        End If
    End Sub


    Public Function StoreDataAndGenerateSQLStatement(ByVal objId As Integer, ByVal propField As Integer, _
                  ByVal languageId As Integer, ByVal langType As Integer) As List(Of String)
        ' Passes -1 as the value id and "" as the value. Because "" is not Nothing, the Value
        ' getter will not query on its own until PopulateData fills the value.
        Return StoreDataAndGenerateSQLStatement(objId, propField, languageId, langType, -1, "", "", 0)
    End Function

    ''' <summary>
    ''' Stores the ids and the supplied values on the instance and returns EXEC statements in run
    ''' order, without running them. The language-type statement is added only when langType is -1,
    ''' and it comes first.
    ''' </summary>
    Public Function StoreDataAndGenerateSQLStatement(ByVal objId As Integer, ByVal propField As Integer, _
                   ByVal languageId As Integer, ByVal langType As Integer, _
                   ByVal valueId As Integer, _
                   ByVal valueText As String, _
                   ByVal nameText As String, _
                   ByVal inheritanceMode As Integer) As List(Of String)
        Dim sqlSections As New List(Of String)
        Dim strSQL As String = String.Empty
        mPropId = propField
        mObjId = objId
        mLanguage = languageId
        mLangType = langType
        mName = nameText
        mId = valueId
        mPropValue = valueText
        mInheritanceMode = inheritanceMode

        'GET: inheritance_mode and lang_type from obj_class_prop_field
        If langType = -1 Then
            strSQL = String.Format("EXEC [udsp_CU_Get_ObjectPropertyLanguageTypeAndInheritanceMode] {0},{1}", objId, propField)
            sqlSections.Add(strSQL)
        End If

        'GET ID + Name
        'Check for the Property Value overriding
        Dim tmp As Integer = 0
        ' The lookup setting is passed to the procedure as 1 or 0.
        If UtilCommon.CheckUsingPropertyValueLookup Then
            tmp = 1
        End If
        ' mLangType equals the langType argument here, so -1 is passed through when the type is
        ' still unknown.
        strSQL = String.Format("EXEC [udsp_CU_Get_ObjectPropertyValue] {0},{1},{2},{3},{4},{5}", objId, propField, _
                               languageId, _
                               UtilCommon.GetSettingDefaultLanguage(), mLangType, tmp)
        sqlSections.Add(strSQL)

        Return sqlSections


    End Function


    ''' <summary>
    ''' Splits the text into a short value of at most 500 characters and an optional long text.
    ''' Example: a field other than DB_PROPGUI_PROPVALID with 600 characters stores "LongText" as
    ''' the short value and the full text as long text. The same length on a DB_PROPGUI_PROPVALID
    ''' field stores the first 500 characters plus the full text. A 300-character value on another
    ''' field is stored short only, with an empty long text.
    ''' </summary>
    Private Sub saveValue(ByVal strValue As String)
        Dim longTextValue As String
        Dim savedInd As Boolean = False
        Dim isLongText As Boolean = False
        Dim maxLen As Integer = 500
        Dim smallTextValue As String
        Dim defaultLanguage As Integer = UtilCommon.GetSettingDefaultLanguage()

        ' Nothing is saved as "". Len(Nothing) is 0, so Substring is never reached for Nothing.
        longTextValue = If(strValue, "")
        smallTextValue = longTextValue
        If mPropId = DB_PROPGUI_PROPVALID Then
            isLongText = True
            If Len(strValue) > maxLen Then
                smallTextValue = strValue.Substring(0, maxLen)
            Else
                smallTextValue = longTextValue
            End If
        Else
            If Len(strValue) > maxLen Then
                smallTextValue = "LongText"
                isLongText = True
            End If
        End If

        ' Creates the row only when the object is known but the row is not, the name is set, and
        ' creation is allowed. The new id returned by udsp_Create_Property goes into mId, so the
        ' update below then writes the value to the new row.
        If mId <= 0 AndAlso mObjId > 0 Then
            If mName <> "" AndAlso IsCreateProperty Then
                'You got the lang_type but the objPropValue record does not exist
                'You create the new record and you want to turn it a long text!

                Dim param(3) As SqlClient.SqlParameter
                param(0) = New SqlClient.SqlParameter("@propertyName", SqlDbType.NVarChar, 100)
                param(0).Value = mName
                param(1) = New SqlClient.SqlParameter("@objId", SqlDbType.Int)
                param(1).Value = mObjId
                param(2) = New SqlClient.SqlParameter("@language_id", SqlDbType.Int)
                param(2).Value = mLanguage
                param(3) = New SqlClient.SqlParameter("@defaultLanguage", SqlDbType.Int)
                param(3).Value = defaultLanguage
                mId = CInt(SqlHelper.ExecuteScalar(Utility.ConnString, CommandType.StoredProcedure, _
                    "udsp_Create_Property", param))
                ' Child objects receive their own rows and the same value before this object's own
                ' row is updated.
                CreateInheritingProperty(mObjId, mName, longTextValue, smallTextValue, isLongText)

                savedInd = True
            End If
        End If

        If mId > 0 Then
            Dim param(5) As SqlClient.SqlParameter
            param(0) = New SqlClient.SqlParameter("@propValueId", SqlDbType.Int)
            param(0).Value = mId
            param(1) = New SqlClient.SqlParameter("@longTextValue", SqlDbType.NText)
            ' An empty long text is sent when the value fits in the short column.
            param(1).Value = IIf(isLongText, longTextValue, "")
            param(2) = New SqlClient.SqlParameter("@value", SqlDbType.NVarChar, maxLen)
            param(2).Value = smallTextValue
            param(3) = New SqlClient.SqlParameter("@userId", SqlDbType.Int)
            param(3).Value = mUserId
            param(4) = New SqlClient.SqlParameter("@objId", SqlDbType.Int)
            param(4).Value = mObjId
            param(5) = New SqlClient.SqlParameter("@isLongText", SqlDbType.Bit)
            param(5).Value = isLongText

            SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.StoredProcedure, _
                    "udsp_Update_Property", param)

            savedInd = True
        End If

        ' History is written only if a create or an update ran. The container overload is used
        ' only for a container with a positive Id.
        If savedInd Then
            If Not ParentContainer Is Nothing AndAlso ParentContainer.Id > 0 Then
                UtilHistory.PropertyHistory.MakeProperty(Me, UtilHistory.HistoryActivities.Updated, ParentContainer)
            Else
                UtilHistory.PropertyHistory.MakeProperty(Me)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sends the same parameters as the update step in saveValue, but for any row. Errors are
    ''' logged and swallowed, so one failing child does not stop CreateInheritingProperty's loop.
    ''' </summary>
    Private Sub UpdateProperty(ByVal obj_prop_value_id As Integer, ByVal obj_id As Integer, _
        ByVal longTextValue As String, ByVal val As String, ByVal isLongText As Boolean)

        Dim maxChar As Integer = 500
        Dim param(5) As SqlClient.SqlParameter

        Try
            param(0) = New SqlClient.SqlParameter("@propValueId", SqlDbType.Int)
            param(0).Value = obj_prop_value_id
            param(1) = New SqlClient.SqlParameter("@longTextValue", SqlDbType.NText)
            param(1).Value = IIf(isLongText, longTextValue, "")
            param(2) = New SqlClient.SqlParameter("@value", SqlDbType.NVarChar, maxChar)
            param(2).Value = val
            param(3) = New SqlClient.SqlParameter("@userId", SqlDbType.Int)
            param(3).Value = mUserId
            param(4) = New SqlClient.SqlParameter("@objId", SqlDbType.Int)
            param(4).Value = obj_id
            param(5) = New SqlClient.SqlParameter("@isLongText", SqlDbType.Bit)
            param(5).Value = isLongText

            SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.StoredProcedure, _
                    "udsp_Update_Property", param)

        Catch ex As Exception
            DevLog.Write("CUProperty.UpdateProperty", "Property.vb", _
                         String.Format("obj_prop_value_id={0}, obj_id={1}", obj_prop_value_id, obj_id), _
                      ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Returns 0 when the stored procedure throws, after logging the error. It uses this instance's
    ''' mLanguage, not the child's language.
    ''' </summary>
    Private Function CreateProperty(ByVal propName As String, ByVal obj_id As Integer) As Integer
        Dim id As Integer = 0

        Try
            Dim defaultLanguage As Integer = UtilCommon.GetSettingDefaultLanguage()
            Dim param(3) As SqlClient.SqlParameter
            param(0) = New SqlClient.SqlParameter("@propertyName", SqlDbType.NVarChar, 100)
            param(0).Value = propName
            param(1) = New SqlClient.SqlParameter("@objId", SqlDbType.Int)
            param(1).Value = obj_id
            param(2) = New SqlClient.SqlParameter("@language_id", SqlDbType.Int)
            param(2).Value = mLanguage
            param(3) = New SqlClient.SqlParameter("@defaultLanguage", SqlDbType.Int)
            param(3).Value = defaultLanguage
            id = CInt(SqlHelper.ExecuteScalar(Utility.ConnString, CommandType.StoredProcedure, _
                "udsp_Create_Property", param))

        Catch ex As Exception
            DevLog.Write("CUProperty.CreateProperty", "Property.vb", _
                         String.Format("propName={0}, obj_id={1}", propName, obj_id), _
                      ex.ToString)
        End Try
        Return id
    End Function

    ''' <summary>
    ''' Finds the objects linked to parentId as children through type 3 relations. For each one it
    ''' creates a row for propName and writes the same short and long values. Only the direct
    ''' children returned by this query are handled, and the reader is always closed in Finally.
    ''' </summary>
    Private Sub CreateInheritingProperty(ByVal parentId As Integer, ByVal propName As String, _
                                         ByVal longTextValue As String, ByVal val As String, _
                                         ByVal isLongText As Boolean)
        Dim strSQL As String
        Dim childId As Integer
        Dim objPropValueID As Integer
        Dim reader As SqlClient.SqlDataReader = Nothing

        Try
            strSQL = " SELECT obj.obj_id FROM obj_relations INNER JOIN obj ON obj_relations.child_obj_id = obj.obj_id WHERE obj_relations.type = 3 AND obj_relations.parent_obj_id = " & parentId
            reader = Utility.getReader(strSQL)

            Do While reader.Read

                childId = reader.GetInt32(reader.GetOrdinal("obj_id"))
                objPropValueID = CreateProperty(propName, childId)
                UpdateProperty(objPropValueID, childId, longTextValue, val, isLongText)

                'ok you get childid and update it with all inheriting container's property
            Loop
        Catch ex As Exception
            ' childId holds the last child read, so the log points at the object being processed
            ' when the error occurred.
            DevLog.Write("CUProperty.CreateInheritingProperty", "Property.vb", _
                         String.Format("propName={0}, parentId={1}, childId={2}", propName, parentId, childId), _
                      ex.ToString)
        Finally
            If Not reader Is Nothing Then
                reader.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Reads only the short column, so for long values it returns the "LongText" marker or the
    ''' first 500 characters. It returns "" when mId is not positive or the row is missing, and
    ''' Convert.ToString turns DBNull into "".
    ''' </summary>
    Private Function getValue() As String
        Dim strSQL As String
        Dim sdr As SqlClient.SqlDataReader
        Dim val As String = ""
        If mId > 0 Then
            strSQL = " SELECT value FROM obj_prop_value  WHERE obj_prop_value_id = " & mId
            sdr = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, strSQL)
            If sdr.Read Then
                val = If(Convert.ToString(sdr.Item("value")), "")
            End If
            sdr.Close()
        End If
        Return val
    End Function

    ''' <summary>
    ''' Unless onlyLongValue is set, it reads the short value first and queries longtext only when
    ''' that value is the "LongText" marker. If the longtext row is missing, the short value,
    ''' possibly the marker itself, is returned unchanged.
    ''' </summary>
    Private Function GetLongValue(Optional ByVal onlyLongValue As Boolean = False) As String
        Dim strSQL As String
        Dim sdr As SqlClient.SqlDataReader
        Dim val As String = ""

        If Not onlyLongValue Then
            strSQL = " SELECT value FROM obj_prop_value  WHERE obj_prop_value_id = " & mId
            sdr = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, strSQL)
            If sdr.Read Then
                val = If(sdr.Item("value").ToString, "")
            End If
            sdr.Close()
        End If

        If onlyLongValue Or val = "LongText" Then
            ' With no row id and lang_type 2, the long text is taken from the default language row
            ' of the same object and field.
            If mId < 1 And mLangType = 2 Then
                strSQL = " SELECT longtext.[value] FROM obj_prop_value " & _
                            "INNER JOIN longtext ON obj_prop_value.obj_prop_value_id = longtext.obj_prop_value_id " & _
                            "Where (obj_prop_value.obj_id = {0}) And (obj_prop_value.obj_prop_field_id = {1}) " & _
                            "And (obj_prop_value.language_id = {2})"
                strSQL = String.Format(strSQL, mObjId, mPropId, UtilCommon.GetSettingDefaultLanguage())
            Else
                strSQL = If(" SELECT value FROM longtext WHERE obj_prop_value_id = " & mId, "")
            End If


            sdr = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, strSQL)

            If sdr.Read Then
                val = If(sdr.Item("value").ToString, "")
            End If
            sdr.Close()
        End If

        Return val

    End Function

    ''' <summary>
    ''' Lowercases the names so that PopulateData can test for columns with lowercase literals.
    ''' </summary>
    Private Function getColumnsName(ByVal reader As SqlClient.SqlDataReader) As List(Of String)
        Dim sb As New List(Of String)
        For i As Integer = 0 To reader.VisibleFieldCount - 1
            sb.Add(reader.GetName(i).ToLower())
        Next
        Return sb
    End Function

End Class
