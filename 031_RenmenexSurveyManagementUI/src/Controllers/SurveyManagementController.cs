/*
 * MVC controller that renders the two survey pages. The constructor sets ViewBag values shared by
 * every action. Each action then adds the ids, sub-navigation key, table name and display name
 * that its view reads.
 */
using System.Web;
using System.Web.Mvc;
using Renmenex.SurveyManagement.UI.Controllers;

namespace Renmenex.SurveyManagement.UI.Controllers
{
    public class SurveyManagementController : Controller
    {
        //
        // GET: /SurveyManagement/

        public SurveyManagementController()
        {
            ViewBag.IsCustomer = true;
            ViewBag.Title = "Survey Management";
        }

        public ActionResult SurveyResults() {

            ViewBag.LanguageId = this.GetLanguageId();
            ViewBag.ContactId = this.GetContactId();
            ViewBag.SummaryId = this.GetSummaryId();
            ViewBag.SubNav = "sub-survey-results";
            ViewBag.TableName = "surveyresults";
            ViewBag.CodeName = "Survey Results";

            // Names the view explicitly, whereas Surveys relies on the default lookup by action
            // name.
            return View("SurveyResults");
        }

        public ActionResult Surveys()
        {
            ViewBag.LanguageId = this.GetLanguageId();
            ViewBag.ContactId = this.GetContactId();
            ViewBag.SubNav = "sub-survey";
            ViewBag.TableName = "survey";
            ViewBag.CodeName = "Survey";

            return View();
        }

    }
}
