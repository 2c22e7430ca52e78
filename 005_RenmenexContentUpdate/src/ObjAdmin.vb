' Manages content objects stored in the obj, obj_relations, OBJ_PROP_VALUE and category tables. It
' creates objects together with mirrored copies under the objects that inherit from their parent,
' pushes category rows down a subtree, copies object trees, detaches or removes shadow copies,
' grants groups and languages, and deletes subtrees. Shared members work from object ids alone,
' while instance members act on the Obj given to the constructor through mObj and mId. A copy goes
' from copyObject for the root to copyChildObjects and copyParentPages, which fill the parallel
' collections mcolSource and mcolCopy, then to relationCopy, which pairs them by index, and last
' to CopyInheritingRelation, which matches subtrees by row position. Many database failures are
' logged and swallowed rather than thrown.
Imports System
Imports System.Web
Imports System.Web.Security.Membership
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data
Imports System.Text
Imports Renmenex.Utility.Globalization


''' <summary>
''' Instance members need an Obj from the constructor and work on it and its subtree; shared members
''' take ids and keep no state between calls.
''' </summary>
Public Class ObjAdmin

    ''' <summary>The status column of an object row.</summary>
    Public Enum ObjectStatus
        ''' <summary>
        ''' Each value is taken from ContentUpdate.ObjectStatus, so converting between the two enums
        ''' keeps the underlying integer.
        ''' </summary>
        Offline = ContentUpdate.ObjectStatus.InActive
        Online = ContentUpdate.ObjectStatus.Active
    End Enum

    ''' <summary>
    ''' Creates the object at position 0; the four-argument overload shows how the inheriting copies
    ''' are made.
    ''' </summary>
    Public Shared Function CreateCUObject(ByVal classId As Integer, ByVal objName As String, ByVal parentId As Integer) As Integer
        Return CreateCUObject(classId, objName, parentId, 0)
    End Function

    ''' <summary>
    ''' Source ids of the containers that udsp_CopyChildObjects returned in the current copy run;
    ''' relationCopy does not link these to parents outside the copied set. Replaced with an empty
    ''' list at the start of every call to the three-argument copyChildObjects, and Nothing before
    ''' the first such call.
    ''' </summary>
    Private subMasterEntrySource As System.Collections.Generic.IList(Of Integer)


    ''' <summary>
    ''' Creates the object under parentId and then mirrors it under every object that inherits from
    ''' parentId (relation type 3). Example: parent 10 is inherited by 20 and 21; creating object
    ''' 100 under 10 also makes 101 under 20 and 102 under 21 with the same class and name, and
    ''' links 100 to 101 and to 102 with Inheriting relations at the given position. Only the id of
    ''' the object under parentId is returned.
    ''' </summary>
    Public Shared Function CreateCUObject(ByVal classId As Integer, ByVal objName As String, ByVal parentId As Integer, position As Integer) As Integer

        ' create a new CU Object according to the input parameters
        Dim objId As Integer = MakeObject(parentId, classID, objName, position)


        Dim strSQL As String = " SELECT obj.obj_id FROM obj_relations INNER JOIN" +
                               " obj ON obj_relations.child_obj_id = obj.obj_id" +
                               " WHERE obj_relations.type = 3 AND obj_relations.parent_obj_id = " & parentId
        Dim subObjId As Integer
        Dim newSubObjId As Integer
        Dim objectReader As System.Data.SqlClient.SqlDataReader
        ' The reader stays open while MakeObject and InsertRelation run for each row, and the
        ' Finally closes it even when one of those calls throws.
        objectReader = getReader(strSQL)
        Try
            Do While objectReader.Read()
                subObjId = CInt(objectReader("obj_id"))
                ' The mirrored object is made under the inheriting object subObjId, not under
                ' parentId, and at position 0, since the three-argument MakeObject passes 0.
                newSubObjId = MakeObject(subObjId, classID, objName)
                InsertRelation(objId, newSubObjId, RelationMode.None, RelationType.Inheriting, position)
            Loop
        Finally
            objectReader.Close()
        End Try
        ' History is written once for the new object, after all mirrored copies and their
        ' relations exist.
        UtilHistory.ObjHistory.MakeObj(objId, True)
        Return objId
    End Function

    ''' <summary>
    ''' Appends copies of the source's NL_OBJ_CATEGORIES_TOPICS rows to the target, with fk_obj_id
    ''' replaced by targetID and the other columns kept. Rows the target already has are left in
    ''' place and not compared, so a repeated call adds the same rows again unless the table itself
    ''' refuses them. Any exception is logged to DevLog and swallowed, so the caller cannot tell
    ''' whether rows were copied.
    ''' </summary>
    Public Shared Sub CopyCategories(ByVal sourceID As Integer, ByVal targetID As Integer)
        Try
            Dim strSQL = " insert into  NL_OBJ_CATEGORIES_TOPICS " &
                            "(fk_categories_topics_id, checked, visible, fk_obj_id, OrCondition, mandatory )" &
                            " select fk_categories_topics_id, checked, visible, " &
                            targetID & ", OrCondition, mandatory " &
                            "from NL_OBJ_CATEGORIES_TOPICS where fk_obj_id=" & sourceID


            SqlHelper.ExecuteNonQuery(ConnString, CommandType.Text, strSQL)
        Catch ex As Exception
            DevLog.Write("ObjAdmin.CopyCategories", ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' With deleteOldItem the DELETE and INSERT reach the server as one batch, so the target's rows
    ''' are replaced instead of extended. Example: sourceID = targetID = 7 with deleteOldItem True
    ''' first deletes every row of 7 and then finds no rows of 7 to copy, leaving the object with
    ''' none.
    ''' </summary>
    Public Shared Sub CopyCategories(ByVal sourceID As Integer, ByVal targetID As Integer, deleteOldItem As Boolean)
        Try
            Dim query As String = String.Empty
            If (deleteOldItem) Then
                query += " Delete from NL_OBJ_CATEGORIES_TOPICS Where fk_obj_id = " & targetID
            End If
            Dim strSQL = query & " insert into  NL_OBJ_CATEGORIES_TOPICS " &
                            "(fk_categories_topics_id, checked, visible, fk_obj_id, OrCondition, mandatory )" &
                            " select fk_categories_topics_id, checked, visible, " &
                            targetID & ", OrCondition, mandatory " &
                            "from NL_OBJ_CATEGORIES_TOPICS where fk_obj_id=" & sourceID
            SqlHelper.ExecuteNonQuery(ConnString, CommandType.Text, strSQL)
        Catch ex As Exception
            DevLog.Write("ObjAdmin.CopyCategories", ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' The copy rules live in the stored procedure; this method only passes the two ids and logs
    ''' any exception instead of throwing.
    ''' </summary>
    Public Shared Sub CopyCategoriesWithoutDeletingExisting(ByVal sourceID As Integer, ByVal targetID As Integer)
        Try
            Dim strSQL As String = String.Empty
            strSQL += "udsp_CopyCategoriesWithoutDeletingExisting"
            ' New SqlParameter(1) {} sets the upper bound, so the array has two slots, indexes 0
            ' and 1.
            Dim paras As SqlParameter() = New SqlParameter(1) {}
            paras(0) = New SqlParameter("@sourceID", SqlDbType.Int)
            paras(0).Value = sourceID
            paras(1) = New SqlParameter("@targetID", SqlDbType.Int)
            paras(1).Value = targetID
            SqlHelper.ExecuteNonQuery(ConnString, CommandType.StoredProcedure, strSQL, paras)
        Catch ex As Exception
            DevLog.Write("ObjAdmin.CopyCategoriesWithoutDeletingExisting", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs passes "1" and "2" of the options overload, which together cover descendants with and
    ''' without a class-3 object from the target set above them.
    ''' </summary>
    Public Shared Sub BequeathCategories(ByVal parentid As Integer)
        BequeathCategories(parentid, "1,2")
    End Sub

    ''' <summary>
    ''' bequeathOptions is tested with String.Contains, not split: any "3" in it, as in "1,3", sends
    ''' the whole call to BequeathCategoriesForChildEntry and the "1" and "2" passes are skipped.
    ''' Nothing in bequeathOptions makes Contains throw, and that exception, like every other one in
    ''' this method, is logged and swallowed.
    ''' </summary>
    Public Shared Sub BequeathCategories(ByVal parentid As Integer, bequeathOptions As String)
        Try
            If (bequeathOptions.Contains("3")) Then
                BequeathCategoriesForChildEntry(parentid)
                Return
            End If
            ' Category rows are read from the object the caller named even when parentid is moved
            ' to a page below, so the source and the subtree root can differ.
            Dim sourceCatObjId = parentid
            Dim parentObj = New Obj(parentid)
            ' For an object that is not a page, the subtree root becomes the page ancestor with
            ' the highest id. Example: page ancestors 40 and 55 make parentid 55; with no page
            ' ancestor parentid stays the object itself.
            If parentObj.ClassId <> CUClass.Page Then
                Dim parentPageObjs = parentObj.GetParentObjects(CUClass.Page)
                If parentPageObjs.Count > 0 Then
                    Dim maxObjId As Integer = 0
                    For Each parentPageObj As Obj In parentPageObjs
                        If (maxObjId < parentPageObj.Id) Then
                            maxObjId = parentPageObj.Id
                        End If
                    Next
                    parentid = maxObjId
                End If
            End If

            ' Each option is a separate call that builds its own target set, deletes and inserts,
            ' so "1,2" sends four batches in all.
            If (bequeathOptions.Contains("1")) Then
                BequeathCategories(parentid, sourceCatObjId, "1")
            End If

            If (bequeathOptions.Contains("2")) Then
                BequeathCategories(parentid, sourceCatObjId, "2")
            End If

        Catch ex As Exception
            DevLog.Write("ObjAdmin.BequeathCategories", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the category rows of selected descendants of parentId with copies of the rows of
    ''' sourceCatObjId. The SQL defines two CTEs: tmp lists candidate descendants with their
    ''' effective Categories value, and tmp2 adds a parentpageId and a BlockCategoryInheritance flag
    ''' to each candidate. The same CTE text is prepended to both the DELETE and the INSERT batch,
    ''' because a WITH clause only applies to the single statement that follows it.
    ''' </summary>
    Public Shared Sub BequeathCategories(ByVal parentId As Integer, sourceCatObjId As Integer, bequeathOption As String)
        Dim queryGetOBJScat_Temp = New StringBuilder()

        ' ISNULL gives 0 when no field is named BlockCategoryInheritance, so the variable is never
        ' NULL in the later join.
        queryGetOBJScat_Temp.AppendLine("DECLARE @BlockCategoryInheritance_Field_id INT ")
        queryGetOBJScat_Temp.AppendLine("SET @BlockCategoryInheritance_Field_id = ISNULL((SELECT obj_prop_field_id FROM OBJ_PROP_FIELD WHERE propertyname = 'BlockCategoryInheritance'), 0) ")
        queryGetOBJScat_Temp.AppendLine(";WITH tmp AS  ")
        queryGetOBJScat_Temp.AppendLine("(")
        queryGetOBJScat_Temp.AppendLine("    SELECT DISTINCT GetChildObjects_1.*,")
        queryGetOBJScat_Temp.AppendLine("           (")
        queryGetOBJScat_Temp.AppendLine("               SELECT CASE ")
        ' The fallback parent must be class 4 and linked by a relation of type 3 and mode 0; with
        ' no such parent the value becomes NULL and the candidate is dropped by tmp2's value
        ' filter.
        queryGetOBJScat_Temp.AppendLine("                           WHEN ISNULL(VALUE,'') = '' THEN 	-- Get property value from master entry if value is NOT SET")
        queryGetOBJScat_Temp.AppendLine("                                (")
        queryGetOBJScat_Temp.AppendLine("                                    SELECT VALUE")
        queryGetOBJScat_Temp.AppendLine("                                    FROM   OBJ_PROP_VALUE")
        queryGetOBJScat_Temp.AppendLine("                                    WHERE  OBJ_PROP_VALUE.obj_prop_field_id = 72		-- Categories")
        queryGetOBJScat_Temp.AppendLine("                                           AND obj_id = (")
        queryGetOBJScat_Temp.AppendLine("                                                   SELECT parent_obj_id")
        queryGetOBJScat_Temp.AppendLine("                                                   FROM   OBJ_RELATIONS")
        queryGetOBJScat_Temp.AppendLine("                                                          INNER JOIN OBJ")
        queryGetOBJScat_Temp.AppendLine("                                                               ON  dbo.OBJ.obj_id = OBJ_RELATIONS.parent_obj_id")
        queryGetOBJScat_Temp.AppendLine("                                                   WHERE  child_obj_id = GetChildObjects_1.obj_id")
        queryGetOBJScat_Temp.AppendLine("                                                          AND OBJ.obj_class_id = 4")
        queryGetOBJScat_Temp.AppendLine("                                                          AND OBJ_RELATIONS.[type] = 3	-- Inherit")
        queryGetOBJScat_Temp.AppendLine("                                                          AND OBJ_RELATIONS.mode = 0	-- Master entry")
        queryGetOBJScat_Temp.AppendLine("                                               )")
        queryGetOBJScat_Temp.AppendLine("                                )")
        queryGetOBJScat_Temp.AppendLine("                           ELSE VALUE")
        queryGetOBJScat_Temp.AppendLine("                      END")
        queryGetOBJScat_Temp.AppendLine("           ) AS value")
        ' parentId is an Integer, so concatenation yields plain digits; the leading 1 is the flag
        ' GetChildrenListTable passes as includeParent, so parentId itself is a candidate too.
        queryGetOBJScat_Temp.AppendLine("    FROM   dbo.GetChildObjects(1, " & parentId & ") AS GetChildObjects_1")
        queryGetOBJScat_Temp.AppendLine("           INNER JOIN OBJ_PROP_VALUE")
        queryGetOBJScat_Temp.AppendLine("                ON  GetChildObjects_1.obj_Id = OBJ_PROP_VALUE.obj_id")
        queryGetOBJScat_Temp.AppendLine("           INNER JOIN obj")
        queryGetOBJScat_Temp.AppendLine("                ON  obj.obj_id = OBJ_PROP_VALUE.obj_id")
        ' Only relation types up to 2, statuses below 9, classes 3 and 4 and rows of the
        ' Categories field qualify.
        queryGetOBJScat_Temp.AppendLine("    WHERE  (GetChildObjects_1.type <= 2)")
        queryGetOBJScat_Temp.AppendLine("           AND (GetChildObjects_1.status < 9)")
        queryGetOBJScat_Temp.AppendLine("           AND (")
        queryGetOBJScat_Temp.AppendLine("                   (obj_prop_field_id = 72) ")
        queryGetOBJScat_Temp.AppendLine("                   AND GetChildObjects_1.obj_class_id IN (3, 4)")
        queryGetOBJScat_Temp.AppendLine("               )")
        ' The source is excluded so the DELETE batch cannot remove the very rows the INSERT batch
        ' copies; were it a target, the insert would find nothing left to copy.
        queryGetOBJScat_Temp.AppendLine("           AND GetChildObjects_1.obj_Id <> " & sourceCatObjId)
        queryGetOBJScat_Temp.AppendLine(") ")
        queryGetOBJScat_Temp.AppendLine(",tmp2 AS (")
        queryGetOBJScat_Temp.AppendLine("            SELECT *,")
        queryGetOBJScat_Temp.AppendLine("                   ISNULL(")
        queryGetOBJScat_Temp.AppendLine("                       (")
        queryGetOBJScat_Temp.AppendLine("                           SELECT TOP 1 obj_id")
        ' parentpageId is the first class-3 candidate other than parentId that GetParentObjects
        ' returns for the row, or 0 when there is none; TOP 1 without ORDER BY leaves the pick to
        ' the function's row order.
        queryGetOBJScat_Temp.AppendLine("                           FROM   dbo.GetParentObjects(1, tmp.obj_id)")
        queryGetOBJScat_Temp.AppendLine("                           WHERE  obj_id IN (SELECT DISTINCT tmp.obj_id")
        queryGetOBJScat_Temp.AppendLine("                                             FROM   tmp")
        queryGetOBJScat_Temp.AppendLine("                                             WHERE  tmp.obj_class_id = 3)")
        queryGetOBJScat_Temp.AppendLine("                                  AND obj_class_id = 3")
        queryGetOBJScat_Temp.AppendLine("                                  AND obj_id <> " & parentId)
        queryGetOBJScat_Temp.AppendLine("                       ),")
        queryGetOBJScat_Temp.AppendLine("                       0")
        queryGetOBJScat_Temp.AppendLine("                   ) AS parentpageId")
        queryGetOBJScat_Temp.AppendLine(",(CASE ")
        ' The flag is 1 when any object GetParentObjects returns for the row is itself a candidate
        ' and has BlockCategoryInheritance set to '1'.
        queryGetOBJScat_Temp.AppendLine("    WHEN EXISTS ( ")
        queryGetOBJScat_Temp.AppendLine("        SELECT opv.[value] ")
        queryGetOBJScat_Temp.AppendLine("        FROM dbo.GetParentObjects(1, tmp.obj_id) parent ")
        queryGetOBJScat_Temp.AppendLine("            INNER JOIN OBJ_PROP_VALUE opv ON parent.obj_Id = opv.obj_id AND opv.obj_prop_field_id = @BlockCategoryInheritance_Field_id AND opv.[value] = '1' ")
        queryGetOBJScat_Temp.AppendLine("        WHERE parent.obj_Id IN (SELECT DISTINCT temp.obj_id FROM tmp AS temp) ")
        queryGetOBJScat_Temp.AppendLine(") THEN 1 ELSE 0 END) BlockCategoryInheritance ")
        ' Candidates whose effective value is neither N'1' nor N'2', NULL included, never reach
        ' tmp2.
        queryGetOBJScat_Temp.AppendLine("            FROM   tmp WHERE VALUE = N'1' OR VALUE = N'2'")
        queryGetOBJScat_Temp.AppendLine("        )")

        Dim queryGetOBJIds_Temp = New StringBuilder()
        ' Example: a candidate with parentpageId 0 and flag 0 is targeted by "1" and "", one with
        ' parentpageId 312 by "2", and both by any other option; a flag of 1 excludes a candidate
        ' from all three.
        If (bequeathOption = "1" Or bequeathOption = "") Then
            queryGetOBJIds_Temp.AppendLine("(SELECT DISTINCT obj_id FROM   tmp2 WHERE  parentpageid = 0 AND BlockCategoryInheritance <> 1)")
        ElseIf (bequeathOption = "2") Then
            queryGetOBJIds_Temp.AppendLine("(SELECT DISTINCT obj_id FROM   tmp2 WHERE  parentpageid <> 0 AND BlockCategoryInheritance <> 1) ")
        Else
            queryGetOBJIds_Temp.AppendLine("(SELECT DISTINCT obj_id FROM   tmp2 WHERE BlockCategoryInheritance <> 1 ) ")

        End If

        Dim queryDelete As New StringBuilder()
        queryDelete.AppendLine("DELETE ")
        queryDelete.AppendLine("FROM   NL_OBJ_CATEGORIES_TOPICS ")
        queryDelete.AppendLine("WHERE  fk_obj_id IN " & queryGetOBJIds_Temp.ToString())

        ' The DELETE runs first as its own batch; the target set never reads
        ' NL_OBJ_CATEGORIES_TOPICS, so re-evaluating the CTEs for the INSERT yields the same ids.
        ExecNonQuery(queryGetOBJScat_Temp.ToString() + queryDelete.ToString(), 10 * 60)

        Dim queryInsert As New StringBuilder()
        queryInsert.AppendLine("INSERT INTO NL_OBJ_CATEGORIES_TOPICS")
        queryInsert.AppendLine("  (  fk_categories_topics_id,checked,visible,fk_obj_id,mandatory,OrCondition  )")
        queryInsert.AppendLine("SELECT fk_categories_topics_id,")
        queryInsert.AppendLine("       checked,")
        queryInsert.AppendLine("       visible,")
        queryInsert.AppendLine("       x.obj_id,")
        queryInsert.AppendLine("       mandatory,")
        queryInsert.AppendLine("       OrCondition")
        ' The comma join pairs every source row with every target id. Example: 3 category rows on
        ' the source and 4 targets insert 12 rows, 3 per target.
        queryInsert.AppendLine("FROM   NL_OBJ_CATEGORIES_TOPICS, " & queryGetOBJIds_Temp.ToString() & " AS x")
        queryInsert.AppendLine("WHERE  fk_obj_id = " & sourceCatObjId)

        ExecNonQuery(queryGetOBJScat_Temp.ToString() + queryInsert.ToString(), 10 * 60)

    End Sub

    ''' <summary>
    ''' Replaces the category rows of objects that inherit directly from masterId (relation type 3,
    ''' status below 9) and whose effective Categories value is N'1' or N'2' with copies of
    ''' masterId's rows. Unlike the other bequeath overload, every object in tmp2 is targeted, with
    ''' no page or block filter, and no exception is caught here; reached through BequeathCategories
    ''' with option "3", that method's handler logs it.
    ''' </summary>
    Public Shared Sub BequeathCategoriesForChildEntry(ByVal masterId As Integer)
        Dim queryGetOBJScat_Temp = New StringBuilder()
        queryGetOBJScat_Temp.AppendLine(";WITH tmp AS ")
        queryGetOBJScat_Temp.AppendLine("(")
        queryGetOBJScat_Temp.AppendLine("    SELECT DISTINCT OBJ_RELATIONS_1.child_obj_id AS obj_id,")
        queryGetOBJScat_Temp.AppendLine("           (")
        queryGetOBJScat_Temp.AppendLine("               SELECT CASE ")
        queryGetOBJScat_Temp.AppendLine("                           WHEN ISNULL(VALUE, '') = '' THEN -- Get property value from master entry if value is NOT SET")
        queryGetOBJScat_Temp.AppendLine("                                (")
        queryGetOBJScat_Temp.AppendLine("                                    SELECT VALUE")
        queryGetOBJScat_Temp.AppendLine("                                    FROM   OBJ_PROP_VALUE")
        queryGetOBJScat_Temp.AppendLine("                                    WHERE  OBJ_PROP_VALUE.obj_prop_field_id = 72 -- Categories")
        queryGetOBJScat_Temp.AppendLine("                                           AND obj_id = (")
        queryGetOBJScat_Temp.AppendLine("                                                   SELECT parent_obj_id")
        queryGetOBJScat_Temp.AppendLine("                                                   FROM   OBJ_RELATIONS")
        queryGetOBJScat_Temp.AppendLine("                                                          INNER JOIN OBJ")
        queryGetOBJScat_Temp.AppendLine("                                                               ON  dbo.OBJ.obj_id = ")
        queryGetOBJScat_Temp.AppendLine("                                                                   OBJ_RELATIONS.parent_obj_id")
        queryGetOBJScat_Temp.AppendLine("                                                   WHERE  child_obj_id = ")
        queryGetOBJScat_Temp.AppendLine("                                                          OBJ_RELATIONS_1.child_obj_id")
        queryGetOBJScat_Temp.AppendLine("                                                          AND OBJ.obj_class_id = 4")
        queryGetOBJScat_Temp.AppendLine("                                                          AND OBJ_RELATIONS.[type] = 3 -- Inherit")
        queryGetOBJScat_Temp.AppendLine("                                                          AND OBJ_RELATIONS.mode = 0 -- Master entry")
        queryGetOBJScat_Temp.AppendLine("                                               )")
        queryGetOBJScat_Temp.AppendLine("                                )")
        queryGetOBJScat_Temp.AppendLine("                           ELSE VALUE")
        queryGetOBJScat_Temp.AppendLine("                      END")
        queryGetOBJScat_Temp.AppendLine("           ) AS VALUE")
        queryGetOBJScat_Temp.AppendLine("    FROM   OBJ_RELATIONS AS OBJ_RELATIONS_1")
        queryGetOBJScat_Temp.AppendLine("           INNER JOIN OBJ_PROP_VALUE")
        queryGetOBJScat_Temp.AppendLine("                ON  OBJ_RELATIONS_1.child_obj_Id = OBJ_PROP_VALUE.obj_id")
        queryGetOBJScat_Temp.AppendLine("           INNER JOIN obj")
        queryGetOBJScat_Temp.AppendLine("                ON  obj.obj_id = OBJ_PROP_VALUE.obj_id")
        queryGetOBJScat_Temp.AppendLine("    WHERE  (OBJ_RELATIONS_1.type = 3)")
        queryGetOBJScat_Temp.AppendLine("           AND (OBJ_RELATIONS_1.status < 9)")
        queryGetOBJScat_Temp.AppendLine("           AND (obj_prop_field_id = 72)")
        queryGetOBJScat_Temp.AppendLine("           AND OBJ_RELATIONS_1.parent_obj_id = " & masterId)
        queryGetOBJScat_Temp.AppendLine(") ")
        queryGetOBJScat_Temp.AppendLine(",tmp2 AS (")
        queryGetOBJScat_Temp.AppendLine("             SELECT *,")
        queryGetOBJScat_Temp.AppendLine("                    ISNULL(")
        queryGetOBJScat_Temp.AppendLine("                        (")
        queryGetOBJScat_Temp.AppendLine("                            SELECT TOP 1 obj_id")
        queryGetOBJScat_Temp.AppendLine("                            FROM   dbo.GetParentObjects(1, tmp.obj_id)")
        queryGetOBJScat_Temp.AppendLine("                            WHERE  obj_id IN (SELECT DISTINCT tmp.obj_id")
        queryGetOBJScat_Temp.AppendLine("                                              FROM   tmp)")
        queryGetOBJScat_Temp.AppendLine("                                   AND obj_class_id = 4")
        queryGetOBJScat_Temp.AppendLine("                                   AND obj_id <> " & masterId)
        queryGetOBJScat_Temp.AppendLine("                        ),")
        queryGetOBJScat_Temp.AppendLine("                        0")
        queryGetOBJScat_Temp.AppendLine("                    ) AS parentpageId")
        queryGetOBJScat_Temp.AppendLine("             FROM   tmp")
        queryGetOBJScat_Temp.AppendLine("             WHERE  VALUE = N'1' OR  VALUE = N'2'")
        queryGetOBJScat_Temp.AppendLine("         )")

        Dim queryDelete As New StringBuilder()
        queryDelete.AppendLine("DELETE ")
        queryDelete.AppendLine("FROM   NL_OBJ_CATEGORIES_TOPICS ")
        queryDelete.AppendLine("WHERE  fk_obj_id IN (SELECT DISTINCT obj_id FROM   tmp2)")


        ' Both batches go through SqlHelper.ExecuteNonQuery with no timeout argument, unlike the
        ' ExecNonQuery calls of the other overload.
        SqlHelper.ExecuteNonQuery(ConnString, CommandType.Text, queryGetOBJScat_Temp.ToString() + queryDelete.ToString())


        Dim queryInsert As New StringBuilder()
        queryInsert.AppendLine("INSERT INTO NL_OBJ_CATEGORIES_TOPICS")
        queryInsert.AppendLine("  (  fk_categories_topics_id,checked,visible,fk_obj_id,mandatory,OrCondition  )")
        queryInsert.AppendLine("SELECT fk_categories_topics_id,")
        queryInsert.AppendLine("       checked,")
        queryInsert.AppendLine("       visible,")
        queryInsert.AppendLine("       x.obj_id,")
        queryInsert.AppendLine("       mandatory,")
        queryInsert.AppendLine("       OrCondition")
        queryInsert.AppendLine("FROM   NL_OBJ_CATEGORIES_TOPICS, (SELECT DISTINCT obj_id FROM   tmp2) AS x")
        ' Example: masterId with 2 category rows and 3 qualifying children inserts 6 rows, after
        ' the first batch removed those children's old rows.
        queryInsert.AppendLine("WHERE  fk_obj_id = " & masterId)

        SqlHelper.ExecuteNonQuery(ConnString, CommandType.Text, queryGetOBJScat_Temp.ToString() + queryInsert.ToString())


    End Sub


    ''' <summary>
    ''' Creates a new object of classId and places it above childId instead of below it, then does
    ''' the same above each object that inherits from childId, linking the new top object to each
    ''' new copy with an Inheriting relation. Returns the id of the object placed above childId.
    ''' </summary>
    Public Shared Function CreateParentCUObject(ByVal classId As Integer, ByVal objName As String, ByVal childId As Integer) As Integer

        ' create a new CU Object according to the input parameters

        Dim strSQL As String
        Dim subObjId As Integer
        Dim newSubObjId As Integer
        Dim parentId As Integer
        Dim rl As New Relation

        parentId = MakeObject(childId, classId, objName)

        ' Remove old hierarchical parent
        rl.ParentID = childId
        ' MakeObject received childId as its parent id; the relation loaded here, childId as
        ' parent and the new object as child, is removed before AddParent links the pair the other
        ' way round.
        rl.ChildId = parentId
        rl.Load()
        rl.Delete()

        ' AddParent also hangs the new object under the first SubSite, EMail or Page ancestor of
        ' childId when one exists.
        AddParent(parentId, childId)

        ' Get the inheritances

        strSQL = " SELECT child_obj_id as obj_id FROM obj_relations WHERE obj_relations.type = 3 AND obj_relations.parent_obj_id = " & childId
        Dim objectReader As System.Data.SqlClient.SqlDataReader
        objectReader = getReader(strSQL)
        Try
            Do While objectReader.Read()
                subObjId = CInt(objectReader("obj_id"))
                newSubObjId = MakeObject(subObjId, classId, objName)
                ' Remove old hierarchical parent
                rl.ParentID = subObjId
                ' The same Relation instance is reused; its ids are overwritten before each Load,
                ' so each pass removes the relation between that inheritor and its own new copy.
                rl.ChildId = newSubObjId
                rl.Load()
                rl.Delete()


                AddParent(newSubObjId, subObjId)
                ' The inheriting link runs from the new top object to each new copy, at position
                ' 0.
                InsertRelation(parentId, newSubObjId, RelationMode.None, RelationType.Inheriting)
            Loop


        Finally
            objectReader.Close()
        End Try
        UtilHistory.ObjHistory.MakeObj(parentId, True)

        Return parentId
    End Function

    ''' <summary>
    ''' Places the object parentId above this instance's object through the shared overload.
    ''' </summary>
    Public Sub AddParent(ByVal parentId As Integer)
        AddParent(parentId, mId)
    End Sub

    ''' <summary>
    ''' Makes parentId a hierarchical parent of childId. When childId has ancestors of class
    ''' SubSite, else EMail, else Page (checked in that order), parentId is also hung under Item(1)
    ''' of that list with mode FromDetailPage. Example: no SubSite ancestors but EMail ancestors 8
    ''' and 9 give a relation from Item(1) to parentId, then the Normal relation from parentId to
    ''' childId.
    ''' </summary>
    Friend Shared Sub AddParent(ByVal parentId As Integer, ByVal childId As Integer)
        Dim objChild As Obj = New Obj(childId)
        Dim parentObjects As Objects = objChild.GetParentObjects(COID.SubSite)
        If (parentObjects.Count = 0) Then
            parentObjects = objChild.GetParentObjects(COID.EMail)
            If (parentObjects.Count = 0) Then
                parentObjects = objChild.GetParentObjects(COID.Page)
            End If
        End If


        If (parentObjects.Count > 0) Then
            Dim masterId As Integer = parentObjects.Item(1).Id
            InsertRelation(masterId, parentId, RelationMode.FromDetailPage, RelationType.Hierarchical)
        End If
        InsertRelation(parentId, childId, RelationMode.Normal, RelationType.Hierarchical)

    End Sub

    ''' <summary>
    ''' Uses position 0, RelationStatus.None and no position preservation.
    ''' </summary>
    Public Shared Sub InsertRelation(ByVal parentId As Integer, ByVal childId As Integer, ByVal relationMode As RelationMode, ByVal relationType As RelationType)
        InsertRelation(parentId, childId, relationMode, relationType, 0, RelationStatus.None, False)
    End Sub

    ''' <summary>
    ''' Creating the relation is left to udsp_InsertRelation. A relation from an object to itself is
    ''' skipped without error. SqlExceptions go to the application log and are swallowed; any other
    ''' exception reaches the caller. New SqlParameter(6) {} gives seven slots, one per argument.
    ''' </summary>
    Public Shared Sub InsertRelation(ByVal parentId As Integer, ByVal childId As Integer, ByVal relationMode As RelationMode, ByVal relationType As RelationType,
                                             position As Integer, Optional status As RelationStatus = RelationStatus.None, Optional preservePosition As Boolean = False)
        If (parentId = childId) Then Exit Sub
        Dim paras As SqlParameter() = New SqlParameter(6) {}
        paras(0) = New SqlParameter("@parentId", SqlDbType.Int)
        paras(0).Value = parentId
        paras(1) = New SqlParameter("@childId", SqlDbType.Int)
        paras(1).Value = childId
        paras(2) = New SqlParameter("@relationMode", SqlDbType.Int)
        paras(2).Value = relationMode
        paras(3) = New SqlParameter("@relationType", SqlDbType.Int)
        paras(3).Value = relationType
        paras(4) = New SqlParameter("@position", SqlDbType.Int)
        paras(4).Value = position
        paras(5) = New SqlParameter("@status", SqlDbType.Int)
        paras(5).Value = status
        paras(6) = New SqlParameter("@preservePosition", SqlDbType.Bit)
        paras(6).Value = preservePosition
        Try
            ExecNonQuery(CommandType.StoredProcedure, "udsp_InsertRelation", paras, 720)
        Catch ex As Data.SqlClient.SqlException
            WriteApplicationLog(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the relation between oldParentID and childId to newParentID with the given position.
    ''' Nothing is done when oldParentID equals childId; when no matching row exists the UPDATE
    ''' affects nothing and raises no error.
    ''' </summary>
    Public Shared Sub UpdateRelation(ByVal oldParentID As Integer, ByVal newParentID As Integer, ByVal childId As Integer, position As Integer)
        If oldParentID <> childId Then
            Dim strSQL As String = "UPDATE obj_relations SET parent_obj_id = " & newParentID & ", position = " & position & " WHERE parent_obj_id = " & oldParentID & " AND child_obj_id = " & childId
            Dim id As Integer = SqlHelper.ExecuteScalar(ConnString, CommandType.Text, strSQL)
        End If
    End Sub

    ''' <summary>
    ''' Finds class-4 descendants of parentObjectId (the leading 0 is the includeParent flag off)
    ''' that are parent in a relation of mode 8 and type 3, and runs DeleteShadowObjects with
    ''' shadow-relation removal on each. DISTINCT means an object with several such relations is
    ''' handled once.
    ''' </summary>
    Public Shared Sub DeleteShadowObjectsForChildren(ByVal parentObjectId As Integer)
        Dim strSQL As String = ";WITH cont AS (                    SELECT obj_id                    FROM   dbo.GetChildObjects(0, @parentObjectId)                    WHERE  obj_class_id = 4                ) SELECT DISTINCT obj_id FROM   cont        INNER JOIN OBJ_RELATIONS             ON  parent_obj_id = cont.obj_id WHERE  mode = 8        AND TYPE = 3 "

        Dim DS As New DataSet
        Dim paras As SqlParameter() = New SqlParameter(0) {}
        paras(0) = New SqlParameter("@parentObjectId", parentObjectId)
        DS = SqlHelper.ExecuteDataset(ConnString, CommandType.Text, strSQL, paras)
        If DS.Tables.Count > 0 Then
            Dim dr As DataRow

            For Each dr In DS.Tables(0).Rows
                Dim newobj = New Container(Integer.Parse(dr("obj_id").ToString))
                DeleteShadowObjects(newobj)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Delete the shadow copy normally.
    ''' No relation is generated between the deleted object and the shadow-copy object.
    ''' </summary>
    Public Shared Sub DeleteShadowObjects(ByVal deletedObject As Container)
        ' removeShadowRelation True also deletes the object's ShadowCopy-mode inheriting relation
        ' rows.
        DeleteShadowObjects(deletedObject, True)
    End Sub

    ''' <summary>
    ''' Delete normal shadow-copy object.
    ''' </summary>
    ''' <param name="removeShadowRelation">select the shadow-copy relation process</param>
    ''' <remarks>
    ''' - Delete shadow-copy relation before delete the deleted object if removeShadowRelation = TRUE
    ''' </remarks>
    Public Shared Sub DeleteShadowObjects(ByVal deletedObject As Container, ByVal removeShadowRelation As Boolean)

        ' Objects without a stored id, 0 or negative, are ignored.
        If (deletedObject.Id <= 0) Then
            Exit Sub
        End If
        Dim isShadowCopy As Boolean = deletedObject.IsShadowCopy
        Dim parentId = 0
        parentId = deletedObject.ParentId
        ' The shadow task for this parent and object is removed before any relation changes.
        Utility.DeleteShadowTask(parentId, deletedObject.Id)
        ' ShadowCopyDeletable picks the branch: Nothing, empty, "0" or any casing of "false" mark
        ' the object's parent relations Deleted and take down its detail pages; any other value,
        ' such as "1" or "True", turns it into a normal object through ChangeShadowObjectToNormal,
        ' which marks parent relations Deleted only when removeShadowRelation is True.
        Dim shadowCopyDeletable As String = deletedObject.Properties("ShadowCopyDeletable").Value

        If (String.IsNullOrEmpty(shadowCopyDeletable) OrElse shadowCopyDeletable = "0" OrElse shadowCopyDeletable.Equals("false", StringComparison.OrdinalIgnoreCase)) Then

            'Change Relation status to deleted
            For Each bequeathingRelation As Relation In deletedObject.ParentRelations
                bequeathingRelation.Status = RelationStatus.Deleted
            Next
            DeleteDetailPage(deletedObject.Id)
        Else
            If removeShadowRelation = True Then
                ChangeShadowObjectToNormal(deletedObject, True)
            Else
                ChangeShadowObjectToNormal(deletedObject, False)
            End If
        End If

        ' Here the ShadowCopy-mode inheriting rows are deleted outright, whereas the branches
        ' above only set relation status.
        If (removeShadowRelation) Then
            'Delete shadow copy relation
            For Each shadowCopyHeirarchicalRelation As Relation In deletedObject.InheritingRelations
                If shadowCopyHeirarchicalRelation.Mode = RelationMode.ShadowCopy Then
                    shadowCopyHeirarchicalRelation.Delete()
                End If
            Next
        End If

        ' If object is master
        Dim bequeathingRelations = deletedObject.BequeathingRelations
        For Each relation As Relation In bequeathingRelations
            If (relation.Mode = RelationMode.ShadowCopy And relation.RelationType = RelationType.Inheriting) Then
                Dim shadowBequeathShadowCopyDeletable As String = relation.ChildObj.Properties("ShadowCopyDeletable").Value
                If (String.IsNullOrEmpty(shadowBequeathShadowCopyDeletable) OrElse shadowBequeathShadowCopyDeletable = "0" OrElse shadowBequeathShadowCopyDeletable.Equals("false", StringComparison.OrdinalIgnoreCase)) Then
                    For Each relationForShadow As Relation In relation.ChildObj.ParentRelations
                        ChangeAllStatusToModified(relation.ChildObj)
                        relationForShadow.Status = RelationStatus.Deleted
                    Next

                    DeleteDetailPage(relation.ChildObj.Id)
                Else
                    ChangeShadowObjectToNormal(relation.ChildObj, False)
                End If
            End If
        Next


    End Sub

    ''' <summary>
    ''' Detaches a shadow copy from its source by setting its ShadowCopy-mode inheriting relations
    ''' to Deleted; only status changes, the rows stay. With deleteObj True its parent relations are
    ''' marked Deleted too, as the non-deletable branch of DeleteShadowObjects does.
    ''' </summary>
    Public Shared Sub ChangeShadowObjectToNormal(ByVal shadowObj As Obj, ByVal deleteObj As Boolean)
        Dim eachRelation As Relation

        'Remove inherit of shadow copy object
        For Each eachRelation In shadowObj.InheritingRelations
            If (eachRelation.Mode = RelationMode.ShadowCopy) Then
                eachRelation.Status = RelationStatus.Deleted
            End If
        Next

        If deleteObj Then
            'Change Relation status to deleted
            For Each eachRelation In shadowObj.ParentRelations
                eachRelation.Status = RelationStatus.Deleted
            Next
        End If
    End Sub

    ''' <summary>
    ''' Copies one property from sourceObject to shadowObject. The "value" property, in any casing,
    ''' goes language by language through the Obj API; any other name goes through one SQL batch
    ''' that matches the field by lower-cased name. Any exception is logged to DevLog and swallowed.
    ''' </summary>
    Public Shared Sub CopyPropertyForShadowObject(ByVal sourceObject As Obj, ByVal shadowObject As Obj, ByVal propertyName As String)
        Try
            If propertyName.Equals("value", StringComparison.OrdinalIgnoreCase) Then
                Dim lang As Language

                For Each lang In sourceObject.Languages
                    ' Setting LanguageCode selects the language that Properties reads and writes;
                    ' both objects are left on the last language of the loop.
                    sourceObject.LanguageCode = lang.Id
                    Dim p = sourceObject.Properties("value")
                    ' Languages where the source property has no id above 0 are skipped, so the
                    ' shadow keeps its own value there.
                    If (p.Id > 0) Then
                        shadowObject.LanguageCode = lang.Id
                        shadowObject.Properties("value").Value = sourceObject.Properties("value").LongValue
                    End If

                Next

            Else
                ' The batch inserts shadow rows for languages the shadow lacks and then overwrites
                ' every shadow row of the field from the source row in the same language. Example:
                ' source has languages 1 and 2, shadow only 1: the insert adds language 2 and the
                ' update refreshes language 1. For a shadow row in a language the source lacks,
                ' the update's subquery yields NULL.
                Dim query = New StringBuilder()
                query.AppendLine("DECLARE @obj_prop_field_id INT")
                ' An unknown property name gives field id 0 through ISNULL.
                query.AppendLine("SET  @obj_prop_field_id = ISNULL((SELECT obj_prop_field_id FROM  OBJ_PROP_FIELD WHERE lower(propertyname) = lower(@propertyname)),0) ")
                query.AppendLine(";WITH source AS ( ")
                query.AppendLine("                    SELECT OBJ_PROP_VALUE.* ")
                query.AppendLine("                    FROM   OBJ_PROP_VALUE ")
                query.AppendLine("                    WHERE  obj_id = @sourceobj ")
                query.AppendLine("                           AND obj_prop_field_id = @obj_prop_field_id ")
                query.AppendLine("                ), ")
                query.AppendLine(" shadow AS ( ")
                query.AppendLine("               SELECT OBJ_PROP_VALUE.* ")
                query.AppendLine("               FROM   OBJ_PROP_VALUE ")
                query.AppendLine("               WHERE  obj_id = @shadowobj ")
                query.AppendLine("                      AND obj_prop_field_id = @obj_prop_field_id ")
                query.AppendLine("           ) ")
                query.AppendLine("INSERT INTO OBJ_PROP_VALUE ")
                query.AppendLine("  ( ")
                query.AppendLine("    obj_id, ")
                query.AppendLine("    obj_prop_field_id, ")
                query.AppendLine("    [value], ")
                query.AppendLine("    language_id ")
                query.AppendLine("  ) ")
                query.AppendLine("SELECT DISTINCT ")
                query.AppendLine("       @shadowobj AS obj_id, ")
                query.AppendLine("       source.obj_prop_field_id, ")
                query.AppendLine("       source.[value], ")
                query.AppendLine("       source.language_id ")
                query.AppendLine("FROM   source ")
                query.AppendLine("WHERE  ( ")
                query.AppendLine("           SELECT COUNT(obj_prop_value_id) ")
                query.AppendLine("           FROM   shadow ")
                query.AppendLine("           WHERE  obj_prop_field_id = source.obj_prop_field_id ")
                query.AppendLine("                  AND language_id = source.language_id ")
                query.AppendLine("       ) = 0 ")
                query.AppendLine("UPDATE OBJ_PROP_VALUE ")
                query.AppendLine("SET    [value] = ( ")
                query.AppendLine("           SELECT VALUE ")
                query.AppendLine("           FROM   OBJ_PROP_VALUE so ")
                query.AppendLine("           WHERE  so.obj_id = @sourceobj ")
                query.AppendLine("                  AND so.obj_prop_field_id = OBJ_PROP_VALUE.obj_prop_field_id ")
                query.AppendLine("                  AND so.language_id = OBJ_PROP_VALUE.language_id ")
                query.AppendLine("       ) ")
                query.AppendLine("WHERE  OBJ_PROP_VALUE.obj_id = @shadowobj ")
                query.AppendLine("       AND OBJ_PROP_VALUE.obj_prop_field_id = @obj_prop_field_id ")
                Dim Paras As SqlParameter()
                ReDim Paras(2)


                Paras(0) = New SqlParameter("@propertyname", propertyName)
                Paras(1) = New SqlParameter("@sourceobj", sourceObject.Id)
                Paras(2) = New SqlParameter("@shadowobj", shadowObject.Id)

                Dim returnValue As Integer = SqlHelper.ExecuteNonQuery(ConnString, CommandType.Text, query.ToString(), Paras)

            End If
        Catch ex As Exception
            DevLog.Write("ObjAdmin.CopyPropertyForShadowObject", ex.Message)
        End Try


    End Sub


    ''' <summary>
    ''' Marks every parent and inheriting relation of each page GetParentDetailPages returns as
    ''' Deleted; the pages' own rows are not removed here.
    ''' </summary>
    Public Shared Sub DeleteDetailPage(ByVal containerId As Integer)
        Dim parentPageList = GetParentDetailPages(containerId)
        For Each page As Obj In parentPageList
            For Each bequeathRelation As Relation In page.ParentRelations
                bequeathRelation.Status = RelationStatus.Deleted
            Next

            For Each inheritRelation As Relation In page.InheritingRelations
                inheritRelation.Status = RelationStatus.Deleted
            Next

        Next


    End Sub

    '<summary>Copies a complete object.</summary>
    Public Function Copy() As Obj
        ' Target 0 leaves the copy with the parent relations relationCopy gives it, and no
        ' inheriting link back to the source is made.
        Return copy(0, False)
    End Function

    Public Function Copy(ByVal targetParentId As Integer) As Obj
        Return copy(targetParentId, False)
    End Function

    ''' <summary>
    ''' Copies this object's whole subtree and returns the new root. The order matters: the pairing
    ''' collections must be filled before relationCopy reads them, the target relation is set after
    ''' relationCopy so it replaces the copy's rebuilt parents, and CopyInheritingRelation needs
    ''' both subtrees in place to match them by row. Pages are renamed last because IsRenamePage
    ''' reads their relations.
    ''' </summary>
    Public Function Copy(ByVal targetParentId As Integer, ByVal inheritanceRelation As Boolean) As Obj
        Dim newId As Integer = copyObject(mId)

        ' CopyObject returns 0 after logging a failure, and that 0 is turned into an exception
        ' before anything else is changed.
        If newId = 0 Then
            Throw New Exception("ObjAdmin.Copy function error - Inner function CopyObject() ")
        End If

        'Store the newly copied object in a collection
        mcolSource = New Microsoft.VisualBasic.Collection
        mcolCopy = New Microsoft.VisualBasic.Collection

        mcolSource.Add(mId, "M" & mId)
        mcolCopy.Add(newId, "M" & newId)

        ' With reference False, copyChildObjects does not rename copied pages.
        copyChildObjects(newId, mId, False)

        ' Newsletters also need their selection definition copied from mId to newId.
        If (mObj.ClassID = COID.Newsletter) Then
            Dim nl As New Newsletter
            nl.CopySelectionDefinition(mId, newId)
        End If

        'Copy all objects of the CO_PAGE parentclass
        Dim pages As IList(Of Integer) = copyParentPages(mId, True, False)

        ' relationCopy rebuilds relations for every pair collected so far, including the pages
        ' copyParentPages added.
        relationCopy()

        If targetParentId > 0 Then
            ' Every relation with the copy as child is removed, whatever its type and including
            ' those relationCopy just created, and replaced by one Normal hierarchical relation
            ' under targetParentId.
            Dim strSQL As String = "Delete FROM obj_relations WHERE child_obj_id = " & newId
            SqlHelper.ExecuteNonQuery(ConnString, CommandType.Text, strSQL)
            InsertRelation(targetParentId, newId, RelationMode.Normal, RelationType.Hierarchical)
        End If

        ' Copy is the function's implicit return variable, used here to hold the new object before
        ' it inherits settings from mObj.
        Copy = New Obj(newId)
        Copy.inheritSettings(mObj)

        If (inheritanceRelation) Then
            ' Pages and newsletters get no Inheriting relation to their source from this step.
            If (Copy.ClassID <> COID.Page AndAlso Copy.ClassID <> COID.Newsletter) Then
                InsertRelation(mId, newId, RelationMode.None, RelationType.Inheriting)
            End If
        End If
        ' Runs in both cases; inheritanceRelation also makes copied children that have no
        ' inheriting relation of their own inherit from their originals.
        CopyInheritingRelation(mId, newId, inheritanceRelation)
        RenamePages(pages)

        If (UtilCommon.CheckUsingPropertyValueLookup()) Then
            Dim listChild = UtilCommon.childWithLookup3(newId)
            If (listChild.Count > 0) Then
                UtilCommon.setFileInfo(newId)
            End If
        End If


        UtilHistory.ObjHistory.BatchMakeObj(Copy, False)

        Return Copy
    End Function

    Public Function AddEntry() As Container
        Return AddEntry(0)
    End Function

    ' Copies the Container and the subcontainer object without reference
    ' returns a Container object
    Public Function AddEntry(ByVal targetParentId As Integer) As Container
        Return AddEntry(targetParentId, False)
    End Function

    ''' <summary>
    ''' Copies every type-2 child of this object, links each original to its copy with an Inheriting
    ''' relation, copies its subtree with reference True and copies its parent pages. Only the last
    ''' copy made, newSubId, is moved under targetParentId and returned as a Container; with no
    ''' type-2 child newSubId stays 0 and the Container is built for id 0.
    ''' </summary>
    Public Function AddEntry(ByVal targetParentId As Integer, ByVal isNotDeleteRelation As Boolean) As Container

        Dim newSubId As Integer = 0
        Dim newId As Integer = 0
        Dim subId As Integer
        Dim cnObj As Container
        Dim strSQL As String = " Select child_obj_id From obj_relations WHERE type = 2 AND parent_obj_id = " & mId
        Dim id As Integer
        Dim objectReader As System.Data.SqlClient.SqlDataReader = getReader(strSQL)
        ' Fresh pairing collections; each entry and its copy are appended in step so relationCopy
        ' can pair them by index.
        mcolSource = New Microsoft.VisualBasic.Collection
        mcolCopy = New Microsoft.VisualBasic.Collection
        Dim newPageIds As IList(Of Integer) = New List(Of Integer)
        Do While objectReader.Read()
            subId = CInt(objectReader("child_obj_id"))
            newSubId = copyObject(subId)
            mcolSource.Add(subId)
            mcolCopy.Add(newSubId)
            InsertRelation(subId, newSubId, RelationMode.None, RelationType.Inheriting)
            ' reference True makes copyChildObjects rename copied pages as they are created.
            copyChildObjects(newSubId, subId, True)
            ' Page copies of every entry are gathered so they can be renamed together once
            ' relationCopy has linked them.
            For Each id In copyParentPages(subId, True, True)
                newPageIds.Add(id)
            Next
        Loop

        objectReader.Close()
        relationCopy()

        If targetParentId > 0 Then

            'Delete the old parent object from container shadow copy
            If (Not isNotDeleteRelation) Then
                ' Only type-1 parents of the copy are removed; with isNotDeleteRelation True they
                ' stay and targetParentId becomes an additional parent.
                strSQL = "Delete FROM obj_relations WHERE type=1 AND child_obj_id = " & newSubId
                SqlHelper.ExecuteNonQuery(ConnString, CommandType.Text, strSQL)
            End If
            InsertRelation(targetParentId, newSubId, RelationMode.Normal, RelationType.Hierarchical)
        Else
            ' With no target, the container's ParentId is set to this object, mId.
            targetParentId = mId
        End If

        RenamePages(newPageIds)

        'Inheriting and exluding of Container
        cnObj = New Container(newSubId)
        cnObj.ParentId = targetParentId
        ' Settings are inherited from this object, not from the target parent.
        cnObj.inheritSettings(mObj)

        AddEntry = cnObj
        ' Publishing checks run on the new container before its history is written.
        UtilPublishCheck.ValidatePublishByContainer(cnObj, True)
        UtilHistory.ObjHistory.BatchMakeObj(cnObj, False)
    End Function
    ''' <summary>
    ''' For each direct child of this object, finds the target child with the same ObjName and
    ''' copies Value, Filename and Path; children with no match on the target are skipped, and the
    ''' target's extra children are untouched.
    ''' </summary>
    Public Sub CopyContent(ByVal targetObj As Obj)
        Dim targetSub As Obj
        Dim sourceSub As Obj
        For Each sourceSub In mObj.Objects
            targetSub = targetObj.Objects(sourceSub.ObjName)
            If Not targetSub Is Nothing Then
                targetSub.Properties("Value").Value = sourceSub.Properties("Value").LongValue
                targetSub.Properties("Filename").Value = sourceSub.Properties("Filename").Value
                targetSub.Properties("Path").Value = sourceSub.Properties("Path").Value
            End If
        Next
    End Sub

    ' Changes the status of the Container
    Public Sub ChangeStatus(ByVal status As RelationStatus)
        Dim r As Relation
        ' Every relation in mObj.Relations ends with the given status; ones that already have it
        ' are not reassigned.
        For Each r In mObj.Relations
            If r.Status <> status Then
                r.Status = status
            End If
        Next
    End Sub

    Public Sub RemoveGroup(ByVal groupId As Integer)
        RemoveGroup(groupId, True)
    End Sub

    ''' <summary>
    ''' Removes the group's obj_user rows for this object, and with applyToChildObjects for its
    ''' whole subtree via GetChildObjects with includeParent set. Group history is written before
    ''' the rows go, whereas InsertGroup writes it after inserting.
    ''' </summary>
    Public Sub RemoveGroup(ByVal groupId As Integer, ByVal applyToChildObjects As Boolean)
        UtilHistory.GroupHistory.DeleteGroup(groupId, mId, applyToChildObjects)

        Dim strSQL As String
        Dim objCnn As New SqlClient.SqlConnection(ConnString)
        Dim objCmd As New SqlClient.SqlCommand

        ' The connection opens before the Try, so a failure to open leaves nothing to close; once
        ' open, the Finally closes it even if the DELETE fails.
        objCnn.Open()

        If applyToChildObjects Then
            strSQL = "Delete From [obj_user] " &
                        " WHERE user_id = " & groupId & " AND obj_id IN " &
                        " (SELECT Distinct obj_Id FROM GetChildObjects(1, " & mId & "))"
        Else
            strSQL = "Delete From [obj_user] " &
                        " WHERE user_id = " & groupId & " AND obj_id = " & mId
        End If

        Try
            objCmd.CommandText = strSQL
            ' CommandTimeout is in seconds, giving the statement up to five minutes.
            objCmd.CommandTimeout = 300
            objCmd.CommandType = CommandType.Text
            objCmd.Connection = objCnn
            objCmd.ExecuteNonQuery()
        Finally
            objCnn.Close()
        End Try
        ' Reached only after a successful delete; an exception skips the clearing of mObj's
        ' references.
        mObj.clearReferences()
    End Sub

    Public Sub InsertGroup(ByVal groupId As Integer)
        InsertGroup(groupId, True)
    End Sub

    ''' <summary>
    ''' Grants the group on this object and, with applyToChildObjects, on its subtree. Each insert
    ''' is guarded by a per-object COUNT(*) = 0 check, so objects that already have the group are
    ''' skipped and repeating the call adds no duplicate rows.
    ''' </summary>
    Public Sub InsertGroup(ByVal groupId As Integer, ByVal applyToChildObjects As Boolean)
        Dim strSQL As String
        Dim objCnn As New SqlClient.SqlConnection(ConnString)
        Dim objCmd As New SqlClient.SqlCommand

        objCnn.Open()

        If applyToChildObjects Then
            strSQL = "INSERT INTO OBJ_USER (user_id, obj_id) " &
                    "SELECT Distinct " & groupId & " AS id, " &
                                     "obj_Id " &
                              "FROM  GetChildObjects(1, " & mId & ") GetChildObjects " &
                              "WHERE ((SELECT COUNT(*) " &
                                        "FROM OBJ_USER " &
                                        "WHERE GetChildObjects.obj_id = OBJ_USER.obj_id " &
                                             "AND OBJ_USER.user_id = " & groupId & ") = 0)"

        Else
            ' Selecting from Obj filtered to mId yields at most one row, so only this object is
            ' granted.
            strSQL = "INSERT INTO OBJ_USER (user_id, obj_id) SELECT Distinct " & groupId &
                    " AS id, obj_Id" &
                    " FROM Obj Obj1" &
                    " WHERE obj_id=" & mId & " AND ((SELECT COUNT(*) " &
                                    "FROM OBJ_USER WHERE Obj1.obj_id = OBJ_USER.obj_id" &
                                    " AND OBJ_USER.user_id = " & groupId & ") = 0)"
        End If

        Try
            objCmd.CommandText = strSQL
            objCmd.CommandTimeout = 300
            objCmd.CommandType = CommandType.Text
            objCmd.Connection = objCnn
            objCmd.ExecuteNonQuery()
        Finally
            objCnn.Close()
        End Try
        mObj.clearReferences()

        ' History is written only after the insert succeeded.
        UtilHistory.GroupHistory.MakeGroup(groupId, mId, applyToChildObjects)
    End Sub

    ''' <summary>
    ''' Removes the language from the whole subtree from GetChildObjects with includeParent set;
    ''' there is no single-object variant. History is logged before the delete.
    ''' </summary>
    Public Sub RemoveLanguage(ByVal langId As Integer)
        UtilHistory.LanguageHistory.deleteLanguage(langId, mId)

        Dim strSQL As String = "Delete From obj_language " &
            " WHERE language_id = " & langId & " AND obj_id IN " &
            " (SELECT Distinct obj_Id FROM GetChildObjects(1, " & mId & "))"

        SqlHelper.ExecuteNonQuery(ConnString, CommandType.Text, strSQL)
        mObj.clearReferences()
    End Sub

    ''' <summary>
    ''' Adds the language to this object and every descendant that lacks it; the COUNT(*) = 0 guard
    ''' skips those that already have it, so repeated calls insert nothing new.
    ''' </summary>
    Public Sub InsertLanguage(ByVal langId As Integer)
        Dim strSQL As String = "INSERT INTO obj_language (language_id, obj_id) " &
                "SELECT Distinct " & langId & " AS id, " &
                                 "obj_Id " &
                          "FROM  GetChildObjects(1, " & mId & ") GetChildObjects " &
                          "WHERE ((SELECT COUNT(*) " &
                                    "FROM obj_language " &
                                    "WHERE GetChildObjects.obj_id = obj_language.obj_id " &
                                         "AND obj_language.language_id = " & langId & ") = 0)"

        SqlHelper.ExecuteNonQuery(ConnString, CommandType.Text, strSQL)
        mObj.clearReferences()

        UtilHistory.LanguageHistory.MakeLanguage(langId, mId)
    End Sub

    Public Shared Sub UpdateLastModifyInformation(ByVal modifiedObject As Obj)
        ' Assigns the caption its current value, so the only effect is whatever assigning a
        ' property Value does.
        modifiedObject.Properties.Item("Caption").value = modifiedObject.Properties.Item("Caption").value
    End Sub

    ' Reorder the positions of child relations
    Public Sub ReOrderChildRelation()
        ' Numbers the hierarchical child relations 1, 2, 3 and so on in the order of mObj.Objects;
        ' children linked by other types keep their positions and take no number. Example:
        ' children A (hierarchical), B (inheriting), C (hierarchical) give A position 1 and C
        ' position 2.
        Dim i As Integer = 0
        Dim oChildObject As Obj
        Dim rl As Relation
        For Each oChildObject In mObj.Objects
            rl = oChildObject.GetRelationTo(mObj.Id)
            If rl.RelationType = RelationType.Hierarchical Then
                i = i + 1
                oChildObject.GetRelationTo(mObj.Id).saveField(i, "Position")
            End If
        Next
    End Sub

    ' Returns the MasterId
    Friend Shared Function getMasterId(ByVal objId As Integer) As Integer
        Dim strSQL As String
        Dim subId As Integer

        ' Returns the child of objId's first type-2 relation, or 0 when there is none; with
        ' several, the server's row order decides, as there is no ORDER BY.
        strSQL = " SELECT child_obj_id FROM  obj_relations" +
                 " Where obj_relations.type = 2 " +
                 " AND obj_relations.parent_obj_id = " & objId

        Dim objectReader As System.Data.SqlClient.SqlDataReader
        objectReader = getReader(strSQL)
        If objectReader.Read() Then
            subId = CInt(objectReader("child_obj_id"))

        Else
            subId = 0
        End If
        objectReader.Close()
        Return subId
    End Function

    ' Find out if one object (page) exists in an object (library) by searching recursively from the parentid
    Public Shared Function findObjRecursion(ByVal parentId As Integer, ByVal objName As String) As Integer
        Dim strSQL As String
        Dim objectReader As System.Data.SqlClient.SqlDataReader
        Dim objectReader2 As System.Data.SqlClient.SqlDataReader
        Dim objId As Integer = 0

        ' Looks among parentId's children through relations of type below 2 for one named objName;
        ' Nothing is searched as an empty string.
        strSQL = " SELECT obj.obj_id FROM obj INNER JOIN " +
                 " obj_relations ON " +
                 " obj.obj_id = obj_relations.child_obj_id" +
                 " Where  obj_relations.type < 2 " +
                 " AND objname=@objName AND obj_relations.parent_obj_id = " & parentId

        objectReader = SqlHelper.ExecuteReader(ConnString, CommandType.Text, strSQL, New SqlParameter("@objName", If(objName, String.Empty)))
        If objectReader.Read() Then
            objId = CInt(objectReader("obj_id"))

        End If
        objectReader.Close()

        ' Not found at this level: each child is searched in turn, depth first, and the first hit
        ' at any depth ends the search. 0 means no match anywhere below parentId. The reader stays
        ' open during the recursive calls.
        If objId = 0 Then
            strSQL = " SELECT obj.obj_id FROM obj INNER JOIN " +
                 " obj_relations ON " +
                 " obj.obj_id = obj_relations.child_obj_id" +
                 " Where  obj_relations.type < 2 " +
                 " AND obj_relations.parent_obj_id = " & parentId

            objectReader = getReader(strSQL)
            Do While objectReader.Read()
                objId = findObjRecursion(CInt(objectReader("obj_id")), objName)
                If objId > 0 Then
                    Exit Do
                End If
            Loop
            objectReader.Close()
        End If
        Return objId
    End Function

    Friend Shared Function objLangCheck(ByVal objId As Integer, ByVal langId As Integer) As Boolean


        ' True when obj_language has at least one row for this object and language.
        Dim strSQL As String = "SELECT TOP 1 obj_language.language_id FROM obj_language" +
                       " Where obj_language.language_id = " & langId &
                       " AND obj_language.obj_id = " & objId

        Dim objectReader As SqlClient.SqlDataReader
        objectReader = getReader(strSQL)
        If objectReader.Read() Then
            objLangCheck = True
        Else
            objLangCheck = False
        End If
        objectReader.Close()
        objectReader = Nothing

    End Function

    Friend Shared Function objLangCheckDeleted(ByVal objId As Integer, ByVal langId As Integer) As Boolean


        ' Same test against obj_language_hist.
        Dim strSQL As String = "SELECT TOP 1 obj_language_hist.language_id FROM obj_language_hist" +
                       " Where obj_language_hist.language_id = " & langId &
                       " AND obj_language_hist.obj_id = " & objId

        Dim objectReader As SqlClient.SqlDataReader
        objectReader = getReader(strSQL)
        If objectReader.Read() Then
            objLangCheckDeleted = True
        Else
            objLangCheckDeleted = False
        End If
        objectReader.Close()
        objectReader = Nothing

    End Function

    Friend Shared Function objPublish(ByVal aObjectId As Integer, ByVal aLanguageId As Integer) As Boolean

        ' True only when a row for the object and language has both Publish and PublishAsChild set
        ' to 1. With no such row ExecuteScalar returns Nothing, ToString throws, and the Catch
        ' returns False; a NULL Obj_Language_Id comes back as 0 through ISNULL and also gives
        ' False.
        objPublish = False

        Dim paras As SqlParameter() = New SqlParameter(1) {}
        Dim suffix As Integer = 0
        paras(suffix) = New SqlParameter("@aObjectId", System.Data.SqlDbType.Int)
        paras(suffix).Value = aObjectId
        suffix += 1
        paras(suffix) = New SqlParameter("@aLanguageId", System.Data.SqlDbType.Int)
        paras(suffix).Value = aLanguageId

        Dim cmdString As String = "SELECT TOP 1 ISNULL([Obj_Language_Id],0)" +
                                  " FROM [Obj_Language]" +
                                  " WHERE [Obj_Language].[Obj_Id] = @aObjectId" +
                                  " AND [Obj_Language].[Language_Id] = @aLanguageId" +
                                  " AND [Publish] = 1" +
                                  " AND [PublishAsChild] = 1"

        Try
            If (Not SqlHelper.ExecuteScalar(ConnString, CommandType.Text, cmdString, paras).ToString().Equals("0")) Then
                objPublish = True
            End If
        Catch ex As Exception
            objPublish = False
        End Try

    End Function

    Friend Shared Function objPublishLanguages(ByVal aObjectId As Integer) As Dictionary(Of Integer, String)
        Dim ds As New DataSet
        Dim dv As New DataView

        Dim languages As New Dictionary(Of Integer, String)
        Dim cmdString As String
        Dim paras(0) As SqlParameter
        Dim suffix As Integer = 0

        ' The placeholder 0 = "No ENTRY" is returned when the object has no published, active
        ' language. When rows exist it is cleared and each language id is added once with its
        ' name; a failure part-way returns whatever was collected, since the exception is
        ' swallowed.
        languages.Add(0, "No ENTRY")

        paras(suffix) = New SqlParameter("@aObjectId", System.Data.SqlDbType.Int)
        paras(suffix).Value = aObjectId

        suffix += 1

        Try
            cmdString = "SELECT [Obj_Language].[Language_Id], [Language].[Name]" +
                        " FROM [Obj_Language]" +
                        " INNER JOIN [Language]" +
                        " ON [LANGUAGE].[Language_Id] = [Obj_Language].[Language_Id]" +
                        " AND [Language].[Active] = 1" +
                        " WHERE [Obj_Language].[Obj_Id] = @aObjectId " +
                        " AND [Obj_Language].[Publish] = 1" +
                        " AND [Obj_Language].[PublishAsChild] = 1"

            ds = SqlHelper.ExecuteDataset(ConnString, CommandType.Text, cmdString, paras)

            If ds IsNot Nothing AndAlso ds.Tables.Count > 0 Then
                dv = New DataView(ds.Tables(0))
                If (dv.Count > 0) Then
                    languages.Clear()
                    For i As Integer = 0 To dv.Count - 1
                        If (Not languages.ContainsKey(CInt(dv(i).Item(0).ToString()))) Then
                            languages.Add(CInt(dv(i).Item(0).ToString()), dv(i).Item(1).ToString())
                        End If

                    Next
                End If
            End If
        Catch ex As Exception
        End Try
        Return languages
    End Function

    Friend Shared Sub saveObjname(ByVal objId As Integer, ByVal objName As String)
        ' Strips spaces, single quotes and double quotes, then cuts the result to 200 characters
        ' before saving. Example: "My 'Page' 1" becomes "MyPage1". Nothing leaves the stored name
        ' unchanged.
        If objName Is Nothing = False Then
            objName = objName.Replace(" ", "")
            objName = objName.Replace("'", "")
            objName = objName.Replace("""", "")
            If Len(objName) > 200 Then
                objName = objName.Substring(0, 200)
            End If
            Dim strSQL As String = "UPDATE obj SET objname=@objName" +
                                   " WHERE obj_id = " & objId
            SqlHelper.ExecuteNonQuery(ConnString, CommandType.Text, strSQL, New SqlParameter("@objName", objName))

        End If

    End Sub

    Friend Shared Function getObjectStatus(ByVal aObjectId As Integer) As Integer
        Dim paras As SqlParameter() = New SqlParameter(0) {}
        paras(0) = New SqlParameter("@ObjectId", System.Data.SqlDbType.Int)
        paras(0).Value = aObjectId

        ' With no obj row ExecuteScalar returns Nothing, which CInt turns into 0; a NULL status or
        ' any database error gives -1.
        Dim cmdString As String = " SELECT Status_Obj" +
                                  " FROM obj WHERE obj_id = @ObjectId"
        Try
            getObjectStatus = CInt(SqlHelper.ExecuteScalar(ConnString, CommandType.Text, cmdString, paras))

        Catch ex As Exception
            getObjectStatus = -1
        End Try
    End Function

    Friend Shared Sub saveObjectStatus(ByVal aObjectId As Integer, ByVal aObjectStatus As Integer)
        ' Sends object, status and current user to udsp_CU_Handle_PagesObjectStatus. Outside a web
        ' request HttpContext.Current is Nothing, the inner Catch swallows the resulting exception
        ' and the user stays 0, which is sent as Nothing instead of 0. Every failure, the
        ' procedure call included, is swallowed without logging.
        Try
            Dim paras As SqlParameter() = New SqlParameter(2) {}
            Dim suffix As Integer = 0
            paras(suffix) = New SqlParameter("@aObjectId", System.Data.SqlDbType.Int)
            paras(suffix).Value = aObjectId

            suffix += 1
            paras(suffix) = New SqlParameter("@aObjectStatus", System.Data.SqlDbType.Int)
            paras(suffix).Value = aObjectStatus
            Dim currentUserId As Integer

            currentUserId = 0
            Try
                If (System.Web.HttpContext.Current.Request IsNot Nothing) Then
                    currentUserId = UserID(System.Web.HttpContext.Current.Request)
                End If
            Catch
            End Try

            suffix = suffix + 1
            paras(suffix) = New SqlParameter("@aUserId", System.Data.SqlDbType.Int)
            paras(suffix).Value = IIf(currentUserId > 0, currentUserId, Nothing)

            SqlHelper.ExecuteNonQuery(ConnString, CommandType.StoredProcedure, "udsp_CU_Handle_PagesObjectStatus", paras)

        Catch ex As Exception
        End Try
    End Sub


    'ContentUpdate objects methods

    '< summary>Create a new object copy of the passed object and return the new object id
    '<permissions>createAble
    Friend Shared Function CopyObject(ByVal sourceObjId As Integer) As Integer
        ' Copies one object row through the CopyObject procedure and returns the @Id output. 100 *
        ' DefaultCommandTimeout = 6000 goes to CreateCommand as its timeout. Any exception,
        ' including an id that cannot convert to Integer, is logged and 0 is returned, which Copy
        ' treats as failure; the Finally closes the connection before a value leaves the method.
        Dim paras As SqlParameter() = New SqlParameter(1) {}
        paras(0) = New SqlParameter("@source_obj_id", SqlDbType.Int)
        paras(0).Value = sourceObjId
        paras(1) = New SqlParameter("@Id", SqlDbType.Int)
        paras(1).Direction = ParameterDirection.Output
        Dim objCnn = New SqlConnection(ConnString)
        objCnn.Open()

        Try
            Dim command As SqlCommand = Utility.CreateCommand(objCnn, "CopyObject", 100 * DefaultCommandTimeout)
            command.Parameters.AddRange(paras)
            command.ExecuteNonQuery()
            Return paras(1).Value
        Catch ex As Exception

            DevLog.Write("ObjAdmin.CopyObject", ex.Message)
        Finally
            If (objCnn IsNot Nothing AndAlso objCnn.State <> ConnectionState.Closed) Then objCnn.Close()
        End Try

        Return 0
    End Function

    '< summary>Create a new object and return the new object id
    '<permissions>createAble
    Friend Shared Function MakeObject(ByVal parentObjId As Integer, ByVal ClassId As Integer, ByVal objName As String) As Integer
        Return MakeObject(parentObjId, ClassID, objName, 0)
    End Function

    Friend Shared Function MakeObject(ByVal parentObjId As Integer, ByVal ClassId As Integer, ByVal objName As String, ByVal position As Integer) As Integer
        Dim paras As SqlParameter() = New SqlParameter(4) {}
        paras(0) = New SqlParameter("@parent_obj_id", SqlDbType.Int)
        paras(0).Value = parentObjId
        paras(1) = New SqlParameter("@class_id", SqlDbType.Int)
        paras(1).Value = classID
        paras(2) = New SqlParameter("@objname", SqlDbType.NVarChar)
        paras(2).Value = objName
        paras(3) = New SqlParameter("@position", SqlDbType.Int)
        paras(3).Value = position
        paras(4) = New SqlParameter("@Id", SqlDbType.Int)
        paras(4).Direction = ParameterDirection.Output

        SqlHelper.ExecuteNonQuery(ConnString, CommandType.StoredProcedure, "MakeObject", paras)
        Return paras(4).Value
    End Function

    ''' <summary>
    ''' Returns an open reader over the ChildObjects procedure. CommandBehavior.CloseConnection ties
    ''' the connection to the reader, so the caller owns the reader and must close it to release the
    ''' connection.
    ''' </summary>
    Friend Shared Function getChildObjectReader(ByVal objectId As Integer, ByVal classId As Integer) As SqlClient.SqlDataReader
        Dim paras As SqlParameter() = New SqlParameter(1) {}
        paras(0) = New SqlParameter("@obj_id", SqlDbType.Int)
        paras(0).Value = objectId
        paras(1) = New SqlParameter("@class_id", SqlDbType.Int)
        paras(1).Value = classID

        Dim objectReader As SqlClient.SqlDataReader
        Dim objCnn = New SqlConnection(ConnString)
        objCnn.Open()

        Dim objCmd As SqlCommand = New SqlCommand("ChildObjects", objCnn)
        objCmd.CommandTimeout = DefaultCommandTimeout
        objCmd.CommandType = CommandType.StoredProcedure
        objCmd.Parameters.AddRange(paras)

        objectReader = objCmd.ExecuteReader(CommandBehavior.CloseConnection)
        Return objectReader
    End Function

    ''' <summary>
    ''' Same as the first overload but for several classes; classIds reaches
    ''' ChildObjectsForManyClasses as a single string.
    ''' </summary>
    Friend Shared Function getChildObjectReader(ByVal objectId As Integer, ByVal classIds As String) As SqlClient.SqlDataReader
        Dim paras As SqlParameter() = New SqlParameter(1) {}
        paras(0) = New SqlParameter("@obj_id", SqlDbType.Int)
        paras(0).Value = objectId
        paras(1) = New SqlParameter("@class_ids", SqlDbType.NVarChar)
        paras(1).Value = classIds

        Dim objectReader As SqlClient.SqlDataReader
        Dim objCnn = New SqlConnection(ConnString)
        objCnn.Open()

        Dim objCmd As SqlCommand = New SqlCommand("ChildObjectsForManyClasses", objCnn)
        objCmd.CommandTimeout = DefaultCommandTimeout
        objCmd.CommandType = CommandType.StoredProcedure
        objCmd.Parameters.AddRange(paras)

        objectReader = objCmd.ExecuteReader(CommandBehavior.CloseConnection)
        Return objectReader
    End Function

    Friend Shared Function getChildObjectReader(ByVal objectId As Integer, ByVal classId As Integer, ByVal userCateTopics As Generic.List(Of String)) As SqlClient.SqlDataReader
        Dim paras As SqlParameter() = New SqlParameter(2) {}
        paras(0) = New SqlParameter("@obj_id", SqlDbType.Int)
        paras(0).Value = objectId
        paras(1) = New SqlParameter("@class_id", SqlDbType.Int)
        paras(1).Value = classID
        paras(2) = New SqlParameter("@userCatTopics", SqlDbType.VarChar)
        ' The topics are joined with commas, e.g. {"12","15"} becomes "12,15"; an empty list sends
        ' an empty string, and Nothing throws before the connection opens.
        paras(2).Value = String.Join(",", userCateTopics.ToArray())

        Dim objectReader As SqlClient.SqlDataReader
        Dim objCnn = New SqlConnection(ConnString)
        objCnn.Open()

        Dim objCmd As SqlCommand = New SqlCommand("ChildObjectsBasedOnUserCatTopic", objCnn)
        objCmd.CommandTimeout = DefaultCommandTimeout
        objCmd.CommandType = CommandType.StoredProcedure
        objCmd.Parameters.AddRange(paras)

        objectReader = objCmd.ExecuteReader(CommandBehavior.CloseConnection)
        Return objectReader
    End Function

    ''' <summary>
    ''' Copies the reader's current row into childObject and sets its parent and position; nothing
    ''' happens when either object is Nothing. The reader must sit on a row with modified, created
    ''' and last_user columns; a NULL last_user makes CInt throw.
    ''' </summary>
    Friend Shared Sub fillChildObject(ByVal parentObject As Obj, ByVal childObject As Obj,
            ByVal objectReader As System.Data.SqlClient.SqlDataReader, ByVal position As Integer)
        If (parentObject IsNot Nothing And childObject IsNot Nothing) Then
            childObject.ParentId = parentObject.Id
            childObject.Modified = objectReader("modified").ToString()
            childObject.Created = objectReader("created").ToString()
            childObject.LastUserId = CInt(objectReader("last_user"))
            childObject.Position = position
            childObject.inheritSettings(parentObject)
        End If
    End Sub

    ''' <summary>
    ''' Deletes objId and, recursively, the children it alone holds. mDeletingParentObjects collects
    ''' ids already scheduled in this instance's run; a non-root object is deleted only when each
    ''' qualifying parent relation (mode below 5, type below 3) points into that set, while its
    ''' relations to scheduled parents are removed either way, so objects shared with a surviving
    ''' parent are kept. An exception ends work at the current level and is logged; the calling
    ''' level moves on to its next child.
    ''' </summary>
    Friend Sub objDeleter(ByVal objId As Integer)
        Try
            Dim cmdString As String
            Dim objectReader As System.Data.SqlClient.SqlDataReader
            Dim objectReader2 As System.Data.SqlClient.SqlDataReader
            Dim bOk, bFound As Boolean
            Dim bChange As Boolean
            Dim i As Integer

            ' Created once per instance and never cleared, so ids from earlier calls on the same
            ' ObjAdmin still count as scheduled.
            If mDeletingParentObjects Is Nothing Then
                mDeletingParentObjects = New Microsoft.VisualBasic.Collection
            End If

            bOk = True

            ' For the root, a container with an Entry-class parent has its page parents unlinked
            ' and deleted through deleteObj; other roots go straight to the child pass.
            If objId = mId Then
                If mObj.ClassID = COID.Container Then
                    Dim haveParentContentUpdate As Boolean = False
                    Dim contentUpdateObj As New Obj
                    For Each parentObject As Obj In mObj.ParentObjects
                        If (parentObject.ClassId = COID.Entry) Then
                            haveParentContentUpdate = True
                            Exit For
                        End If
                    Next
                    If (haveParentContentUpdate) Then
                        For Each parentObject As Obj In mObj.ParentObjects
                            If (parentObject.ClassId = COID.Page) Then
                                contentUpdateObj = parentObject
                            End If
                            If (contentUpdateObj.Id > 0 And haveParentContentUpdate) Then
                                cmdString = "DELETE FROM OBJ_RELATIONS WHERE parent_obj_id = " & contentUpdateObj.Id & " AND child_obj_id = " & objId
                                SqlHelper.ExecuteNonQuery(ConnString, CommandType.Text, cmdString)
                                deleteObj(contentUpdateObj.Id)
                            End If
                        Next
                    End If
                End If
            Else
                Dim containerIdList As New List(Of Integer)


                bChange = False
                cmdString = "SELECT obj_relations_id, parent_obj_id, ISNULL(obj_class_id, 0) AS obj_class_id" +
                            " From obj_relations LEFT JOIN obj ON obj.obj_id = obj_relations.parent_obj_id" +
                            " WHERE mode<5 And type <3" +
                            " AND child_obj_id = " & objId
                objectReader = getReader(cmdString)
                Do While objectReader.Read()
                    ' A page parent is put into the scheduled set, so the check below finds it and
                    ' removes that relation instead of blocking the delete.
                    If CInt(objectReader("obj_class_id")) = COID.Page Then
                        Dim containerId As Integer = CInt(objectReader("parent_obj_id"))
                        If containerId <> 0 AndAlso Not containerIdList.Contains(containerId) Then
                            containerIdList.Add(containerId)
                        End If

                        If containerId <> 0 AndAlso Not mDeletingParentObjects.Contains(containerId.ToString) Then
                            mDeletingParentObjects.Add(containerId)
                        End If
                    Else
                        ' An Entry-class parent sets bChange, which later unlinks and deletes
                        ' every page parent collected in containerIdList.
                        If CInt(objectReader("obj_class_id")) = COID.Entry Then
                            bChange = True
                        End If
                    End If
                    bFound = False
                    For i = 1 To mDeletingParentObjects.Count
                        If CInt(objectReader("parent_obj_id")) = CInt(mDeletingParentObjects.Item(i)) Then
                            SqlHelper.ExecuteNonQuery(ConnString, CommandType.Text, "DELETE obj_relations WHERE obj_relations_id =" & objectReader("obj_relations_id").ToString)
                            bFound = True
                            Exit For
                        End If
                    Next
                    ' A parent outside the scheduled set keeps the object: bOk False skips
                    ' deletion, though relations to scheduled parents are already gone.
                    If bFound = False Then
                        bOk = False
                    End If
                Loop
                objectReader.Close()
                If (bChange = True) Then

                    For Each eachSubContainerId As Integer In containerIdList
                        SqlHelper.ExecuteNonQuery(ConnString, CommandType.Text, "DELETE FROM OBJ_RELATIONS WHERE parent_obj_id = " & eachSubContainerId & " AND child_obj_id = " & objId)
                        deleteObj(eachSubContainerId)
                    Next

                End If
            End If
            Dim stringFilter As String = String.Empty
            If (bOk = True) Then

                ' objId joins the scheduled set before its children are read, so their relation
                ' back to it counts as scheduled in the recursive calls.
                mDeletingParentObjects.Add(objId)
                cmdString = " SELECT child_obj_id as obj_id, ISNULL(obj_class_id, 0) AS obj_class_id FROM obj_relations LEFT JOIN obj ON obj.obj_id = obj_relations.child_obj_id WHERE parent_obj_id = " & objId
                objectReader2 = getReader(cmdString)
                Dim objListForDelete As List(Of Integer) = New List(Of Integer)
                Dim findedIndex = 0

                Do While objectReader2.Read()
                    Dim needDelete As Boolean = True
                    ' Only the first child row is examined: if it is a container that is a CU
                    ' entry or master entry with more than one detail page it is only unlinked
                    ' from objId; with exactly one it is deleted with the rest.
                    If (findedIndex = 0 And CInt(objectReader2("obj_class_id")) = CUClass.Container) Then
                        Dim subContainerEntryId = CInt(objectReader2("obj_id"))
                        If UtilCommon.IsCUEntry(subContainerEntryId) Or UtilCommon.IsMasterEntry(subContainerEntryId) Then

                            Dim listDetailOfEntryId = Utility.GetDetailPageIdList(subContainerEntryId)
                            needDelete = (listDetailOfEntryId.Count = 1)
                            If Not needDelete Then
                                cmdString = "DELETE FROM OBJ_RELATIONS WHERE parent_obj_id = " & objId & " AND child_obj_id = " & subContainerEntryId
                                SqlHelper.ExecuteNonQuery(ConnString, CommandType.Text, cmdString)
                            End If
                        End If
                    End If

                    If ((needDelete)) Then
                        objListForDelete.Add(CInt(objectReader2("obj_id")))
                        ' Page and SearchIndex children go into a comma-led list for the search
                        ' index, e.g. ",12,15".
                        If ((CInt(objectReader2("obj_class_id")) = COID.Page) OrElse (CInt(objectReader2("obj_class_id")) = COID.SearchIndex)) Then
                            stringFilter &= "," & objectReader2("obj_id").ToString()
                        End If
                    End If
                    findedIndex += 1

                Loop
                ' The reader is closed before the recursion, so the deletions below run without
                ' this level's reader open.
                objectReader2.Close()
                For Each eachId As Integer In objListForDelete

                    ' History is written for each child before it is deleted; objId itself is
                    ' deleted after all its children.
                    UtilHistory.ObjHistory.DeleteObj(eachId, False)
                    objDeleter(eachId)


                Next
                deleteObj(objId)

                If (UtilCommon.IsEnableSearching()) Then
                    If (Not String.IsNullOrEmpty(stringFilter)) Then
                        ' Example: children 12 and 15 and objId 7 give ",12,15,7". The index is
                        ' updated only when a page or SearchIndex child was found, but it is
                        ' synced and rebuilt after any deletion while searching is enabled.
                        stringFilter += "," + objId.ToString
                        UtilCommon.UpdateSearchIndex(stringFilter, True, Identity.ContactId, 0)
                    End If

                    UtilCommon.SyncAndBuildSearchIndex()
                End If

            End If

        Catch ex As Exception
            DevLog.Write("[ObjAdmin.vb].objDeleter", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes through udsp_DeleteObject and then updates published pages; a failure in either is
    ''' logged and swallowed, so callers continue as if it succeeded.
    ''' </summary>
    Private Sub deleteObj(ByVal objId As Integer)
        Try
            Dim paras As SqlParameter() = New SqlParameter(0) {}

            paras(0) = New SqlParameter("@obj_id", objId)

            SqlHelper.ExecuteNonQuery(ConnString, CommandType.StoredProcedure, "udsp_DeleteObject", paras)
            UtilCommon.UpdatePublishedPagesWhenObjDeleted(objId)
        Catch ex As Exception
            DevLog.Write("[ObjAdmin.vb].deleteObj", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the page's Filename in each of its languages through UtilCommon.BuildPagename. When
    ''' Filename is language-neutral the loop stops after the first language, since one value serves
    ''' all of them.
    ''' </summary>
    Private Shared Sub namePage(ByVal pageId As Integer)
        Dim sName As String
        Dim oPage As New Obj
        oPage.Load(pageId)

        For Each onelang As Language In oPage.Languages
            oPage.LanguageCode = onelang.Id
            Dim name As String = oPage.Properties.Item("Filename").Value
            sName = UtilCommon.BuildPagename(name, Nothing, oPage.Id)
            oPage.Properties.Item("Filename").Value = sName
            If (oPage.Properties.Item("Filename").LangType = LangType.Neutral) Then
                Exit For
            End If

        Next

    End Sub

    ''' <summary>
    ''' mcolSource and mcolCopy are parallel: item i of mcolCopy is the copy of item i of
    ''' mcolSource, and relationCopy pairs them by that index, so they must grow together. Where
    ''' mcolSource is added to with a key it is added to first, so a duplicate-key ArgumentException
    ''' stops the pair before mcolCopy changes.
    ''' </summary>
    Dim mcolSource As Microsoft.VisualBasic.Collection
    Dim mcolCopy As Microsoft.VisualBasic.Collection
    ''' <summary>
    ''' Ids scheduled for deletion by objDeleter on this instance.
    ''' </summary>
    Private mDeletingParentObjects As Microsoft.VisualBasic.Collection
    ''' <summary>
    ''' The object this instance works on, and its id below, both fixed by the constructor.
    ''' </summary>
    Dim mObj As Obj
    Dim mId As Integer

    ''' <summary>
    ''' In seconds, as it is used for SqlCommand.CommandTimeout; other calls pass multiples of it.
    ''' </summary>
    Private Const DefaultCommandTimeout As Integer = 60

    Public Sub New(ByVal currentObj As Obj)
        If currentObj Is Nothing Then
            Throw New ArgumentNullException("currentObj")
        End If
        mObj = currentObj
        mId = currentObj.Id
    End Sub

    'Recursive copy of all the subobjects of the parent
    Private Sub copyChildObjects(ByVal new_parent_obj_Id As Integer, ByVal sourceId As Integer, ByVal reference As Boolean)
        ' Copies the subtree below sourceId under new_parent_obj_Id in one call to
        ' udsp_CopyChildObjects and reads back one row per new object. Only containers enter the
        ' pairing collections, once per source id, so relationCopy rebuilds relations for them but
        ' not for other copied objects; with reference True, copied pages are renamed at once. A
        ' SqlException is logged with the arguments and swallowed; other exceptions propagate
        ' after the reader and connection are closed.
        subMasterEntrySource = New List(Of Integer)
        Dim objReader As SqlDataReader = Nothing
        Dim objCnn As SqlConnection = Nothing

        Try
            objCnn = New SqlConnection(ConnString)
            objCnn.Open()
            ' 200 * DefaultCommandTimeout = 12000 is passed as the timeout for this call.
            Dim command = Utility.CreateCommand(objCnn, "udsp_CopyChildObjects", 200 * DefaultCommandTimeout)

            Utility.AddInputParameter(command, "@new_parent_obj_Id", new_parent_obj_Id)
            Utility.AddInputParameter(command, "@sourceId", sourceId)
            Utility.AddInputParameter(command, "@reference", reference)
            objReader = command.ExecuteReader()

            While objReader.Read()
                Dim newObjId As Integer = objReader.GetInt32(objReader.GetOrdinal("new_obj_id"))
                Dim srcObjId As Integer = objReader.GetInt32(objReader.GetOrdinal("src_obj_id"))
                Dim objClassID As Integer = objReader.GetInt32(objReader.GetOrdinal("obj_class_id"))

                If (reference) Then
                    If (objClassID = COID.Page) Then
                        namePage(newObjId)
                    End If
                End If

                If (objClassID = COID.Container) Then
                    If Not subMasterEntrySource.Contains(srcObjId) Then
                        mcolCopy.Add(newObjId)
                        mcolSource.Add(srcObjId)
                        subMasterEntrySource.Add(srcObjId)
                    End If

                End If
                UtilHistory.ObjHistory.MakeObj(newObjId, False)
            End While

        Catch ex As SqlException
            DevLog.Write("ObjAdmin.copyChildObjects", "ObjAdmin.vb",
                   String.Format("new_parent_obj_Id={0}, sourceId={1}, reference={2}", new_parent_obj_Id, sourceId, reference),
                   ex.ToString())
        Finally
            If objReader IsNot Nothing Then
                objReader.Close()
            End If
            If (objCnn IsNot Nothing AndAlso objCnn.State <> ConnectionState.Closed) Then objCnn.Close()
        End Try

    End Sub

    'Recursive copy of all the subobjects of the parent
    Private Sub copyChildObjects(ByVal sourceId As Integer, ByVal reference As Boolean)
        ' Walks the hierarchy below sourceId in position order, one query per level. Mode-9 rows
        ' are paired with their own id and not walked into. A duplicate key in mcolSource raises
        ' ArgumentException, which skips that object and its subtree, so an object reached through
        ' two parents is handled once.
        Dim cmdString As String
        Dim objectReader As SqlDataReader
        Dim subId As Integer
        Dim newSubId As Integer

        cmdString = " SELECT obj_relations.mode, OBJ_RELATIONS.child_obj_id, OBJ.obj_class_id FROM OBJ INNER JOIN OBJ_RELATIONS ON OBJ.obj_id = OBJ_RELATIONS.child_obj_id " +
                     " WHERE obj_relations.type <3" +
                     " AND obj_relations.parent_obj_id = " & sourceId & " ORDER BY position "
        objectReader = getReader(cmdString)

        Do While objectReader.Read()
            Try
                subId = CInt(objectReader("child_obj_id"))

                mcolSource.Add(subId, "M" & subId.ToString())

                If (Integer.Parse(objectReader("mode").ToString()) = 9) Then
                    'Clone the shadow objects into same object id
                    mcolCopy.Add(subId, "M" & subId)
                Else
                    'Clone the normal objects into new object id
                    newSubId = copyObject(subId)
                    mcolCopy.Add(newSubId, "M" & newSubId)
                End If

                'Inheriting and exluding of subObjects without reference
                If reference Then
                    InsertRelation(subId, newSubId, RelationMode.None, RelationType.Inheriting)

                    If (CInt(objectReader("obj_class_id")) = CUClass.Page) Then   'CO_PAGE
                        namePage(newSubId)
                    End If

                End If

                UtilHistory.ObjHistory.MakeObj(subId, False)

                If Not (Integer.Parse(objectReader("mode").ToString()) = 9) Then
                    'No subcategories of normal container detail page are copied. 
                    copyChildObjects((subId), reference)
                End If

            Catch ex As ArgumentException

            End Try
        Loop

        objectReader.Close()
    End Sub

    ''' <summary>
    ''' True when the page has no class-4 child that is also the child of a type-2 relation;
    ''' RenamePages renames only such pages. Example: a page whose child is a class-4 object with a
    ''' type-2 parent returns False and keeps its file name.
    ''' </summary>
    Private Function IsRenamePage(ByVal pageId As Integer) As Boolean
        Dim query As New StringBuilder()
        query.Append("IF(EXISTS(SELECT obj_relations_1.child_obj_id ")
        query.AppendLine("FROM obj_relations ")
        query.AppendLine("INNER JOIN obj_relations AS obj_relations_1 ON obj_relations_1.child_obj_id = obj_relations.child_obj_id AND obj_relations.parent_obj_id = " & pageId)
        query.AppendLine("INNER JOIN obj ON obj.obj_id = obj_relations_1.child_obj_id AND obj.obj_class_id = 4 AND obj_relations_1.[type] = 2)) ")
        query.AppendLine("SELECT 1 ")
        query.AppendLine("ELSE ")
        query.AppendLine("SELECT 0")
        Dim result = SqlHelper.ExecuteScalar(ConnString, CommandType.Text, query.ToString())
        Return Convert.ToInt32(result) = 0

    End Function

    Private Sub RenamePages(ByVal newPageIds As IList(Of Integer))
        For Each newPageId In newPageIds
            If (IsRenamePage(newPageId)) Then
                namePage(newPageId)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Deep copy of ContentObject and return its page parent id list
    ''' </summary>
    ''' <param name="sourceId">ContentObject Id</param>
    ''' <param name="reference">Set reference relation or not</param>
    ''' <returns>Int Array Of pages parent</returns>
    Private Function copyParentPages(ByVal sourceId As Integer, ByVal reference As Boolean, isCopyEntry As Boolean) As IList(Of Integer)
        ' Copies the class-3 pages that are type-1 parents of class-4 descendants of sourceId and
        ' pairs each with its copy. For an entry copy every such page qualifies; otherwise pages
        ' already inside the subtree are left out and the container must also have a class-7
        ' parent. With reference True each copy inherits from its page and its id is returned;
        ' with False the returned list is empty.
        Dim objectReader As System.Data.SqlClient.SqlDataReader
        Dim parentObjId As Integer
        Dim newParentObjId As Integer
        Dim newPageIds As IList(Of Integer) = New List(Of Integer)
        'Define validations for copying
        Dim strSql As New Text.StringBuilder()
        If (isCopyEntry) Then
            'Default loop through validations
            strSql.Append("SELECT obj_relations.parent_obj_id ")
            strSql.AppendLine("FROM obj ")
            strSql.AppendLine("INNER JOIN obj_relations ON obj.obj_id = obj_relations.parent_obj_id ")
            strSql.AppendLine("Where (obj_relations.Type = 1) And (obj.obj_class_id = 3) AND ")
            strSql.AppendLine("(obj_relations.child_obj_id IN (SELECT obj_id FROM dbo.GetChildObjects(1," + sourceId.ToString() + ") WHERE obj_class_id = 4)) ")
            strSql.AppendLine("ORDER BY position")
        Else
            strSql.Append("DECLARE @ChildObjects AS TABLE (obj_id INT, obj_class_id INT)")
            strSql.AppendLine("INSERT INTO @ChildObjects(obj_id, obj_class_id) ")
            strSql.AppendLine("SELECT obj_id, obj_class_id FROM dbo.GetChildObjects(1," + sourceId.ToString() + ")")
            strSql.AppendLine("WHERE obj_class_id IN(3, 4) ")
            'Default loop through validations
            strSql.AppendLine("SELECT obj_relations.parent_obj_id ")
            strSql.AppendLine("FROM obj ")
            strSql.AppendLine("INNER JOIN obj_relations ON obj.obj_id = obj_relations.parent_obj_id ")
            strSql.AppendLine("Where obj_relations.Type = 1 And obj.obj_class_id = 3 ")
            strSql.AppendLine("AND (obj_relations.child_obj_id IN (SELECT obj_id FROM @ChildObjects WHERE obj_class_id = 4)) /*find parent page of sub container*/ ")
            strSql.AppendLine("AND obj.obj_id NOT IN (SELECT obj_id FROM @ChildObjects WHERE obj_class_id = 3) /*this page has not created before that*/ ")
            strSql.AppendLine("AND EXISTS(SELECT 1 /*child of this page has another parent is container set*/ ")
            strSql.AppendLine("FROM obj as obj_1 INNER JOIN obj_relations as obj_relations_1 ON obj_1.obj_id = obj_relations_1.parent_obj_id ")
            strSql.AppendLine("Where obj_1.obj_class_id <> 3 AND obj_1.obj_class_id = 7 AND obj_relations_1.child_obj_id = obj_relations.child_obj_id) ")
        End If

        objectReader = getReader(strSql.ToString())
        Do While objectReader.Read()
            Try
                parentObjId = CInt(objectReader("parent_obj_id"))
                ' A page already in mcolSource makes the keyed Add throw ArgumentException, which
                ' is logged and skips it, so a page shared by several containers is copied once.
                mcolSource.Add(objectReader("parent_obj_id"), "M" & parentObjId.ToString())
                newParentObjId = copyObject(parentObjId)
                mcolCopy.Add(newParentObjId)

                'Inheriting and exluding of subObjects without reference
                If reference Then
                    InsertRelation(parentObjId, newParentObjId, RelationMode.None, RelationType.Inheriting)

                    newPageIds.Add(newParentObjId)

                End If
            Catch ex As ArgumentException
                WriteApplicationLog(ex.Message)

            End Try
        Loop

        objectReader.Close()
        Return newPageIds
    End Function

    ' Relation copy
    Private Sub relationCopy()
        ' Recreates relations for every pair in the collections. Each source object's relations of
        ' type below 3 as child are read; a parent that is also in mcolSource at index j gives the
        ' same relation between mcolCopy(j) and the object's copy. Example: sources {10, 11},
        ' copies {20, 21}: relation 10 to 11 becomes 20 to 21. A parent outside the copied set is
        ' linked to the copy directly, with type 2 turned into type 1.
        Dim rs As SqlClient.SqlDataReader
        Dim parentObjId As Integer
        Dim type As Integer
        Dim mode As Integer
        Dim i As Integer
        Dim found As Boolean
        Dim j As Integer
        Dim k As Integer
        Dim t As Integer
        Dim sourceId As Integer


        For i = 1 To mcolSource.Count
            sourceId = CInt(mcolSource.Item(i))
            rs = getReader("Select parent_obj_id, mode, type, status" +
                           " From obj_relations Where type < 3" +
                           " AND child_obj_id = " & sourceId)
            Do While rs.Read()
                found = False
                type = CInt(rs("type"))
                mode = CInt(rs("mode"))

                For j = 1 To mcolSource.Count
                    t = CInt(mcolSource.Item(j))
                    If CInt(rs("parent_obj_id")) = t Then
                        ' Both copies are found by index, which is why the two collections must
                        ' stay aligned; the loop does not stop at a match, so a parent listed
                        ' twice yields one relation per listing.
                        InsertRelation(CInt(mcolCopy.Item(j)), CInt(mcolCopy.Item(i)), CType(mode, RelationMode), CType(type, RelationType))
                        found = True
                    End If

                Next

                If Not found Then
                    If type = 2 Then   ' master
                        ' Outside mode 6, the copy's objname gets its own id appended unless it
                        ' already is the child of a type-2 relation, e.g. copy 812 named "News"
                        ' becomes "News812".
                        If Not mode = 6 Then
                            SqlHelper.ExecuteNonQuery(ConnString, CommandType.Text, "If Not EXISTS (Select type From obj_relations Where type = 2 AND child_obj_id =" & mcolCopy.Item(i).ToString() & ") Update obj Set objname = (Select objname FROM obj Where obj_id = " & CInt(mcolCopy.Item(i)) & ") + CONVERT(varchar(50)," & mcolCopy.Item(i).ToString() & ")  WHERE  obj_id =" & mcolCopy.Item(i).ToString())
                        End If
                        type = 1

                        ' The position argument k starts at 0 and is set to 1 when mObj's Order
                        ' property is "DESC".
                        If mObj.Properties.Item("Order").value = "DESC" Then
                            k = 1
                        End If
                    End If

                    ' Containers returned by udsp_CopyChildObjects are not linked to outside
                    ' parents here.
                    If subMasterEntrySource Is Nothing OrElse Not subMasterEntrySource.Contains(sourceId) Then
                        InsertRelation(CInt(rs("parent_obj_id")), CInt(mcolCopy.Item(i)), CType(mode, RelationMode), CType(type, RelationType), k)
                    End If
                End If
            Loop
            rs.Close()
        Next
    End Sub

    ''' <summary>
    ''' The whole copy from src_obj_id to des_obj_id is done by udsp_CopyObjAllocation.
    ''' </summary>
    Private Sub copyObjAllocation(ByVal src_obj_id As Integer, ByVal des_obj_id As Integer)
        Dim paras As SqlParameter() = New SqlParameter(1) {}

        paras(0) = New SqlParameter("@src_obj_id", SqlDbType.Int)
        paras(0).Value = src_obj_id

        paras(1) = New SqlParameter("@des_obj_id", SqlDbType.Int)
        paras(1).Value = des_obj_id

        SqlHelper.ExecuteNonQuery(ConnString, CommandType.StoredProcedure, "udsp_CopyObjAllocation", paras)
    End Sub

#Region "Copy Hierarchical Relation After Copy target object"
    ''' <summary>
    ''' Recreates relations of the source subtree on the target subtree by position: both are
    ''' numbered by GetChildrenObjectTable in the same order, and the object with row_number n in
    ''' the source is taken to match row n in the target, which holds only when the copy has the
    ''' same shape and ordering. Example: source rows 100, 101, 102 and target rows 500, 501, 502,
    ''' so a relation whose parent is 101 maps to parent 501.
    ''' </summary>
    Private Sub CopyInheritingRelation(
                                   ByVal sourceId As Integer, ByVal targetId As Integer,
                                   ByVal inheritanceRelation As Boolean)

        Dim paras As SqlParameter() = New SqlParameter(0) {}
        paras(0) = New SqlParameter("@source_obj_id", SqlDbType.Int)
        paras(0).Value = sourceId

        Dim ds As New DataSet()
        Dim tbPosition As New DataTable
        ' Every relation of any type with status below 9 whose child lies in the source subtree,
        ' the source included.
        Dim query As String =
            "SELECT parent_obj_id, child_obj_id, type " & System.Environment.NewLine &
            "FROM   OBJ_RELATIONS " & System.Environment.NewLine &
            "WHERE  child_obj_id IN (SELECT obj_id " & System.Environment.NewLine &
            "                         FROM   dbo.GetChildObjects(1, @source_obj_id)) " & System.Environment.NewLine &
            "AND status < 9  "
        ds = SqlHelper.ExecuteDataset(ConnString, CommandType.Text, query, paras)
        If (ds IsNot Nothing AndAlso ds.Tables.Count > 0) Then
            tbPosition = ds.Tables(0)
        End If
        Dim childSourceTable As New DataTable
        childSourceTable = GetChildrenObjectTable(sourceId, True)
        Dim childTargetTable As New DataTable
        childTargetTable = GetChildrenObjectTable(targetId, True)

        Dim containerLibraryId As Integer = 0
        ' A missing or non-numeric ContainerLibraryID setting leaves the id at 0.
        Integer.TryParse(GetSettingValue("ContainerLibraryID"), containerLibraryId)
        Dim containerLibraryChildren As New DataTable()
        containerLibraryChildren = GetChildrenObjectTable(containerLibraryId, True)

        'inheritance relation
        For Each rowRelation As DataRow In tbPosition.Rows
            Dim parentClsId As Integer = 0
            Dim childClsId As Integer = 0
            Dim parentId As Integer = 0
            Dim childId As Integer = 0

            Integer.TryParse(rowRelation("parent_obj_id").ToString(), parentId)
            Integer.TryParse(rowRelation("child_obj_id").ToString(), childId)

            Dim childOfContainerLibrary As Boolean = False
            Dim IsExcludeParentChildRelation As Boolean = False
            Dim relationTypeValue As Integer
            Integer.TryParse(rowRelation("type").ToString(), relationTypeValue)
            Dim relType As RelationType = CType(relationTypeValue, RelationType)
            ' When the parent lies in the container library and the relation is not inheriting,
            ' the source child becomes the parent, so the target child inherits from the
            ' library-linked original. Example: library object 900 over source child 101 gives an
            ' Inheriting relation from 101 to its copy 501.
            Dim rowParentOfLibrary() = containerLibraryChildren.Select("obj_id=" & parentId.ToString())
            If (rowParentOfLibrary.Length > 0) Then
                If (Not relType = RelationType.Inheriting) Then
                    childOfContainerLibrary = True
                    parentId = childId
                End If

            Else
                ' Otherwise a parent inside the source subtree is replaced by the target object
                ' with the same row_number; a parent outside it stays as is.
                Dim rowRelInChildrenType = childSourceTable.Select("obj_id=" & parentId.ToString())

                If (rowRelInChildrenType.Length > 0) Then
                    Dim rowNumberRelInChildrenType = rowRelInChildrenType.ElementAt(0)("row_number").ToString()

                    Dim renewrowRelation = childTargetTable.Select("row_number=" & rowNumberRelInChildrenType)
                    If (renewrowRelation.Length > 0) Then
                        Integer.TryParse(renewrowRelation(0)("obj_id").ToString(), parentId)
                    End If
                End If

            End If

            Dim rowRelation_child() = childSourceTable.Select("obj_id=" & childId.ToString())
            If (rowRelation_child.Length > 0) Then

                Integer.TryParse(rowRelation_child(0)("obj_class_id").ToString(), childClsId)
                ' Page and newsletter children are skipped entirely.
                If (childClsId = COID.Page Or childClsId = COID.Newsletter) Then
                    Continue For
                Else
                    ' With inheritanceRelation, a non-inheriting relation whose child has no
                    ' inheriting relation of its own in the source set makes the copy inherit from
                    ' that original child.
                    If (inheritanceRelation And Not childOfContainerLibrary And Not relType = RelationType.Inheriting) Then
                        Dim dictFindMyInherit() = tbPosition.Select("type=" & RelationType.Inheriting & " AND child_obj_id=" & childId.ToString())
                        If (dictFindMyInherit.Length = 0) Then
                            parentId = childId
                            IsExcludeParentChildRelation = True
                        End If
                    End If
                    Dim rowNumber As String = rowRelation_child(0)("row_number").ToString()
                    Dim rowRelation_Newchild() = childTargetTable.Select("row_number=" & rowNumber)
                    If (rowRelation_Newchild.Length > 0) Then
                        Integer.TryParse(rowRelation_Newchild(0)("obj_id").ToString(), childId)
                    End If
                End If
            End If

            ' Inheriting relations are copied as inheriting; other types produce an Inheriting
            ' relation only in the container-library and inherit-from-original cases, and nothing
            ' otherwise.
            If (parentId <> childId) Then
                If (relType = RelationType.Inheriting) Then
                    InsertRelation(parentId, childId, RelationMode.None, RelationType.Inheriting)
                Else
                    If (childOfContainerLibrary And Not relType = RelationType.Inheriting) Then
                        InsertRelation(parentId, childId, RelationMode.None, RelationType.Inheriting)
                    Else
                        If (IsExcludeParentChildRelation) Then
                            InsertRelation(parentId, childId, RelationMode.None, RelationType.Inheriting)
                        End If
                    End If
                End If

            End If

        Next

        'Accept more Inherit of ContentUpdate Entry
        CorrectInheritingRelationForCUEntry(targetId)
    End Sub

    ''' <summary>
    ''' Numbers a subtree's objects by level, parent position, position, class and id, the fixed
    ''' order CopyInheritingRelation uses to match source and target. An empty table is returned
    ''' when the query yields none.
    ''' </summary>
    Private Function GetChildrenObjectTable(ByVal parentId As Integer, ByVal includeParent As Boolean) As DataTable
        Dim query As String =
        ";WITH child AS ( " & System.Environment.NewLine &
"                   SELECT DISTINCT obj_id, parent_id, obj_class_id, type,level, position,parentPosition " & System.Environment.NewLine &
"                   FROM   dbo.GetChildObjects_ParentPositionInNumber(" + IIf(includeParent, "1", "0").ToString() + ", @parent_obj_id) " & System.Environment.NewLine &
"               ) " & System.Environment.NewLine &
"SELECT ROW_NUMBER() OVER(ORDER BY [level],parentPosition,position, obj_class_id, obj_id ASC) AS row_number, obj_id, parent_id, obj_class_id, type,level, position,parentPosition " & System.Environment.NewLine &
"FROM   child "
        Dim Paras As SqlParameter() = New SqlParameter(0) {}
        Paras(0) = New SqlParameter("@parent_obj_id", SqlDbType.Int)
        Paras(0).Value = parentId
        Dim ds As DataSet = SqlHelper.ExecuteDataset(ConnString, CommandType.Text, query, Paras)
        If (ds IsNot Nothing AndAlso ds.Tables.Count > 0) Then
            Return ds.Tables(0)
        End If
        Return New DataTable()

    End Function

    ''' <summary>
    ''' For each Entry-class object in the subtree that has a master (the child of its Master
    ''' relation), every detail page of its ObjectSet loses its bequeathing relations and each
    ''' inheriting relation from anything but the master; an Inheriting relation from the master is
    ''' added when none remains.
    ''' </summary>
    Private Sub CorrectInheritingRelationForCUEntry(ByVal parentId As Integer)
        Dim childCUEntryTable As New DataTable()
        childCUEntryTable = GetChildrenListTable(parentId, True)

        For Each rowEntry As DataRow In childCUEntryTable.Rows
            Dim entryId As Integer = 0
            Integer.TryParse(rowEntry("obj_id").ToString(), entryId)

            Dim masterId As Integer = 0

            Integer.TryParse(rowEntry("master_obj_id").ToString(), masterId)

            If (masterId > 0) Then

                Dim objSet = New ObjectSet()
                objSet.Load(entryId)
                Dim detailPages As New Containers()
                detailPages = objSet.Containers
                For Each detailPage As Container In detailPages

                    For Each masterPageRelation As Relation In detailPage.BequeathingRelations
                        masterPageRelation.Delete()
                    Next

                    Dim existInherit As Boolean = False
                    For Each eachRelation As Relation In detailPage.InheritingRelations
                        If (eachRelation.ParentId <> masterId) Then
                            eachRelation.Delete()
                        Else
                            existInherit = True
                        End If
                    Next
                    If Not (existInherit) Then
                        InsertRelation(masterId, detailPage.Id, RelationMode.None, RelationType.Inheriting)
                    End If

                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Entry-class objects of the subtree, shallowest first, each with master_obj_id set to its
    ''' Master-relation child or 0.
    ''' </summary>
    Private Function GetChildrenListTable(ByVal parentId As Integer, includeParent As Boolean) As DataTable
        Dim query As String =
"SELECT *, " & System.Environment.NewLine &
"       ISNULL( " & System.Environment.NewLine &
"           ( " & System.Environment.NewLine &
"               SELECT child_obj_id " & System.Environment.NewLine &
"               FROM   OBJ_RELATIONS " & System.Environment.NewLine &
"               WHERE  parent_obj_id = c.obj_id " & System.Environment.NewLine &
"                      AND [type] = " & CInt(RelationType.Master).ToString() & System.Environment.NewLine &
"           ), " & System.Environment.NewLine &
"           0 " & System.Environment.NewLine &
"       ) AS master_obj_id " & System.Environment.NewLine &
"FROM   dbo.GetChildObjects(" + IIf(includeParent, "1", "0").ToString() + ", @parent_obj_id) c " & System.Environment.NewLine &
"WHERE  obj_class_id = " & CInt(COID.Entry).ToString() & System.Environment.NewLine &
"ORDER BY [LEVEL]"
        Dim Paras As SqlParameter() = New SqlParameter(0) {}
        Paras(0) = New SqlParameter("@parent_obj_id", SqlDbType.Int)
        Paras(0).Value = parentId
        Dim ds As DataSet = SqlHelper.ExecuteDataset(ConnString, CommandType.Text, query, Paras)
        If (ds IsNot Nothing AndAlso ds.Tables.Count > 0) Then
            Return ds.Tables(0)
        End If
        Return New DataTable()
    End Function

#End Region

#Region " CMS - CU Interface "

    ''' <summary>
    ''' Copy the content property between 2 Content Object
    ''' </summary>
    ''' <remarks>We assume that Source Obj ID must be differ with Destination Obj ID</remarks>
    Public Shared Sub CopyContentProperty(ByVal command As CopyContentPropertyCommand)
        ' Nothing is copied when the command is Nothing or either id is not positive. The copy
        ' rules are in udsp_UNDA_Data_Copy_ObjContent; the Set flags go as bits and any failure is
        ' logged and swallowed. New SqlParameter(23) {} holds 24 parameters, indexes 0 to 23, all
        ' filled below.
        If command Is Nothing OrElse command.SourceObjId <= 0 OrElse command.DestinationObjId <= 0 Then
            Exit Sub
        End If
        Try
            Dim paras As SqlParameter() = New SqlParameter(23) {}
            paras(0) = New SqlParameter("@ClientId", SqlDbType.Int)
            paras(0).Value = command.ClientId
            paras(1) = New SqlParameter("@ContactId", SqlDbType.Int)
            paras(1).Value = command.ContactId
            paras(2) = New SqlParameter("@SourceObjId", SqlDbType.Int)
            paras(2).Value = command.SourceObjId
            paras(3) = New SqlParameter("@DestinationObjId", SqlDbType.Int)
            paras(3).Value = command.DestinationObjId
            paras(4) = New SqlParameter("@SourceDefinitionValue", SqlDbType.Int)
            paras(4).Value = command.SourceDefinitionValue
            paras(5) = New SqlParameter("@DestinationDefinitionValue", SqlDbType.Int)
            paras(5).Value = command.DestinationDefinitionValue
            paras(6) = New SqlParameter("@SetTitle", SqlDbType.Bit)
            paras(6).Value = command.SetTitle
            paras(7) = New SqlParameter("@SetAppointment", SqlDbType.Bit)
            paras(7).Value = command.SetAppointment
            paras(8) = New SqlParameter("@SetAuthor", SqlDbType.Bit)
            paras(8).Value = command.SetAuthor
            paras(9) = New SqlParameter("@SetDossiers", SqlDbType.Bit)
            paras(9).Value = command.SetDossiers
            paras(10) = New SqlParameter("@SetOrigin", SqlDbType.Bit)
            paras(10).Value = command.SetOrigin
            paras(11) = New SqlParameter("@SetProjects", SqlDbType.Bit)
            paras(11).Value = command.SetProjects
            paras(12) = New SqlParameter("@SetPublisher", SqlDbType.Bit)
            paras(12).Value = command.SetPublisher
            paras(13) = New SqlParameter("@SetResponsible", SqlDbType.Bit)
            paras(13).Value = command.SetResponsible
            paras(14) = New SqlParameter("@SetTags", SqlDbType.Bit)
            paras(14).Value = command.SetTags
            paras(15) = New SqlParameter("@SetThemes", SqlDbType.Bit)
            paras(15).Value = command.SetThemes
            paras(16) = New SqlParameter("@SetType", SqlDbType.Bit)
            paras(16).Value = command.SetType
            paras(17) = New SqlParameter("@SetAccess", SqlDbType.Bit)
            paras(17).Value = command.SetAccess
            paras(18) = New SqlParameter("@SetCurrentContactAsAuthor", SqlDbType.Bit)
            paras(18).Value = command.SetCurrentContactAsAuthor
            paras(19) = New SqlParameter("@SetCurrentContactAsOwner", SqlDbType.Bit)
            paras(19).Value = command.SetCurrentContactAsOwner
            paras(20) = New SqlParameter("@SetCurrentContactAsVisitor", SqlDbType.Bit)
            paras(20).Value = command.SetCurrentContactAsVisitor
            paras(21) = New SqlParameter("@SourcePropertyBasicId", SqlDbType.Int)
            paras(21).Value = command.SourcePropertyBasicId
            paras(22) = New SqlParameter("@IsLock", SqlDbType.Bit)
            paras(22).Value = command.IsLock
            paras(23) = New SqlParameter("@DestinationClassId", SqlDbType.Int)
            paras(23).Value = command.DestinationClassId

            SqlHelper.ExecuteNonQuery(ConnString, CommandType.StoredProcedure, "udsp_UNDA_Data_Copy_ObjContent", paras)
        Catch ex As Exception
            DevLog.Write("ObjAdmin", "ObjAdmin", "CopyContentProperty", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Passes the ids straight to udsp_UNDA_Data_SetDefault_ObjContent, which decides the defaults;
    ''' failures are logged and swallowed.
    ''' </summary>
    Public Shared Sub SetDefaultContentProperty(ByVal libraryPageId As Integer, ByVal parentPageId As Integer, ByVal parentListId As Integer, ByVal destId As Integer, clientId As Integer, contactId As Integer, sourcePropertyBasicId As Integer)
        Dim paras As SqlParameter() = New SqlParameter(6) {}
        paras(0) = New SqlParameter("@ClientId", SqlDbType.Int)
        paras(0).Value = clientId
        paras(1) = New SqlParameter("@ContactId", SqlDbType.Int)
        paras(1).Value = contactId
        paras(2) = New SqlParameter("@LibraryPageId", SqlDbType.Int)
        paras(2).Value = libraryPageId
        paras(3) = New SqlParameter("@ParentPageId", SqlDbType.Int)
        paras(3).Value = parentPageId
        paras(4) = New SqlParameter("@ParentListId", SqlDbType.Int)
        paras(4).Value = parentListId
        paras(5) = New SqlParameter("@DestinationObjId", SqlDbType.Int)
        paras(5).Value = destId
        paras(6) = New SqlParameter("@SourcePropertyBasicId", SqlDbType.Int)
        paras(6).Value = sourcePropertyBasicId

        Try
            SqlHelper.ExecuteNonQuery(ConnString, CommandType.StoredProcedure, "udsp_UNDA_Data_SetDefault_ObjContent", paras)
        Catch ex As Exception
            DevLog.Write("ObjAdmin", "ObjAdmin", "SetDefaultContentProperty", ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' obj is read before the Try, so Nothing raises a NullReferenceException to the caller, while
    ''' database failures are logged and swallowed.
    ''' </summary>
    Public Shared Sub UpdateContentPropertyModifiedDate(ByVal obj As Obj, ByVal clientId As Integer, ByVal contactId As Integer)
        Dim paras As SqlParameter() = New SqlParameter(3) {}
        paras(0) = New SqlParameter("@ClientId", SqlDbType.Int)
        paras(0).Value = clientId
        paras(1) = New SqlParameter("@ContactId", SqlDbType.Int)
        paras(1).Value = contactId
        paras(2) = New SqlParameter("@ObjId", SqlDbType.Int)
        paras(2).Value = obj.Id
        paras(3) = New SqlParameter("@ClassId", SqlDbType.Int)
        paras(3).Value = obj.ClassId

        Try
            SqlHelper.ExecuteNonQuery(ConnString, CommandType.StoredProcedure, "udsp_UNDA_Data_UpdateModifiedDate", paras)
        Catch ex As Exception
            DevLog.Write("ObjAdmin", "ObjAdmin", "UpdateContentPropertyModifiedDate", ex.Message)
        End Try
    End Sub

#End Region

End Class
