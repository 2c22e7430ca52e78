Imports System.Data.SqlClient

''' <summary>
''' 005: the workflow monitor (WFMon_WorkflowState, on LabellingDSN): a page's hourly workflow run through
''' Scheduler.aspx?hourly=1 records its start from the Start step and its end from WorkflowInfo.SetEnd.
''' </summary>
Public Class Part_005_WorkflowMonitor_Tests

    <Fact>
    Public Sub Hourly_run_records_its_start_and_end_in_the_monitor()
        Dim objId = Part_005_Tasks_Tests.NewPage()

        Part_005_Tasks_Tests.RunTask(objId, 14, viaScheduler:=True)

        Dim run = Scalar("SELECT workflowInfo_id FROM WORKFLOWINFO WHERE obj_id = @o", New SqlParameter("@o", objId))
        Using cn As New SqlConnection(Site.Dsn), cmd As New SqlCommand("SELECT WorkflowInfo_id, Status, End_DateTime, Escalation_Minutes, DBID FROM WFMon_WorkflowState WHERE Obj_id = @o", cn)
            cmd.Parameters.AddWithValue("@o", objId)
            cn.Open()
            Using r = cmd.ExecuteReader()
                Assert.True(r.Read(), "no monitor row for the run")
                Assert.Equal(CInt(run), CInt(r(0)))
                Assert.Equal(1, CInt(r(1)))
                Assert.False(IsDBNull(r(2)))
                ' the Start step names no minutes: the monitor's DefaultEscalationMinutes
                Assert.Equal(60, CInt(r(3)))
                Assert.Equal(1, CInt(r(4)))
                Assert.False(r.Read())
            End Using
        End Using
    End Sub
End Class
