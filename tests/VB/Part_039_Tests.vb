Imports System.Data.SqlClient
Imports Renmenex.ContentUpdate
Imports Renmenex.ContentUpdate.UI.EditorControls

''' <summary>
''' 039: the container editor looks up a container's RSS feed for its RSSFeed button
''' (GetRSSObjID, as its Render calls it), against the database of the started stand-in (CU_DSN).
''' </summary>
Public Class Part_039_Tests

    Public Sub New()
        Utility.ConnString = Site.Dsn
    End Sub

    Private Shared Function NewObj(cn As SqlConnection, classId As Integer, parentId As Integer, status As Integer) As Integer
        Using cmd As New SqlCommand("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('t039', @c, 't039'); SELECT @@IDENTITY", cn)
            cmd.Parameters.AddWithValue("@c", classId)
            Dim id = CInt(cmd.ExecuteScalar())
            If parentId > 0 Then
                Using rel As New SqlCommand("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status) VALUES (@p, @o, 1, @s)", cn)
                    rel.Parameters.AddWithValue("@p", parentId)
                    rel.Parameters.AddWithValue("@o", id)
                    rel.Parameters.AddWithValue("@s", status)
                    rel.ExecuteNonQuery()
                End Using
            End If
            Return id
        End Using
    End Function

    <Fact>
    Public Sub RssButtonTakesTheContainersFeedNotADeletedOne()
        Dim withFeed, feed, withDeletedFeed As Integer
        Using cn As New SqlConnection(Site.Dsn)
            cn.Open()
            withFeed = NewObj(cn, 4, 3, 1)
            NewObj(cn, 5, withFeed, 1)
            feed = NewObj(cn, 40, withFeed, 1)
            withDeletedFeed = NewObj(cn, 4, 3, 1)
            NewObj(cn, 40, withDeletedFeed, 9)
        End Using

        Dim editor As New ContainerEditor()
        Assert.Equal(feed, editor.GetRSSObjID(withFeed))
        Assert.Equal(0, editor.GetRSSObjID(withDeletedFeed))
    End Sub
End Class
