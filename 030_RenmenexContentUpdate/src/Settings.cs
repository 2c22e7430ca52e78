/*
 * Loads the scheduler configuration from a page object into static fields shared with
 * SchedulerTask. Load reads the active flag and the name, then turns each row of the cuList object
 * set into a SchedulerItem. The item's day name and time text become the next future date of that
 * weekday and time. DSN is read from the application settings once, when the class is first used.
 */
using System;
using System.Collections.Generic;
using System.Configuration;

namespace Renmenex.ContentUpdate
{
  public static class Settings
  {
    public static string DSN = ConfigurationManager.AppSettings["DSN"];
    public static Page CUPage = new Page();
    public static int ObjWorkflowID = -1;
    public static int WorkflowTaskID = -1;

    public static bool bIsActive = false;
    public static string SchedulerName = "";
    public static List<SchedulerItem> SchedulerList = new List<SchedulerItem>();

    public static void Load(int ObjID)
    {
      CUPage.Load(ObjID);

      bIsActive = ParseBool(CUPage.Objects["Schedule_Active"].Properties["Value"].Value);
      SchedulerName = CUPage.Objects["Schedule_Name"].Properties["Value"].Value;
      SchedulerList = new List<SchedulerItem>();

      ObjectSet tblCuList = CUPage.ObjectSets["cuList"];

      foreach (Container ctrTmp in tblCuList.Containers)
      {
        SchedulerItem schedulerItem = new SchedulerItem();

        schedulerItem.Tag = ParseDayToInt(ctrTmp.Fields[1].Value);
        schedulerItem.Time = ctrTmp.Fields[2].Value;
        schedulerItem.DateAll = PrepareDateTime(schedulerItem.Tag, schedulerItem.Time);

        SchedulerList.Add(schedulerItem);
      }

      // An empty schedule counts as inactive, which keeps SchedulerTask from reading the first
      // entry of an empty list.
      if (SchedulerList.Count <= 0)
        bIsActive = false;
    }

    private static DateTime PrepareDateTime(int iDay, string strTime)
    {
      DateTime now = DateTime.Now;
      int iStunde = 0;
      int iMinute = 0;

      // A time without ':' leaves only one element; the minute then stays 0.
      string[] strArrTime = strTime.Split(':');

      iStunde = ParseInt(strArrTime[0]);
      if (strArrTime.Length > 1)
        iMinute = ParseInt(strArrTime[1]);


      // (DayOfWeek + 6) % 7 counts days since Monday (Sunday gives 6), so this yields this week's
      // Monday. On Wednesday 10:00, "montag" 08:00 becomes this Monday 08:00, which is past, so it
      // moves to next Monday.
      now = now - new TimeSpan(((int)now.DayOfWeek + 6) % 7, 0, 0, 0);

      // An out-of-range hour or minute makes the constructor throw; the Monday then keeps the
      // current clock time.
      try
      {
        now = new DateTime(now.Year, now.Month, now.Day, iStunde, iMinute, 0);
      }
      catch (Exception ex)
      {
        Renmenex.ContentUpdate.Manager.ManagerDatabase.WriteMessageDebug("ex: " + ex.ToString());
      }

      now += new TimeSpan(iDay, 0, 0, 0);

      if (now <= DateTime.Now)
        now += new TimeSpan(7, 0, 0, 0);

      return now;
    }

    /// <summary>
    /// The name is lower-cased before comparing; unknown names give 0, the same as montag.
    /// </summary>
    private static int ParseDayToInt(string strDay)
    {
      int iTag = 0;
      strDay = strDay.ToLower();

      if ("montag" == strDay)
        iTag = 0;
      if ("dienstag" == strDay)
        iTag = 1;
      if ("mittwoch" == strDay)
        iTag = 2;
      if ("donnerstag" == strDay)
        iTag = 3;
      if ("freitag" == strDay)
        iTag = 4;
      if ("samstag" == strDay)
        iTag = 5;
      if ("sonntag" == strDay)
        iTag = 6;

      return iTag;
    }

    /// <summary>
    /// Non-numeric or out-of-range text yields 0 with a logged note.
    /// </summary>
    private static int ParseInt(string strInt)
    {
      int iInt = 0;

      try
      {
        iInt = Convert.ToInt32(strInt);
      }
      catch (Exception ex)
      {
        iInt = 0;
        Renmenex.ContentUpdate.Manager.ManagerDatabase.WriteMessage("Assumed value 0.");
        Renmenex.ContentUpdate.Manager.ManagerDatabase.WriteMessageDebug("Assumed value 0 - Reason: " + ex.ToString());
      }

      return iInt;
    }

    /// <summary>
    /// Only the exact text "1" counts as true; "true" or "yes" give false.
    /// </summary>
    private static bool ParseBool(string strBool)
    {
      bool bBool = false;

      try
      {
        if ("1" == strBool)
          bBool = true;
        else
          bBool = false;
      }
      catch (Exception ex)
      {
        bBool = false;
        Renmenex.ContentUpdate.Manager.ManagerDatabase.WriteMessage("Assumed value false.");
        Renmenex.ContentUpdate.Manager.ManagerDatabase.WriteMessageDebug("Assumed value false - Reason: " + ex.ToString());
      }

      return bBool;
    }

  }
}
