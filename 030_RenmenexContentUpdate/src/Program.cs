/*
 * Runs one scheduler pass inside a workflow process: it binds logging and IDs from the current
 * task, loads the schedule from a page object, writes the next planned date to the workflow
 * tables, logs diagnostics and ends the workflow. OnStart fixes this order. Init must run first
 * because Settings.Load, the update statements and every log call read the static state it fills.
 * Nothing is written when the loaded schedule is inactive.
 */
using System;
using System.Diagnostics;
using System.Data.SqlClient;
using System.Collections.Generic;
using System.Globalization;

namespace Renmenex.ContentUpdate
{
  public class SchedulerTask : ProcessBase
  {
    public static void Main(string[] args)
    {
     }

    public override void OnStart()
    {
      Init();
      Renmenex.ContentUpdate.Manager.ManagerDatabase.WriteMessage("Load scheduler settings...");
      // Task.Value1 holds the ID of the page object whose schedule is read; a non-numeric value
      // throws here, uncaught in this method.
      Settings.Load(Convert.ToInt32(Task.Value1));
      Renmenex.ContentUpdate.Manager.ManagerDatabase.WriteMessage("Schedule...");
      Schedule();
      WriteStatsAll();
      
      Renmenex.ContentUpdate.Manager.ManagerDatabase.WriteMessage("OnStart: Forceing process to end...");
      ForceQuit();
    }

    private void Init()
    {
      Renmenex.ContentUpdate.Manager.ManagerDatabase.CurrentWorkflowInfo = Workflow.WorkflowInfo;
      Renmenex.ContentUpdate.Manager.ManagerDatabase.WorkflowInfoID = Workflow.WorkflowInfo.Id.ToString();
      // Task.Value2 names the workflow task that Schedule re-plans; both IDs end up in the WHERE
      // clauses of its update statements.
      Settings.ObjWorkflowID = Task.ObjWorkflowId;
      Settings.WorkflowTaskID = Convert.ToInt32(Task.Value2);
    }

    /// <summary>
    /// Starts from the first entry and takes any entry that is still after now but earlier.
    /// Settings.Load makes every DateAll lie after the load time, so this yields the earliest one:
    /// on a Wednesday, Tuesday 08:00 (next week) and Friday 17:00 give Friday 17:00. The list is
    /// never empty here, because Load clears the active flag on an empty list.
    /// </summary>
    private DateTime GetNextScheduleDate()
    {
      DateTime date = DateTime.Now;
      DateTime now = DateTime.Now;
      date = Settings.SchedulerList[0].DateAll;

      foreach (SchedulerItem sI in Settings.SchedulerList)
      {
        Renmenex.ContentUpdate.Manager.ManagerDatabase.WriteMessageDebug("dt: " + sI.DateAll);

        if (now < sI.DateAll && sI.DateAll < date)
        {
          date = sI.DateAll;
        }
      }

      return date;
    }

    private void Schedule()
    {
      if (Settings.bIsActive == false)
        return;

      try
      {
        DateTime dt = GetNextScheduleDate();
        // The invariant culture keeps the literal as yyyy-MM-dd HH:mm:ss whatever the machine
        // locale.
        string sqlObjWorkflowTask = string.Format(CultureInfo.InvariantCulture, "Update OBJ_WORKFLOW_TASK set plannedDate = '{0:yyyy-MM-dd HH:mm:ss}' ", (dt));
        sqlObjWorkflowTask += " where obj_workflow_id = " + Settings.ObjWorkflowID;
        sqlObjWorkflowTask += " and workflow_task_id = " + Settings.WorkflowTaskID;


        // Marks the workflow executable with the re-planned task as its next task.
        string sqlObjWorkflow = string.Format("Update OBJ_WORKFLOW set nexttaskid = {0}, [Executable] = 1  where obj_workflow_id = {1}", Settings.WorkflowTaskID, Settings.ObjWorkflowID);

        WriteMessageDebug(" sqlObjWorkflow: " + sqlObjWorkflow);
        WriteMessageDebug(" sqlObjWorkflowTask: " + sqlObjWorkflowTask);

        Renmenex.ContentUpdate.Manager.ManagerDatabase.ExecuteNonQuery(sqlObjWorkflowTask);
        Renmenex.ContentUpdate.Manager.ManagerDatabase.ExecuteNonQuery(sqlObjWorkflow);

        WriteMessage(" Scheduled task for: " + dt);
      }
      catch (Exception ex)
      {
        WriteMessage(" Could not schedule next task. ");
        WriteMessageDebug(" Could not schedule next task: " + ex);
      }
    }

    /// <summary>
    /// Only when active: marks this workflow info as not running, with the server's current time as
    /// end date. It then re-enables this object's non-executable workflow rows and sets
    /// StopWorkflow so the host stops the workflow.
    /// </summary>
    private void ForceQuit()
    {
      if (Settings.bIsActive == false)
        return;

      try
      {
        string sqlWorkflowInfo = "Update WORKFLOWINFO set running = 'False', enddate = getdate() where workflowInfo_id = " + Workflow.WorkflowInfo.Id;
        WriteMessageDebug(" sqlWorkflowInfo: " + sqlWorkflowInfo);
        Renmenex.ContentUpdate.Manager.ManagerDatabase.ExecuteNonQuery(sqlWorkflowInfo);

        string sqlobjworkflow = "Update OBJ_WORKFLOW set Executable = 1 WHERE obj_id = " + Workflow.ObjId + " AND Executable = 0";
        WriteMessageDebug(" sqlobjworkflow: " + sqlobjworkflow);
        Renmenex.ContentUpdate.Manager.ManagerDatabase.ExecuteNonQuery(sqlobjworkflow);

        WriteMessageDebug("ForceQuit: Forcing process to end.");
        Task.Process.StopWorkflow = true;
        Process.GetCurrentProcess().Close();
      }
      catch (Exception ex)
      {
        WriteMessage(" Could not quit the process by force. ");
        WriteMessageDebug(" Could not quit the process by force: " + ex.ToString());
      }          
    }

    /// <summary>
    /// Debug-only dump that changes no state, so its place in OnStart matters only for log order.
    /// </summary>
    private void WriteStatsAll()
    {
      WriteStatsMisc();
      WriteStatsDetails();
      WriteStatsSettings();
    }

    private void WriteStatsMisc()
    {
      WriteMessageDebug("-- Scheduler Misc --");
      WriteMessageDebug("DSN : " + Settings.DSN);
      WriteMessageDebug("Task.TaskObjId : " + Task.ObjId);
      WriteMessageDebug("Task.TaskValue : " + Task.Value1);

      WriteMessageDebug("Grundlage Task.Id: " + Task.Id);
      WriteMessageDebug("Grundlage Workflow.Id: " + Workflow.Id);

      WriteMessageDebug("Task.WorkflowTaskId: " + Task.WorkflowTaskId);
      WriteMessageDebug("Workflow.ObjId: " + Workflow.ObjId);

      WriteMessageDebug("Task.ObjWorkflowId: " + Task.ObjWorkflowId);
      WriteMessageDebug("Task.ObjWorkflowTaskId: " + Task.ObjWorkflowTaskId);
      WriteMessageDebug("");

    }

    private void WriteStatsDetails()
    {
      WriteMessageDebug("-- Scheduler Detail --");
      WriteMessageDebug("Active: " + Settings.bIsActive.ToString());
      WriteMessageDebug("Name: " + Settings.SchedulerName);

      WriteMessageDebug("Scheduler List:");
      foreach (SchedulerItem st in Settings.SchedulerList)
      {
        WriteMessageDebug("Tag: " + st.Tag.ToString());
        WriteMessageDebug("Time: " + st.Time);
        WriteMessageDebug("");
      }     
    }

    private void WriteStatsSettings()
    {
      WriteMessageDebug("-- Scheduler Settings --");

      WriteMessageDebug("ObjWorkflowID: " + Settings.ObjWorkflowID);
      WriteMessageDebug("WorkflowTaskID: " + Settings.WorkflowTaskID);
      WriteMessageDebug("");
    }
  }
}
