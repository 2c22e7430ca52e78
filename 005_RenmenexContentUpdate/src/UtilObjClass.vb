''' <summary>
''' Loads the parent-to-child class relations for a fixed set of container class names from the
''' database and answers two questions from them: which parent class IDs accept children, and which
''' child class IDs a given parent accepts. Both public functions call loadFromDB first, so the
''' query runs on first use and the instance reuses the table afterwards.
''' </summary>
Public NotInheritable Class UtilObjClass
    Private classRelations As DataTable

    Public Function GetDroppableClasses() As List(Of String)
        Dim classList As New List(Of String)
        loadFromDB()

        For Each row As DataRow In classRelations.Rows
            ' Keeps each parent ID once, in first-seen order, which follows the query's ORDER BY
            ' parent_class_id.
            If Not classList.Contains(row("ParentClassID").ToString()) Then
                classList.Add(row("ParentClassID").ToString())
            End If
        Next

        Return classList
    End Function

    Public Function getAccepts(ByVal classID As String, ByVal Optional prefix As String = "") As String
        Dim accepts As String = ""
        loadFromDB()

        For Each row As DataRow In classRelations.Rows
            If row("ParentClassID").ToString() = classID Then
                accepts = accepts + "." & prefix & row("ChildClassID").ToString & ", "
            End If
        Next
        ' Example: children 12 and 15 with prefix "x" build ".x12, .x15, ", and trimming commas
        ' and spaces from both ends gives ".x12, .x15"; a parent with no children returns an empty
        ' string.
        Return accepts.Trim(", ".ToCharArray())
    End Function

    Private Sub loadFromDB()
        'Cache?
        If classRelations Is Nothing Then
            Dim sql As String = "SELECT	c1.obj_class_id AS [ParentClassID], c1.classname AS [ParentClass], c2.obj_class_id [ChildClassID], c2.classname AS [ChildClass] " & _
                        "	FROM CLASS_RELATION  " & _
                        "INNER JOIN OBJ_CLASS AS c1 ON parent_class_id = c1.obj_class_id INNER JOIN OBJ_CLASS AS c2 ON child_class_id = c2.obj_class_id " & _
                        "	WHERE c1.classname IN ('web', 'rubric', 'page', 'outbox', 'Tool', 'Delivery', 'Newsletter') ORDER BY parent_class_id, c2.obj_class_id"
            Dim ds As DataSet = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(Utility.ConnString, CommandType.Text, sql)
            ' The table is stored only when the result has one, so until then each call runs the
            ' query again.
            If ds.Tables.Count > 0 Then
                classRelations = ds.Tables(0)
            End If
        End If
    End Sub
End Class
