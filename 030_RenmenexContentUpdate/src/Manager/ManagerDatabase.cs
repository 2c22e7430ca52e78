/*
 * Runs SQL statements against the connection string in Settings.DSN and forwards log messages to
 * the workflow info that SchedulerTask.Init stores here. Until that workflow info is set, messages
 * are dropped.
 */
using System;
using System.Data.SqlClient;

namespace Renmenex.ContentUpdate.Manager
{
  public static class ManagerDatabase
  {
    public static string WorkflowInfoID = "";
    public static WorkflowInfo CurrentWorkflowInfo = null;

    public static void ExecuteNonQuery(string strQuery)
    {
      SqlConnection conn = new SqlConnection(Settings.DSN);
      conn.Open();
      // Failures are logged and swallowed, so callers never see a SQL exception and go on to their
      // next statement.
      try
      {
        SqlCommand command = new SqlCommand(strQuery, conn);
        command.ExecuteNonQuery();
        command.Dispose();
        command = null;
      }
      catch (Exception ex)
      {
		WriteMessage("DatabaseManager.ExecuteNonQuery failed. ");
        WriteMessageDebug("DatabaseManager.ExecuteNonQuery failed: " + ex.ToString());
      }
      finally
      {
        conn.Close();
      }
    }

    public static void WriteMessage(string message)
    {
      if (CurrentWorkflowInfo != null)
      {
        CurrentWorkflowInfo.WriteMessage(message);
      }
    }

    public static void WriteMessageDebug(string message)
    {
      if (CurrentWorkflowInfo != null)
      {
        CurrentWorkflowInfo.WriteMessageDebug(message);
      }
    }


  }
}
