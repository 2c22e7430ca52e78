/*
 * Holds one schedule row: Tag is a weekday index from 0 (Monday) to 6 (Sunday), Time the raw
 * hour:minute text, and DateAll the next matching moment computed by Settings.Load.
 */
using System;

namespace Renmenex.ContentUpdate
{
  public class SchedulerItem
  {
    private int mTag;
    private string mTime;
    private DateTime mDateAll;

    public int Tag
    {
      set
      {
        mTag = value;
      }
      get
      {
        return mTag;
      }
    }
    public string Time
    {
      set
      {
        mTime = value;
      }
      get
      {
        return mTime;
      }
    }

    public DateTime DateAll
    {
      set
      {
        mDateAll = value;
      }
      get
      {
        return mDateAll;
      }
    }
  }
}
