/*
 * Lets a course contact ask for the next lesson to be sent immediately. Page_Load resolves the
 * contact and the current lesson from the "p" query value and finds the next mail in the parent
 * course. If that lesson was already delivered to the contact, it redirects to cm.aspx; otherwise
 * it marks the course enrollment sendImmediately and fills the heading labels. Failed steps
 * redirect to er.aspx.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Web.UI.HtmlControls;

namespace Renmenex.PublicForms.UI
{
	public class NextLessonPage : System.Web.UI.Page
	{

		#region Objects

		protected Renmenex.ContentUpdate.Container CULabelling;

		protected string Language;
		protected string Labelling;
		protected Renmenex.Contact.Contact Contact;
		protected string Sql;
		protected Renmenex.ContentUpdate.Obj Obj;
		protected int CourseID;
		protected Renmenex.ContentUpdate.LessonDelivery Delivery;
		protected DataSet Dataset;

		protected System.Web.UI.HtmlControls.HtmlHead head;
		protected System.Web.UI.HtmlControls.HtmlForm form1;
		protected HtmlGenericControl TitleH1;
		protected HtmlGenericControl IntroH2;
		protected HtmlGenericControl FooterDiv;

		private Query Query = new Query();
		
		#endregion

		#region Page

		protected void Page_Load(object sender, System.EventArgs e)
		{

			int NextObjID = 0;

			Contact = new Renmenex.Contact.Contact();
			string str = Query.CourseMailQuery(Request.QueryString["p"]);
			if (str == "0")
				Response.Redirect("er.aspx");
			Contact.Load(str);

			Obj = new Renmenex.ContentUpdate.Obj();
			Obj.Load(Convert.ToInt32(Query.ObjID));
			Obj.LanguageCode = Convert.ToInt32(Contact.LanguageID);

			// Nächste Lektion ermitteln
			Renmenex.ContentUpdate.Objects objChild = Obj.GetParentObjects((int)Renmenex.ContentUpdate.CUClass.Course)[1].GetChildObjects((int)Renmenex.ContentUpdate.CUClass.Mail);
			// The Objects collections here are 1-based: the loop runs from 1 to Count, and [1]
			// takes the first parent course. With lessons A, B and C and current lesson B at i=2,
			// the next id is C's. For C, i+1=4 exceeds Count, so the id stays 0.
			for (int i = 1; i <= objChild.Count; i++)
			{
				if (objChild[i].Id == Obj.Id)
				{
					if ((i+1) <= objChild.Count)
					{
						NextObjID = objChild[i+1].Id;
					}
				}
			}
			// If the current lesson is last or not found, NextObjID stays 0 and the user is
			// sent to the error page.
			if (NextObjID == 0)
				Response.Redirect("er.aspx");
			// From here on Obj is the next lesson, so Delivery and the course lookup below use it.
			Obj.Load(NextObjID);
			Delivery = new Renmenex.ContentUpdate.LessonDelivery(Obj);


            // Prüfen ob die nächste lektion bereits versandt wurde
            var sqlParams = new System.Collections.Generic.List<SqlParameter>();
            sqlParams.Add(new SqlParameter("@DeliveryID", Delivery.DeliveryID));
            // str is the contact id returned by CourseMailQuery.
            sqlParams.Add(new SqlParameter("@ContactID", str));

            Sql = "SELECT * " +
				"FROM NL_DELIVERY_CONTACT " +
				"WHERE fk_delivery_id = @DeliveryID " +
				"AND fk_contact_id = @ContactID " +
				"";
            
            Dataset = Renmenex.Contact.DB.GetDataset(Sql, sqlParams.ToArray());
			// A row means this lesson already went to the contact. The redirect swaps cn.aspx for
			// cm.aspx in the current URL and keeps its query string.
			if (Dataset.Tables[0].Rows.Count > 0)
			{
				Response.Redirect(Request.Url.AbsoluteUri.Replace("cn.aspx", "cm.aspx"));
			}

			// Sofortversand für den Kurs setzen (nur Kontakte mit Status 3)
			CourseID = Obj.GetParentObjects((int)Renmenex.ContentUpdate.CUClass.Course)[1].Id;

		    sqlParams = new System.Collections.Generic.List<SqlParameter>();
            sqlParams.Add(new SqlParameter("@CourseID", CourseID));
		    sqlParams.Add(new SqlParameter("@ContactID", Contact.ContactID));

            Sql = "Update NL_COURSE_CONTACT set sendImmediately=1 where status=3 and fk_contact_id= @ContactID " +
				"AND fk_course_id = @CourseID " +
				"";
            // Zero updated rows, meaning no enrollment with status 3 for this course and contact,
            // sends the user to the error page.
            if (Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteNonQuery(Renmenex.Contact.DB.Connection, CommandType.Text, Sql, sqlParams.ToArray()) == 0)
            {
                Response.Redirect("er.aspx");
            }

			Language = "0";
			if (Contact != null)
			{
				Language = Contact.LanguageID;
			}
			CULabelling = new Renmenex.ContentUpdate.Container();
			CULabelling.LanguageCode = Convert.ToInt32(Language);
			// The title, intro and footer labels come from "course_next_A" in the contact's
			// language.
			CULabelling.LoadByName("course_next_A");
			TitleH1.InnerHtml = CULabelling.Fields["TitleLabel"].Value;
			IntroH2.InnerHtml = CULabelling.Fields["IntroLabel"].Value;
			FooterDiv.InnerHtml = CULabelling.Fields["FooterLabel"].Value;

		}

		#endregion

		#region Web Form Designer generated code
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: Dieser Aufruf ist für den ASP.NET Web Form-Designer erforderlich.
			//
			InitializeComponent();
			base.OnInit(e);
		}
		
		/// <summary>
		/// Erforderliche Methode für die Designerunterstützung. Der Inhalt der Methode darf
		/// nicht mit dem Code-Editor geändert werden.
		/// </summary>
		private void InitializeComponent()
		{
			
		}
		#endregion

	}

}
