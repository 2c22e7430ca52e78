' Records and reads the audit history of content objects in the database. Writers for objects,
' properties, relations, groups, languages, workflows and category links each check the
' UsingObjHistory setting and resolve the acting contact through GetCurrentContactId. They then
' pass an activity code from HistoryActivities to a stored procedure, or to an INSERT…SELECT that
' copies live rows into history tables. Readers rebuild an object's properties at a given
' timestamp, list timestamps, list live and deleted children of a container at a timestamp, and
' build an icon tooltip for the latest edit. Object and property writers take a parent container
' id, which falls back to the object's own id when the lookup gives 0.
Imports Renmenex.Labelling
Imports System.Threading

''' <summary>
''' Holds only shared members; the nested classes group the writers by what they record, and all of
''' them use the setting check and contact lookup defined here.
''' </summary>
Public NotInheritable Class UtilHistory

    ''' <summary>
    ''' Codes written to the activity_history columns and compared against parsed integers in
    ''' GetEditedInformation, so the numeric values must stay as they are to match stored rows.
    ''' </summary>
    Public Enum HistoryActivities
        Inserted = 1
        Updated = 2
        Deleted = 3
        Reverted = 4
    End Enum

    ''' <summary>
    ''' Every writer in the nested classes checks this before writing, so turning the setting off
    ''' makes them skip their history calls; the setting is read on each call, not cached here.
    ''' </summary>
    Public Shared Function UsingHistory() As Boolean
        Return UtilCommon.IsSettingTrue("UsingObjHistory")
    End Function

    Public Shared Function ShowPartHistory() As Boolean
        Return UtilCommon.IsSettingTrue("ShowPartHistory")
    End Function

    ''' <summary>
    ''' Walks up the in-memory parent chain and returns, as a new Container built from its id, the
    ''' nearest container at or above value for which UtilCommon.IsCUEntry and IsMasterEntry are
    ''' both False and whose ContainerType property is not "1". For a non-container the walk
    ''' continues while the parent has a positive ClassId, and ends with an empty Container when it
    ''' reaches a parent whose ClassId is 0 or below.
    ''' </summary>
    Public Shared Function GetParentContainer(ByVal value As Obj) As Container
        If value.ClassId = CUClass.Container Then
            ' A container that fails any of the three tests is skipped and the search moves on to
            ' its parent.
            If Not UtilCommon.IsCUEntry(value) AndAlso Not UtilCommon.IsMasterEntry(value) _
                    AndAlso value.Properties("ContainerType").Value <> "1" Then
                Return New Container(value.Id)
            Else
                Return UtilHistory.GetParentContainer(value.Parent)
            End If
        Else
            If value.Parent.ClassId > 0 Then
                Return UtilHistory.GetParentContainer(value.Parent)
            Else
                Return New Container()
            End If
        End If
    End Function

    ''' <summary>
    ''' Forwards the object's id and class id to the database lookup below.
    ''' </summary>
    Public Shared Function GetParentContainerId(obj As Obj) As Integer
        Return GetParentContainerId(obj.Id, obj.ClassId)
    End Function

    ''' <summary>
    ''' Asks the scalar function dbo.udfnc_GetParentContainerId for the object's parent container,
    ''' passing the default language for both language arguments. Returns 0 when the function yields
    ''' NULL; the history writers then substitute the object's own id, e.g. a NULL lookup for object
    ''' 57 makes the history row use 57 as its parent container.
    ''' </summary>
    Public Shared Function GetParentContainerId(objId As Integer, classId As Integer) As Integer
        Dim parentContainerId As Integer = 0

        Dim language As Integer = UtilCommon.GetDefaultLanguage()
        Dim languageFallback As Integer = language
        Dim strSql As String = String.Format("SELECT dbo.udfnc_GetParentContainerId({0},{1},{2},{3})", objId, classId, languageFallback, language)

        Dim result = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteScalar(Utility.ConnString, CommandType.Text, strSql)
        If Not Convert.IsDBNull(result) Then
            parentContainerId = Convert.ToInt32(result)
        End If

        Return parentContainerId
    End Function

    ''' <summary>
    ''' Rebuilds an object's property set as it stood at obj.TimestampId by running
    ''' objectproperties_history with id, class, language and timestamp. Each row is added with the
    ''' object's own id, language and timestamp, so the result describes one object at one point in
    ''' time; obj.UserId is copied onto the collection.
    ''' </summary>
    Public Shared Function LoadProperties(obj As Obj) As PropertiesHistory
        Dim cr As SqlClient.SqlDataReader
        Dim Props As New PropertiesHistory
        Props.ObjId = obj.Id
        Props.LanguageId = obj.LanguageCode
        Props.UserId = obj.UserId

        ' The procedure call is built as text, so the argument order must match the procedure's
        ' parameter order: id, class id, language code, timestamp id.
        Dim sql As String = "objectproperties_history " & obj.Id & "," & _
                                obj.ClassId & "," & obj.LanguageCode & "," & obj.TimestampId
        cr = Utility.getReader(sql)

        Dim propValueId As Integer
        Dim propName As String
        Dim field_id As Integer
        Dim language_type As Integer
        Dim value As String

        While cr.Read
            propName = cr("propertyname").ToString
            field_id = CInt(cr("obj_prop_field_id"))
            language_type = CInt(cr("lang_type"))
            ' A NULL value becomes an empty string and a NULL obj_prop_value_id becomes 0, so
            ' consumers cannot tell a stored empty string from a missing value.
            If cr("value") Is DBNull.Value Then
                value = ""
            Else
                value = cr("value").ToString()
            End If
            If cr("obj_prop_value_id") Is DBNull.Value Then
                propValueId = 0
            Else
                propValueId = CInt(cr("obj_prop_value_id"))
            End If

            Props.Add(propName, field_id, obj.Id, obj.LanguageCode, _
                      language_type, propValueId, value, obj.TimestampId)
        End While
        cr.Close()

        Return Props
    End Function

    ''' <summary>
    ''' Same as LoadProperties but reads objectproperties_history_deleted; the row mapping and NULL
    ''' handling are identical, so a change to one needs the same change in the other.
    ''' </summary>
    Public Shared Function LoadPropertiesForDeletedObject(obj As Obj) As PropertiesHistory
        Dim cr As SqlClient.SqlDataReader
        Dim Props As New PropertiesHistory
        Props.ObjId = obj.Id
        Props.LanguageId = obj.LanguageCode
        Props.UserId = obj.UserId

        Dim sql As String = "objectproperties_history_deleted " & obj.Id & "," & _
                                obj.ClassId & "," & obj.LanguageCode & "," & obj.TimestampId
        cr = Utility.getReader(sql)

        Dim propValueId As Integer
        Dim propName As String
        Dim field_id As Integer
        Dim language_type As Integer
        Dim value As String

        While cr.Read
            propName = cr("propertyname").ToString
            field_id = CInt(cr("obj_prop_field_id"))
            language_type = CInt(cr("lang_type"))
            If cr("value") Is DBNull.Value Then
                value = ""
            Else
                value = cr("value").ToString()
            End If
            If cr("obj_prop_value_id") Is DBNull.Value Then
                propValueId = 0
            Else
                propValueId = CInt(cr("obj_prop_value_id"))
            End If

            Props.Add(propName, field_id, obj.Id, obj.LanguageCode, _
                      language_type, propValueId, value, obj.TimestampId)
        End While
        cr.Close()

        Return Props
    End Function

    ''' <summary>
    ''' Returns the first table from udsp_Hist_GetTimestampList for the object, or an empty
    ''' DataTable with no columns when there is no dataset or no table, so callers can iterate Rows
    ''' without a null check.
    ''' </summary>
    Public Shared Function GetTimestampHistory(objId As Integer) As DataTable
        Dim params(0) As SqlClient.SqlParameter
        params(0) = New SqlClient.SqlParameter("@obj_id", objId)
        Dim ds As DataSet = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(Utility.ConnString, CommandType.StoredProcedure, "udsp_Hist_GetTimestampList", params)
        If ds IsNot Nothing Then
            If ds.Tables.Count > 0 Then
                Return ds.Tables(0)
            End If
        End If
        Return New DataTable()
    End Function

    ''' <summary>
    ''' Builds an HTML fragment: an icon whose title names the last recorded activity, its date and
    ''' the user, taken only from the first row of udsp_Hist_GetEditedInformation for this object
    ''' and timestamp. Returns an empty string when there is no row or the activity has no branch,
    ''' which includes Reverted.
    ''' </summary>
    Public Shared Function GetEditedInformation(obj As Obj) As String
        Dim params(1) As SqlClient.SqlParameter
        params(0) = New SqlClient.SqlParameter("@obj_id", obj.Id)
        params(1) = New SqlClient.SqlParameter("@timestampId", obj.TimestampId)
        Dim ds As DataSet = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(Utility.ConnString, CommandType.StoredProcedure, "udsp_Hist_GetEditedInformation", params)
        If ds IsNot Nothing Then
            If ds.Tables.Count > 0 Then
                If ds.Tables(0).Rows.Count > 0 Then
                    Dim languageId As Integer = 0
                    ' If reading Identity.UILanguageId throws, the default language is used
                    ' instead so the labels still resolve.
                    Try
                        languageId = Identity.UILanguageId
                    Catch ex As Exception
                        languageId = UtilCommon.GetDefaultLanguage()
                    End Try
                    Dim lng As New Renmenex.Labelling.Labelling(languageId)
                    Dim row As DataRow = ds.Tables(0).Rows(0)
                    Dim textLabel As String = String.Empty
                    Dim dateLabel As String = lng.getString("DateTimeLabel")
                    Dim userLabel As String = lng.getString("UserLabel")

                    Dim history As Integer = 0
                    ' An activity_history value that does not parse stays 0, which matches no
                    ' branch and leads to the empty string.
                    Integer.TryParse(row("activity_history").ToString, history)
                    ' The delete icon needs the object flagged Deleted, a Deleted activity, and
                    ' that activity on the object's own timestamp; with another timestamp the
                    ' result is empty. A deleted object whose latest activity is Inserted or
                    ' Updated goes to the Else branch and gets the create or pencil icon.
                    If obj.Deleted And history = CInt(HistoryActivities.Deleted) Then
                        ' Both timestamps are compared as text, e.g. a row value 812 matches
                        ' obj.TimestampId 812.
                        If row("fk_obj_hist_timestamp_id").ToString.Equals(obj.TimestampId.ToString) Then
                            textLabel = lng.getString("ElementWasDeletedTitle")
                            ' Placeholders in order: activity label, date label, date_history,
                            ' user label, encoded username; the three icon branches differ only in
                            ' image and label.
                            Return String.Format("&nbsp;&nbsp;<img border=""0"" src=""img/icon-delete.gif"" title=""{0} {1}: {2} {3}: {4}"">&nbsp;", textLabel, dateLabel, row("date_history").ToString, userLabel, System.Web.HttpUtility.HtmlEncode(row("username").ToString))
                        End If
                    Else
                        If history = CInt(HistoryActivities.Inserted) Then
                            textLabel = lng.getString("ElementWasCreatedTitle")
                            Return String.Format("&nbsp;&nbsp;<img border=""0"" src=""img/plus.gif"" title=""{0} {1}: {2} {3}: {4}"">&nbsp;", textLabel, dateLabel, row("date_history").ToString, userLabel, System.Web.HttpUtility.HtmlEncode(row("username").ToString))
                        End If
                        If history = CInt(HistoryActivities.Updated) Then
                            textLabel = lng.getString("ElementWasChangedTitle")
                            Return String.Format("&nbsp;&nbsp;<img border=""0"" src=""img/icon-pencil.gif"" title=""{0} {1}: {2} {3}: {4}"">&nbsp;", textLabel, dateLabel, row("date_history").ToString, userLabel, System.Web.HttpUtility.HtmlEncode(row("username").ToString))
                        End If
                    End If
                End If
            End If
        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' Passes 0 as the child class id to the procedure.
    ''' </summary>
    Public Shared Function GetExistedChildObjects(container As Obj) As List(Of Integer)
        Return GetExistedChildObjects(container, 0)
    End Function

    ''' <summary>
    ''' Returns the contact to record as the actor: the Identity contact when it is positive,
    ''' otherwise an integer stored in this thread's named data slot "ContactId", so code running
    ''' without an Identity contact can supply one by setting that slot first. Returns 0 when
    ''' neither source gives a value or reading fails.
    ''' </summary>
    Public Shared Function GetCurrentContactId() As Integer
        If Identity.ContactId > 0 Then
            Return Identity.ContactId
        Else
            Try
                If Thread.GetNamedDataSlot("ContactId") IsNot Nothing Then
                    ' Thread.GetData returns Nothing when this thread never stored a value, and
                    ' CInt(Nothing) is 0; a stored value that cannot convert throws and lands in
                    ' the Catch.
                    Dim data = Thread.GetData(Thread.GetNamedDataSlot("ContactId"))
                    Return CInt(data)
                Else
                    Return 0
                End If
            Catch ex As Exception
                ' The failure is logged and swallowed, so history rows are then written with
                ' contact 0 instead of the write being aborted.
                DevLog.Write("UtilHistory.GetCurrentContactId", ex.Message)
                Return 0
            End Try
        End If
    End Function

    ''' <summary>
    ''' Lists the ids of children that existed under the container at its TimestampId, as returned
    ''' by udsp_Hist_GetExistedChildObjects filtered by childClassId. Duplicate ids are dropped
    ''' while first-seen order is kept; an obj_id that fails to parse is added once as 0.
    ''' </summary>
    Public Shared Function GetExistedChildObjects(container As Obj, childClassId As Integer) As List(Of Integer)
        Dim result As New List(Of Integer)
        Dim params(2) As SqlClient.SqlParameter
        params(0) = New SqlClient.SqlParameter("@parent_container_id", container.Id)
        params(1) = New SqlClient.SqlParameter("@timestampId", container.TimestampId)
        params(2) = New SqlClient.SqlParameter("@child_class_id", childClassId)
        Dim ds As DataSet = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(Utility.ConnString, CommandType.StoredProcedure, "udsp_Hist_GetExistedChildObjects", params)
        If ds IsNot Nothing Then
            If ds.Tables.Count > 0 Then
                For Each row As DataRow In ds.Tables(0).Rows
                    Dim objId As Integer = 0
                    Integer.TryParse(row("obj_id").ToString, objId)
                    ' Contains scans the list each time, so deduplication cost grows with the
                    ' square of the row count.
                    If Not result.Contains(objId) Then
                        result.Add(objId)
                    End If
                Next
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Returns deleted children of the container at its TimestampId as Obj stubs carrying only Id,
    ''' ClassId and Deleted = True, keyed so the SortedList iterates by position and then by id. A
    ''' row whose position and id give an existing key is ignored, so the first occurrence wins.
    ''' </summary>
    Public Shared Function GetAvailableDeletedChildObjects(container As Obj) As SortedList(Of String, Obj)
        Dim result As New SortedList(Of String, Obj)
        Dim params(1) As SqlClient.SqlParameter
        params(0) = New SqlClient.SqlParameter("@parent_container_id", container.Id)
        params(1) = New SqlClient.SqlParameter("@timestampId", container.TimestampId)
        Dim ds As DataSet = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(Utility.ConnString, CommandType.StoredProcedure, "udsp_Hist_GetAvailableDeletedChildObjects", params)
        If ds IsNot Nothing Then
            If ds.Tables.Count > 0 Then
                For Each row As DataRow In ds.Tables(0).Rows
                    Dim objId As Integer = 0
                    Dim position As Integer = 0
                    Dim classId As Integer = 0
                    Integer.TryParse(row("obj_id").ToString, objId)
                    Integer.TryParse(row("position").ToString, position)
                    Integer.TryParse(row("obj_class_id").ToString, classId)
                    Dim safePosSorted As String = GetSafeNumberSortedInString(position, objId)
                    If Not result.ContainsKey(safePosSorted) Then
                        ' The stub is filled from the row alone; no other Obj member is set here.
                        Dim objItem As New Obj
                        objItem.Id = objId
                        objItem.ClassId = classId
                        objItem.Deleted = True
                        result.Add(safePosSorted, objItem)
                    End If
                Next
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Builds a fixed-width key whose text order matches numeric order: a leading 1, the sort value
    ''' padded to five digits, then the key padded to ten. Position 42 with id 7 gives
    ''' 1000420000000007, which sorts before position 43 with id 1 (1000430000000001). The order
    ''' holds only while the sort value has at most five digits; a non-negative Int32 id always fits
    ''' in ten.
    ''' </summary>
    Public Shared Function GetSafeNumberSortedInString(sortedValue As Integer, uniqueKey As Integer) As String
        Return "1" & sortedValue.ToString().PadLeft(5, Convert.ToChar("0")) & uniqueKey.ToString().PadLeft(10, Convert.ToChar("0"))
    End Function

    ''' <summary>
    ''' Writes history for links between objects and category topics, either with one bulk procedure
    ''' or with one procedure call per link.
    ''' </summary>
    Public Class CategoryHistory

        ''' <summary>
        ''' Defaults to applying to children and recording Inserted.
        ''' </summary>
        Public Shared Sub MakeAllCategoryTopic(objId As Integer)
            MakeAllCategoryTopic(objId, True)
        End Sub

        Public Shared Sub MakeAllCategoryTopic(objId As Integer, applyToChild As Boolean)
            MakeAllCategoryTopic(objId, applyToChild, HistoryActivities.Inserted)
        End Sub

        Public Shared Sub MakeAllCategoryTopic(objId As Integer, applyToChild As Boolean, historyActivity As HistoryActivities)
            If UsingHistory() Then
                Dim params(3) As SqlClient.SqlParameter
                params(0) = New SqlClient.SqlParameter("@obj_id", objId)
                params(1) = New SqlClient.SqlParameter("@apply_to_child", CBool(applyToChild))
                params(2) = New SqlClient.SqlParameter("@activity_history", historyActivity)
                params(3) = New SqlClient.SqlParameter("@fk_contact_id_history", UtilHistory.GetCurrentContactId())
                Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteScalar(Utility.ConnString, CommandType.StoredProcedure, "udsp_Hist_MakeCategoryTopicHistory_All", params)
            End If
        End Sub

        ''' <summary>
        ''' Defaults to Updated, unlike MakeAllCategoryTopic, which defaults to Inserted.
        ''' </summary>
        Public Shared Sub MakeCategoryTopic(objId As Integer, applyToChild As Boolean)
            MakeCategoryTopic(objId, applyToChild, HistoryActivities.Updated)
        End Sub

        Public Shared Sub MakeCategoryTopic(objId As Integer, applyToChild As Boolean, historyActivity As HistoryActivities)
            If UsingHistory() Then
                Dim params(0) As SqlClient.SqlParameter
                params(0) = New SqlClient.SqlParameter("@obj_id", objId)
                Dim sqlStr As String = "SELECT fk_categories_topics_id,fk_obj_id " & vbCrLf &
                                       "FROM   NL_OBJ_CATEGORIES_TOPICS "
                If applyToChild Then
                    sqlStr &= "WHERE  fk_obj_id IN (SELECT obj_id " & vbCrLf &
                              "                     FROM   dbo.GetChildObjects(1, @obj_id)) "
                Else
                    sqlStr &= "WHERE  fk_obj_id =  @obj_id"
                End If
                Dim categories As New DataSet()
                categories = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(Utility.ConnString, CommandType.Text, sqlStr, params)
                If categories IsNot Nothing Then
                    If categories.Tables.Count > 0 Then
                        For Each rowCategory As DataRow In categories.Tables(0).Rows
                            Dim catObjId As Integer = 0
                            Dim catCategoryTopicId As Integer = 0
                            ' An id that fails to parse becomes 0 and is still passed on.
                            Integer.TryParse(rowCategory("fk_obj_id").ToString, catObjId)
                            Integer.TryParse(rowCategory("fk_categories_topics_id").ToString, catCategoryTopicId)
                            ' Integer arguments select the per-link overload below, not the
                            ' Boolean one, so changing a parameter type here changes which
                            ' overload runs. Every link is recorded with the activity
                            ' passed in.
                            MakeCategoryTopic(catObjId, catCategoryTopicId, historyActivity)
                        Next
                    End If
                End If
            End If
        End Sub

        Public Shared Sub MakeCategoryTopic(objId As Integer, catTopicId As Integer, historyActivity As HistoryActivities)
            If UsingHistory() Then
                Dim params(3) As SqlClient.SqlParameter
                params(0) = New SqlClient.SqlParameter("@obj_id", objId)
                params(1) = New SqlClient.SqlParameter("@categories_topics_id", catTopicId)
                params(2) = New SqlClient.SqlParameter("@activity_history", historyActivity)
                params(3) = New SqlClient.SqlParameter("@fk_contact_id_history", UtilHistory.GetCurrentContactId())
                Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteScalar(Utility.ConnString, CommandType.StoredProcedure, "udsp_Hist_MakeCategoryTopicHistory", params)
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Records group history through udsp_Hist_MakeGroupHistory; every overload ends in the
    ''' four-argument MakeGroup, with groupId defaulting to 0 and the activity set to Inserted or
    ''' Deleted.
    ''' </summary>
    Public Class GroupHistory

        Public Shared Sub MakeGroup(objId As Integer, applyToChild As Boolean)
            MakeGroup(0, objId, applyToChild, UtilHistory.HistoryActivities.Inserted)
        End Sub

        Public Shared Sub MakeGroup(groupId As Integer, objId As Integer, applyToChild As Boolean)
            MakeGroup(groupId, objId, applyToChild, UtilHistory.HistoryActivities.Inserted)
        End Sub

        Public Shared Sub MakeGroup(groupId As Integer, objId As Integer, applyToChild As Boolean, historyActivity As HistoryActivities)
            If UsingHistory() Then
                Dim params(4) As SqlClient.SqlParameter
                params(0) = New SqlClient.SqlParameter("@obj_id", objId)
                params(1) = New SqlClient.SqlParameter("@group_id", groupId)
                params(2) = New SqlClient.SqlParameter("@fk_contact_id_history", UtilHistory.GetCurrentContactId())
                params(3) = New SqlClient.SqlParameter("@activity_history", historyActivity)
                params(4) = New SqlClient.SqlParameter("@apply_to_child", CBool(applyToChild))
                Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteScalar(Utility.ConnString, CommandType.StoredProcedure, "udsp_Hist_MakeGroupHistory", params)
            End If
        End Sub

        ''' <summary>
        ''' Deletion is recorded as a history row with activity Deleted; no group data is removed
        ''' here.
        ''' </summary>
        Public Shared Sub DeleteGroup(objId As Integer, applyToChild As Boolean)
            MakeGroup(0, objId, applyToChild, UtilHistory.HistoryActivities.Deleted)
        End Sub

        Public Shared Sub DeleteGroup(groupId As Integer, objId As Integer, applyToChild As Boolean)
            MakeGroup(groupId, objId, applyToChild, UtilHistory.HistoryActivities.Deleted)
        End Sub

    End Class

    ''' <summary>
    ''' Records language history through udsp_Hist_MakeLanguageHistory; the overloads default
    ''' languageId to 0, and the Delete variants only change the activity to Deleted.
    ''' </summary>
    Public Class LanguageHistory

        Public Shared Sub MakeLanguage(objId As Integer)
            MakeLanguage(0, objId, UtilHistory.HistoryActivities.Inserted)
        End Sub

        Public Shared Sub MakeLanguage(languageId As Integer, objId As Integer)
            MakeLanguage(languageId, objId, UtilHistory.HistoryActivities.Inserted)
        End Sub

        Public Shared Sub MakeLanguage(languageId As Integer, objId As Integer, historyActivity As HistoryActivities)
            If UsingHistory() Then
                Dim params(3) As SqlClient.SqlParameter
                params(0) = New SqlClient.SqlParameter("@obj_id", objId)
                params(1) = New SqlClient.SqlParameter("@Language_id", languageId)
                params(2) = New SqlClient.SqlParameter("@fk_contact_id_history", UtilHistory.GetCurrentContactId())
                params(3) = New SqlClient.SqlParameter("@activity_history", historyActivity)
                Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteScalar(Utility.ConnString, CommandType.StoredProcedure, "udsp_Hist_MakeLanguageHistory", params)
            End If
        End Sub

        Public Shared Sub DeleteLanguage(objId As Integer)
            MakeLanguage(0, objId, UtilHistory.HistoryActivities.Deleted)
        End Sub

        Public Shared Sub DeleteLanguage(languageId As Integer, objId As Integer)
            MakeLanguage(languageId, objId, UtilHistory.HistoryActivities.Deleted)
        End Sub

    End Class

    ''' <summary>
    ''' Records history for whole objects. The integer MakeObj and the delete methods use the batch
    ''' procedure udsp_Hist_Batch_Make_Delete_Obj, while MakeObj(Obj) records each part with
    ''' separate calls and ends with the object row.
    ''' </summary>
    Public Class ObjHistory

        ''' <summary>
        ''' Loads the object only when history is on, then delegates to BatchMakeObj, which checks
        ''' the setting again.
        ''' </summary>
        Public Shared Sub MakeObj(objId As Integer, applyToChild As Boolean)
            If UsingHistory() Then
                Dim obj As New Obj(objId)
                BatchMakeObj(obj, applyToChild)
            End If
        End Sub

        ''' <summary>
        ''' Sends one batch call with activity Inserted, using the object's own id as parent
        ''' container when the lookup returns 0. The call has a 120 second timeout, and any
        ''' exception is logged and swallowed, so the caller carries on even if no history was
        ''' written.
        ''' </summary>
        Public Shared Sub BatchMakeObj(obj As Obj, applyToChild As Boolean)
            If UsingHistory() Then
                Dim pContainerId As Integer = UtilHistory.GetParentContainerId(obj.Id, obj.ClassId)
                Dim params(4) As SqlClient.SqlParameter
                params(0) = New SqlClient.SqlParameter("@fk_contact_id_history", UtilHistory.GetCurrentContactId())
                params(1) = New SqlClient.SqlParameter("@obj_id", obj.Id)
                params(2) = New SqlClient.SqlParameter("@parent_container_id", IIf(pContainerId > 0, pContainerId, obj.Id))
                params(3) = New SqlClient.SqlParameter("@applyToChild", applyToChild)
                params(4) = New SqlClient.SqlParameter("@activity_history", UtilHistory.HistoryActivities.Inserted)
                Try
                    Utility.ExecNonQuery(CommandType.StoredProcedure, "udsp_Hist_Batch_Make_Delete_Obj", params, 120)
                Catch ex As Exception
                    DevLog.Write("ObjHistory.BatchMakeObj", "UtilHistory.Obj.vb", "", ex.Message)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Records deletion in one batch call, then writes vote history for containers. The object
        ''' is loaded before the setting check because the vote step below runs whether or not
        ''' object history is enabled.
        ''' </summary>
        Public Shared Sub BatchDeleteObj(objId As Integer, applyToChild As Boolean)
            Dim obj As New Obj(objId)
            If UsingHistory() Then
                Dim pContainerId As Integer = UtilHistory.GetParentContainerId(obj.Id, obj.ClassId)
                Dim params(4) As SqlClient.SqlParameter
                params(0) = New SqlClient.SqlParameter("@fk_contact_id_history", UtilHistory.GetCurrentContactId())
                params(1) = New SqlClient.SqlParameter("@obj_id", obj.Id)
                params(2) = New SqlClient.SqlParameter("@parent_container_id", IIf(pContainerId > 0, pContainerId, obj.Id))
                params(3) = New SqlClient.SqlParameter("@applyToChild", applyToChild)
                params(4) = New SqlClient.SqlParameter("@activity_history", UtilHistory.HistoryActivities.Deleted)
                Try
                    Utility.ExecNonQuery(CommandType.StoredProcedure, "udsp_Hist_Batch_Make_Delete_Obj", params, 120)
                Catch ex As Exception
                    DevLog.Write("ObjHistory.BatchDeleteObj", "UtilHistory.Obj.vb", "", ex.Message)
                End Try
            End If
            ' Vote history is written only for a container with at least one ContactVoting child,
            ' with @isPageObject False and activity Deleted; its failures are logged apart from
            ' the batch call's.
            If obj.ClassId = CUClass.Container AndAlso obj.GetChildObjects(CUClass.ContactVoting).Count > 0 Then
                Dim params(3) As SqlClient.SqlParameter
                params(0) = New SqlClient.SqlParameter("@contactId", UtilHistory.GetCurrentContactId())
                params(1) = New SqlClient.SqlParameter("@objId", obj.Id)
                params(2) = New SqlClient.SqlParameter("@isPageObject", False)
                params(3) = New SqlClient.SqlParameter("@activityHistory", UtilHistory.HistoryActivities.Deleted)
                Try
                    Utility.ExecNonQuery(CommandType.StoredProcedure, "udsp_VOTE_InsertVoteHistory", params, 120)
                Catch ex As Exception
                    DevLog.Write("ObjHistory.BatchDeleteObj", "UtilHistory.Obj.vb", "udsp_VOTE_InsertVoteHistory", ex.Message)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Records creation part by part in this order: the object's properties; groups and
        ''' languages when applyToChild is set; each relation in obj.Relations; workflows with their
        ''' tasks and category links when applyToChild is set; and last the object row. Unlike
        ''' BatchMakeObj, exceptions from these calls are not caught here.
        ''' </summary>
        Public Shared Sub MakeObj(obj As Obj, applyToChild As Boolean)
            If UsingHistory() Then
                Dim pContainerId As Integer = UtilHistory.GetParentContainerId(obj.Id, obj.ClassId)
                ' Sends property value id 0 with the object id; the container id resolved above is
                ' shared by this call and MakeHistory, so the lookup runs once.
                UtilHistory.PropertyHistory.MakeProperty(0, obj.Id, HistoryActivities.Inserted, pContainerId)
                If applyToChild Then UtilHistory.GroupHistory.MakeGroup(obj.Id, applyToChild)

                If applyToChild Then UtilHistory.LanguageHistory.MakeLanguage(obj.Id)

                'Having Relations 
                For Each rel As Relation In obj.Relations
                    ' Relations are recorded whatever applyToChild is, one call per relation.
                    UtilHistory.RelationHistory.MakeRelation(rel, HistoryActivities.Inserted)
                Next

                If applyToChild Then UtilHistory.WorkflowHistory.MakeAllWorkFlow(obj.Id, HistoryActivities.Inserted)

                If applyToChild Then UtilHistory.CategoryHistory.MakeAllCategoryTopic(obj.Id, True, HistoryActivities.Inserted)

                MakeHistory(obj, pContainerId, HistoryActivities.Inserted)
            End If
        End Sub

        ''' <summary>
        ''' Loads the object only when history is on.
        ''' </summary>
        Public Shared Sub UpdateObjName(objId As Integer)
            If UtilHistory.UsingHistory Then
                Dim obj As New Obj(objId)
                UpdateObjName(obj)
            End If
        End Sub
        ''' <summary>
        ''' Writes only the object-level row with activity Updated; no property, relation or
        ''' workflow rows are written, so those changes need their own calls.
        ''' </summary>
        Public Shared Sub UpdateObjName(obj As Obj)
            If UtilHistory.UsingHistory Then
                Dim pContainerId As Integer = UtilHistory.GetParentContainerId(obj)
                MakeHistory(obj, pContainerId, HistoryActivities.Updated)
            End If
        End Sub

        ''' <summary>
        ''' Routes to the batch deletion, including its vote history step.
        ''' </summary>
        Public Shared Sub DeleteObj(objId As Integer, applyToChild As Boolean)
            BatchDeleteObj(objId, applyToChild)
        End Sub

        ''' <summary>
        ''' Writes one object row through udsp_Hist_MakeObjHistory. It does not check UsingHistory
        ''' itself; its callers in this class check first, so a new caller must do the same. A
        ''' parentContainerId of 0 or below is replaced with the object's id.
        ''' </summary>
        Public Shared Sub MakeHistory(obj As Obj, parentContainerId As Integer, historyActivity As HistoryActivities)
            Dim params(3) As SqlClient.SqlParameter
            params(0) = New SqlClient.SqlParameter("@obj_id", obj.Id)
            params(1) = New SqlClient.SqlParameter("@parent_container_id", IIf(parentContainerId > 0, parentContainerId, obj.Id))
            params(2) = New SqlClient.SqlParameter("@fk_contact_id_history", UtilHistory.GetCurrentContactId())
            params(3) = New SqlClient.SqlParameter("@activity_history", historyActivity)
            Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteScalar(Utility.ConnString, CommandType.StoredProcedure, "udsp_Hist_MakeObjHistory", params)
        End Sub

    End Class

    ''' <summary>
    ''' Records property value history; each overload resolves a parent container id and ends in one
    ''' of the two overloads that call udsp_Hist_MakePropertyHistory.
    ''' </summary>
    Public Class PropertyHistory

        Public Shared Sub MakeProperty(prop As CUProperty)
            MakeProperty(prop, HistoryActivities.Updated)
        End Sub
        ''' <summary>
        ''' Loads the owning object and looks up its parent container before the setting is checked
        ''' in the overload it calls, so these database reads happen even when history is off.
        ''' </summary>
        Public Shared Sub MakeProperty(prop As CUProperty, historyActivity As HistoryActivities)
            Dim parentContainerId As Integer = UtilHistory.GetParentContainerId(New Obj(prop.ObjId))
            MakeProperty(prop, historyActivity, parentContainerId)

        End Sub

        ''' <summary>
        ''' A Nothing container becomes id 0, which the overload it calls replaces with prop.ObjId.
        ''' </summary>
        Public Shared Sub MakeProperty(prop As CUProperty, historyActivity As HistoryActivities, parentContainer As Obj)
            Dim parentContainerId As Integer = 0
            If parentContainer IsNot Nothing Then
                parentContainerId = parentContainer.Id
            End If

            MakeProperty(prop, historyActivity, parentContainerId)
        End Sub

        ''' <summary>
        ''' Writes the property row keyed by the value id prop.Id. A property named Value, in any
        ''' letter case, also gets a long-text row from udsp_Hist_MakeLongTextHistory, which is sent
        ''' the same five parameters.
        ''' </summary>
        Public Shared Sub MakeProperty(prop As CUProperty, historyActivity As HistoryActivities, parentContainerId As Integer)
            If UsingHistory() Then
                Dim params(4) As SqlClient.SqlParameter
                params(0) = New SqlClient.SqlParameter("@obj_prop_value_id", prop.Id)
                params(1) = New SqlClient.SqlParameter("@activity_history", historyActivity)
                params(2) = New SqlClient.SqlParameter("@fk_contact_id_history", UtilHistory.GetCurrentContactId())
                params(3) = New SqlClient.SqlParameter("@obj_id", prop.ObjId)
                params(4) = New SqlClient.SqlParameter("@parent_container_id", IIf(parentContainerId > 0, parentContainerId, prop.ObjId))
                Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteScalar(Utility.ConnString, CommandType.StoredProcedure, "udsp_Hist_MakePropertyHistory", params)
                If prop.Name.Equals("Value", StringComparison.OrdinalIgnoreCase) Then Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteScalar(Utility.ConnString, CommandType.StoredProcedure, "udsp_Hist_MakeLongTextHistory", params)
            End If
        End Sub

        ''' <summary>
        ''' Records with property value id 0 and only the object id; a Nothing container becomes 0
        ''' and then the object id.
        ''' </summary>
        Public Shared Sub MakeProperty(objId As Integer, historyActivity As HistoryActivities, parentContainer As Obj)
            Dim parentContainerId As Integer = 0
            If parentContainer IsNot Nothing Then
                parentContainerId = parentContainer.Id
            End If

            MakeProperty(0, objId, historyActivity, parentContainerId)
        End Sub

        ''' <summary>
        ''' Same as the CUProperty overload but without the long-text step, since no property name
        ''' is available here.
        ''' </summary>
        Public Shared Sub MakeProperty(propValueId As Integer, objId As Integer, historyActivity As HistoryActivities, parentContainerId As Integer)
            If UsingHistory() Then
                Dim params(4) As SqlClient.SqlParameter
                params(0) = New SqlClient.SqlParameter("@obj_prop_value_id", propValueId)
                params(1) = New SqlClient.SqlParameter("@activity_history", historyActivity)
                params(2) = New SqlClient.SqlParameter("@fk_contact_id_history", UtilHistory.GetCurrentContactId())
                params(3) = New SqlClient.SqlParameter("@obj_id", objId)
                params(4) = New SqlClient.SqlParameter("@parent_container_id", IIf(parentContainerId > 0, parentContainerId, objId))
                Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteScalar(Utility.ConnString, CommandType.StoredProcedure, "udsp_Hist_MakePropertyHistory", params)
            End If
        End Sub

        ''' <summary>
        ''' Recorded as activity Deleted with the given container; the property itself is not
        ''' removed here.
        ''' </summary>
        Public Shared Sub DeleteProperty(prop As CUProperty, parentContainer As Obj)
            MakeProperty(prop, HistoryActivities.Deleted, parentContainer)
        End Sub

        Public Shared Sub DeleteProperty(objId As Integer, parentContainer As Obj)
            MakeProperty(objId, HistoryActivities.Deleted, parentContainer)
        End Sub

    End Class

    ''' <summary>
    ''' Records relation history through udsp_Hist_MakeRelationHistory, keyed only by relation id.
    ''' </summary>
    Public Class RelationHistory

        ''' <summary>
        ''' Loads the relation by its id, then records Inserted.
        ''' </summary>
        Public Shared Sub MakeRelation(relationId As Integer)
            If UsingHistory() Then
                Dim rel As New Relation
                rel.Load(relationId)
                MakeRelation(rel, HistoryActivities.Inserted)
            End If
        End Sub

        ''' <summary>
        ''' Finds the relation from its parent and child ids through Load, then records Inserted;
        ''' RelationId comes from that load.
        ''' </summary>
        Public Shared Sub MakeRelation(parentId As Integer, childId As Integer)
            If UsingHistory() Then
                Dim rel As New Relation
                rel.ChildId = childId
                rel.ParentId = parentId
                rel.Load()
                MakeRelation(rel, HistoryActivities.Inserted)
            End If
        End Sub

        ''' <summary>
        ''' Runs through Utility.ExecScalar with a 150 second timeout, and only relation.RelationId
        ''' is sent, so the relation passed in must already carry its id.
        ''' </summary>
        Public Shared Sub MakeRelation(relation As Relation, historyActivity As HistoryActivities)
            If UsingHistory() Then
                Dim params(2) As SqlClient.SqlParameter
                params(0) = New SqlClient.SqlParameter("@relation_id", relation.RelationId)
                params(1) = New SqlClient.SqlParameter("@fk_contact_id_history", UtilHistory.GetCurrentContactId())
                params(2) = New SqlClient.SqlParameter("@activity_history", historyActivity)
                Utility.ExecScalar(CommandType.StoredProcedure, "udsp_Hist_MakeRelationHistory", params, 150)
            End If
        End Sub

        Public Shared Sub DeleteRelation(relation As Relation)
            UtilHistory.RelationHistory.MakeRelation(relation, HistoryActivities.Deleted)
        End Sub

    End Class

    ''' <summary>
    ''' Records workflow and workflow task history, either by copying all live rows for an object
    ''' subtree or through single-record procedures.
    ''' </summary>
    Public Class WorkflowHistory

        Public Shared Sub MakeAllWorkFlow(objId As Integer, historyActivity As HistoryActivities)
            If UsingHistory() Then
                ' The INSERT column list and the SELECT list must stay in the same order, since
                ' values are matched by position.
                Dim sqlStr As String = "INSERT INTO OBJ_WORKFLOW_HIST " & vbCrLf &
                                       "  ( " & vbCrLf &
                                       "    -- obj_workflow_hist_id -- this column value is auto-generated " & vbCrLf &
                                       "    obj_workflow_id, " & vbCrLf &
                                       "    obj_id, " & vbCrLf &
                                       "    workflow_id, " & vbCrLf &
                                       "    language_id, " & vbCrLf &
                                       "    nextstep, " & vbCrLf &
                                       "    [active], " & vbCrLf &
                                       "    nexttaskid, " & vbCrLf &
                                       "    event_id, " & vbCrLf &
                                       "    role_id, " & vbCrLf &
                                       "    [Executable], " & vbCrLf &
                                       "    date_history, " & vbCrLf &
                                       "    fk_contact_id_history, " & vbCrLf &
                                       "    activity_history " & vbCrLf &
                                       "  ) " & vbCrLf &
                                       "SELECT obj_workflow_id, " & vbCrLf &
                                       "       obj_id, " & vbCrLf &
                                       "       workflow_id, " & vbCrLf &
                                       "       language_id, " & vbCrLf &
                                       "       nextstep, " & vbCrLf &
                                       "       [active], " & vbCrLf &
                                       "       nexttaskid, " & vbCrLf &
                                       "       event_id, " & vbCrLf &
                                       "       role_id, " & vbCrLf &
                                       "       [Executable], " & vbCrLf &
                                       "       GETDATE(), " & vbCrLf &
                                       "       @fk_contact_id_history, " & vbCrLf &
                                       "       @activity_history " & vbCrLf &
                                       "FROM   OBJ_WORKFLOW " & vbCrLf &
                                       "WHERE  obj_id IN (SELECT obj_id FROM   dbo.GetChildObjects(1, @obj_id))"
                Dim params(2) As SqlClient.SqlParameter
                params(0) = New SqlClient.SqlParameter("@obj_id", objId)
                params(1) = New SqlClient.SqlParameter("@fk_contact_id_history", UtilHistory.GetCurrentContactId())
                params(2) = New SqlClient.SqlParameter("@activity_history", historyActivity)
                ' ExecuteScalar runs the INSERT; its return value is not used.
                Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteScalar(Utility.ConnString, CommandType.Text, sqlStr, params)
                'Need to make all workflowtask
                UtilHistory.WorkflowHistory.MakeAllWorkflowTask(objId, historyActivity)
            End If
        End Sub

        Public Shared Sub MakeWorkflow(workflowId As Integer, objId As Integer, roleId As Integer, eventId As Integer)
            MakeWorkflow(workflowId, objId, roleId, eventId, HistoryActivities.Inserted)
        End Sub
        ''' <summary>
        ''' Records a single workflow assignment keyed by object, workflow, role and event.
        ''' </summary>
        Public Shared Sub MakeWorkflow(workflowId As Integer, objId As Integer, roleId As Integer, eventId As Integer, historyActivity As HistoryActivities)
            If UsingHistory() Then
                Dim params(5) As SqlClient.SqlParameter
                params(0) = New SqlClient.SqlParameter("@obj_id", objId)
                params(1) = New SqlClient.SqlParameter("@workflow_id", workflowId)
                params(2) = New SqlClient.SqlParameter("@role_id", roleId)
                params(3) = New SqlClient.SqlParameter("@event_id", eventId)
                params(4) = New SqlClient.SqlParameter("@fk_contact_id_history", UtilHistory.GetCurrentContactId())
                params(5) = New SqlClient.SqlParameter("@activity_history", historyActivity)
                Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteScalar(Utility.ConnString, CommandType.StoredProcedure, "udsp_Hist_MakeWorkflowHistory", params)
            End If

        End Sub

        ''' <summary>
        ''' Records Deleted for the same keys MakeWorkflow uses.
        ''' </summary>
        Public Shared Sub DeleteWorkflow(WorkflowId As Integer, objId As Integer, roleId As Integer, eventId As Integer)
            UtilHistory.WorkflowHistory.MakeWorkflow(WorkflowId, objId, roleId, eventId, HistoryActivities.Deleted)
        End Sub

        ''' <summary>
        ''' Copies every OBJ_WORKFLOW_TASK row belonging to the workflows of the object subtree into
        ''' OBJ_WORKFLOW_TASK_HIST with the current time, contact and activity; the planned and
        ''' checked history columns are copied as they stand.
        ''' </summary>
        Public Shared Sub MakeAllWorkflowTask(objId As Integer, historyActivity As HistoryActivities)
            If UsingHistory() Then
                Dim sqlStr As String = "INSERT INTO OBJ_WORKFLOW_TASK_HIST " & vbCrLf &
                                       "  (     " & vbCrLf &
                                       "    obj_Workflow_task_id, " & vbCrLf &
                                       "    obj_Workflow_id, " & vbCrLf &
                                       "    Workflow_task_id, " & vbCrLf &
                                       "    plannedDate, " & vbCrLf &
                                       "    plannedDate_History, " & vbCrLf &
                                       "    checked, " & vbCrLf &
                                       "    checked_History, " & vbCrLf &
                                       "    selected, " & vbCrLf &
                                       "    done, " & vbCrLf &
                                       "    result, " & vbCrLf &
                                       "    [data], " & vbCrLf &
                                       "    date_history, " & vbCrLf &
                                       "    fk_contact_id_history, " & vbCrLf &
                                       "    activity_history " & vbCrLf &
                                       "  ) " & vbCrLf &
                                       "SELECT obj_Workflow_task_id, " & vbCrLf &
                                       "       obj_Workflow_id, " & vbCrLf &
                                       "       Workflow_task_id, " & vbCrLf &
                                       "       plannedDate, " & vbCrLf &
                                       "       plannedDate_History, " & vbCrLf &
                                       "       checked, " & vbCrLf &
                                       "       checked_History, " & vbCrLf &
                                       "       selected, " & vbCrLf &
                                       "       done, " & vbCrLf &
                                       "       result, " & vbCrLf &
                                       "       [data], " & vbCrLf &
                                       "       GETDATE(), " & vbCrLf &
                                       "       @fk_contact_id_history, " & vbCrLf &
                                       "       @activity_history " & vbCrLf &
                                       "FROM   OBJ_WORKFLOW_TASK " & vbCrLf &
                                       "WHERE  obj_workflow_id IN (SELECT obj_workflow_id " & vbCrLf &
                                       "                           FROM   OBJ_WORKFLOW " & vbCrLf &
                                       "                           WHERE  obj_id IN (SELECT obj_id FROM   dbo.GetChildObjects(1, @obj_id)))" & vbTab
                Dim params(2) As SqlClient.SqlParameter
                params(0) = New SqlClient.SqlParameter("@obj_id", objId)
                params(1) = New SqlClient.SqlParameter("@fk_contact_id_history", UtilHistory.GetCurrentContactId())
                params(2) = New SqlClient.SqlParameter("@activity_history", historyActivity)
                Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteScalar(Utility.ConnString, CommandType.Text, sqlStr, params)
            End If
        End Sub

        Public Shared Sub MakeWorkflowTask(workflowTaskId As Integer, objId As Integer)

        End Sub

        Public Shared Sub MakeWorkflowTask(workflowTaskId As Integer, objId As Integer, historyActivity As HistoryActivities)
            If UsingHistory() Then
                Dim params(3) As SqlClient.SqlParameter
                params(0) = New SqlClient.SqlParameter("@obj_workflow_id", objId)
                params(1) = New SqlClient.SqlParameter("@workflow_task_id", workflowTaskId)
                params(2) = New SqlClient.SqlParameter("@fk_contact_id_history", UtilHistory.GetCurrentContactId())
                params(3) = New SqlClient.SqlParameter("@activity_history", historyActivity)
                Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteScalar(Utility.ConnString, CommandType.StoredProcedure, "udsp_Hist_MakeWorkflowTaskHistory", params)
            End If
        End Sub

        ''' <summary>
        ''' Records Deleted through MakeWorkflowTask; the first argument goes out as the task id and
        ''' the second as the workflow link id.
        ''' </summary>
        Public Shared Sub DeleteWorkflowTask(WorkflowId As Integer, objId As Integer)
            UtilHistory.WorkflowHistory.MakeWorkflowTask(WorkflowId, objId, HistoryActivities.Deleted)
        End Sub

    End Class

End Class
