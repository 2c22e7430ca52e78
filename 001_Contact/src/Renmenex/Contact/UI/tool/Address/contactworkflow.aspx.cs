/*
 * Shows and starts the workflow attached to a named event of an object; the eventname and objid
 * query values pick both. Page_Load loads the object on each request, adds a tab named after the
 * workflow, binds the workflow to the editor and writes the contactid query value into the start
 * task's contactid field. StartButton_Click loads the object again on its own, starts the workflow
 * and makes the page call closecontactworkflowwindow once it loads.
 */
namespace Renmenex.Contact.UI.tool.Address
{
    using System;
    using System.Web;
    using System.Web.Security;
    using System.Web.UI;
    using System.Web.UI.HtmlControls;
    using System.Web.UI.WebControls;
    using System.Web.UI.WebControls.WebParts;
    using Renmenex.ContentUpdate;
    using Renmenex.ContentUpdate.UI.EditorControls;

    public partial class contactworkflow : System.Web.UI.Page
    {
        #region Controls

        protected global::System.Web.UI.HtmlControls.HtmlHead Head1;

        protected global::System.Web.UI.HtmlControls.HtmlGenericControl Body;

        protected global::System.Web.UI.HtmlControls.HtmlForm Form1;

        protected global::Renmenex.ContentUpdate.UI.EditorControls.TabBar MaskTabbar1;

        protected global::System.Web.UI.WebControls.Panel EditorPanel;

        protected global::Renmenex.ContentUpdate.UI.EditorControls.WorkflowEditor MaskWorkflow1;

        protected global::System.Web.UI.WebControls.Button StartButton;
        #endregion

        protected void Page_Load(object sender, EventArgs e)
        {
            Obj xObj = new Obj();
            Workflow xWorkflow = new Workflow();

            string sEventname = Request.QueryString["eventname"];
            // int.Parse throws when objid is missing or not numeric, so the page cannot load
            // without it.
            int pObjectID = int.Parse(Request.QueryString["objid"]);
            xObj.Load(pObjectID);

            // An eventname the object does not have makes this lookup fail before anything is
            // shown.
            MaskTabbar1.AddTab(xObj.Events[sEventname].Workflow.Name, "");

            MaskWorkflow1.Workflow = xObj.Events[sEventname].Workflow;
            MaskWorkflow1.SaveEditorData();

            // set data
            xObj.Events[sEventname].Workflow.StartTask["contactid"].Value = Request.QueryString["contactid"];

            EditorPanel.Visible = true;
        }

        protected void StartButton_Click(object sender, EventArgs e)
        {

            Obj xObj = new Obj();
            Workflow xWorkflow = new Workflow();
            string sEventname = Request.QueryString["eventname"];
            int pObjectID = int.Parse(Request.QueryString["objid"]);

            xObj.Load(pObjectID);

            // Start workflow
            xObj.Events[sEventname].Workflow.Start();

            // The onload attribute makes the returned page run the closecontactworkflowwindow
            // script in the browser.
            Body.Attributes.Add("onload", "closecontactworkflowwindow()");
        }
    }
}
