using System;
using Xunit;
using static Tests.Site;

namespace Tests
{
    /// <summary>030 SchedulerTask, registered in the seed as task 41 ("RenmenexContentUpdate030.dll;..."), run by 005's
    /// engine through the back end's Scheduler.aspx?hourly=1: Value1 the page with the weekly timetable (fields
    /// Schedule_Active and Schedule_Name, list cuList of day and time), Value2 the workflow step it plans.</summary>
    public class Part_030_Tasks_Tests
    {
        /// <summary>A field with its value as the editor stores it (the long text of Value).</summary>
        static void Field(int parent, string name, string value, int position = 1)
        {
            int field = NewObj(name, 5, parent);
            Scalar("UPDATE OBJ_RELATIONS SET position = @p WHERE child_obj_id = @f", "@p", position, "@f", field);
            SetProperty(field, "Value", value);
            Scalar("INSERT INTO LONGTEXT (obj_prop_value_id, [value]) SELECT obj_prop_value_id, [value] FROM OBJ_PROP_VALUE WHERE obj_id = @f", "@f", field);
        }

        /// <summary>A page whose hourly workflow runs Start, SchedulerTask (the timetable page, planning its own step) and
        /// End; returns the workflow step of the task and the object's workflow.</summary>
        static int[] ScheduledPage(int timetable)
        {
            int page = NewObj(Unique("wf030"), 3, 3);
            int wf = NewId("INSERT INTO WORKFLOW (name, hourly, active) VALUES (@n, 1, 1)", "@n", Unique("Timetable"));
            int end = NewId("INSERT INTO WORKFLOW_TASK (workflow_id, task_id, stepnr, caption, connector0) VALUES (@w, 99, 3, 'End', 0)", "@w", wf);
            int step = NewId("INSERT INTO WORKFLOW_TASK (workflow_id, task_id, stepnr, caption, connector0, Param1value) VALUES (@w, 41, 2, 'Plan', @n, @p)",
                             "@w", wf, "@n", end, "@p", timetable.ToString());
            Scalar("UPDATE WORKFLOW_TASK SET Param2value = @s WHERE workflow_task_id = @s", "@s", step);
            int start = NewId("INSERT INTO WORKFLOW_TASK (workflow_id, task_id, stepnr, caption, connector0) VALUES (@w, 0, 1, 'Start', @n)", "@w", wf, "@n", step);
            int objWf = NewId("INSERT INTO OBJ_WORKFLOW (obj_id, workflow_id, event_id, role_id, language_id, active, nexttaskid, Executable) VALUES (@o, @w, 1, -1, 0, 1, @s, 1)",
                              "@o", page, "@w", wf, "@s", start);
            return new[] { step, objWf };
        }

        static int Timetable(string active)
        {
            int page = NewObj(Unique("timetable"), 3, 3);
            Field(page, "Schedule_Active", active);
            Field(page, "Schedule_Name", "Woche");
            int entry = NewObj("entry", 4, NewObj("cuList", 7, page));
            Field(entry, "tag", "Mittwoch", 1);
            Field(entry, "zeit", "10:30", 2);
            return page;
        }

        /// <summary>The step is planned for the next Wednesday 10:30 and the workflow waits at it; an inactive
        /// timetable plans nothing and the workflow runs to its end.</summary>
        [Fact]
        public void SchedulerTask_plans_the_step_for_the_next_time_of_the_timetable()
        {
            int[] planned = ScheduledPage(Timetable("1"));
            int[] inactive = ScheduledPage(Timetable("0"));

            Admin().GetStringAsync("ContentUpdate/tool/Scheduler.aspx?hourly=1").Wait();

            DateTime now = DateTime.Now, next = now.Date.AddDays((3 - (int)now.DayOfWeek + 7) % 7).AddHours(10.5);
            if (next <= now) next = next.AddDays(7);
            Assert.Equal(1L, Convert.ToInt64(Scalar("SELECT COUNT(*) FROM OBJ_WORKFLOW_TASK WHERE obj_workflow_id = @w AND workflow_task_id = @s AND plannedDate = @d",
                "@w", planned[1], "@s", planned[0], "@d", next.ToString("yyyy-MM-dd HH:mm:ss"))));
            Assert.Equal((long)planned[0], Convert.ToInt64(Scalar("SELECT nexttaskid FROM OBJ_WORKFLOW WHERE obj_workflow_id = @w", "@w", planned[1])));
            Assert.Equal(0L, Convert.ToInt64(Scalar("SELECT COUNT(plannedDate) FROM OBJ_WORKFLOW_TASK WHERE obj_workflow_id = @w", "@w", inactive[1])));
            Assert.Equal(0L, Convert.ToInt64(Scalar("SELECT nexttaskid FROM OBJ_WORKFLOW WHERE obj_workflow_id = @w", "@w", inactive[1])));
        }
    }
}
