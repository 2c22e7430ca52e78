/*
 * Two delegate types for action and project-search events, with untyped object arguments.
 */
namespace Renmenex.Reporting
{
    public class Delegates
    {
        public delegate void ActionEventHandler(object sender, object args);
        public delegate void ProjectSearchHandler(object sender, object args, object args2);
    }
}
