/*
 * Application class that builds the request principal on each authentication and seeds default
 * report values for each new session.
 */
using System;
using System.Web;
using System.Web.Security;
using System.Web.SessionState;

namespace Renmenex.Reporting.UI
{
    public class Global : System.Web.HttpApplication
    {
        protected void Application_Start(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// Runs for each request before page code, so role checks in the controls see the principal
        /// built here.
        /// </summary>
        protected void Application_AuthenticateRequest(object sender, EventArgs e)
        {
            // the groups of the back end's login ticket, which the objects' rights (Identity.IsInRole) ask for
            Renmenex.ContentUpdate.Security.CreatePrincipal();
        }

        protected void Application_End(object sender, EventArgs e)
        {

        }
        protected void Session_Start(object sender, EventArgs e)
        {
            // Defaults for a new session: company 0 and a report start date of the moment the
            // session begins.
            Session.Add("reportSelectedCompany", 0);
            Session.Add("reportStartDate", DateTime.Now);

            Session.Add("projectSelectedCompany", 0);
        }

        protected void Session_End(object sender, EventArgs e)
        {

        }
    }
}
