/*
 * Shows the archived HTML of a lesson delivery for the contact named by the "p" query value.
 * Page_Load resolves the contact, loads the object given by Query.ObjID and its LessonDelivery,
 * and reads the archived file named after the delivery id. It then fills placeholders and contact
 * fields and writes the result into OutputLiteral.
 */
using System;
using System.IO;
using System.Text;
using System.Web.UI.HtmlControls;
using Renmenex.Contact;
using Renmenex.ContentUpdate;
using Obj = Renmenex.ContentUpdate.Obj;

namespace Renmenex.PublicForms.UI
{
	public class DeliveryArchivePage : System.Web.UI.Page
	{

		#region Objects

		protected Renmenex.Contact.Contact Contact;

		protected Obj Obj;
		protected LessonDelivery Delivery;

		protected string ArchivePath;
		protected string DeliveryID;

		protected string OutputString;

		protected HtmlHead head;
		protected System.Web.UI.WebControls.Literal OutputLiteral;

		private Query Query = new Query();
		private Address Address = new Address();
		
		#endregion

		#region Page

		protected void Page_Load(object sender, System.EventArgs e)
		{

			Contact = new Renmenex.Contact.Contact();
			string str = Query.CourseMailQuery(Request.QueryString["p"]);
			// "0" means no contact was resolved. Response.Redirect ends the request, so
			// Contact.Load never receives "0".
			if (str == "0")
				Response.Redirect("er.aspx");
			Contact.Load(str);

			Obj = new Obj();
			// Query.ObjID is read only after CourseMailQuery has run on the same Query instance.
			Obj.Load(Convert.ToInt32(Query.ObjID));
			Obj.LanguageCode = Convert.ToInt32(Contact.LanguageID);

			Delivery = new LessonDelivery(Obj);
			DeliveryID = Delivery.DeliveryID.ToString();
			ArchivePath = Utility.GetDeliveryArchivePath(DeliveryID);

			// With the UTF8 setting at "1" the file is read with the reader's default UTF-8
			// decoding; otherwise it is read with code page 1252.
			if (Renmenex.ContentUpdate.Utility.GetSettingValue("UTF8") == "1")
			{
				StreamReader sr = new StreamReader(ArchivePath + DeliveryID + ".html");
				OutputString = OutputString + sr.ReadToEnd();
				sr.Close();
			}
			else
			{
				StreamReader sr = new StreamReader(ArchivePath + DeliveryID + ".html", Encoding.GetEncoding(1252));
				OutputString = OutputString + sr.ReadToEnd();
				sr.Close();
			}

			// The placeholders are replaced before the contact fields are merged in by
			// Address.ReplaceContact.
			OutputString = OutputString.Replace("[DeliveryID]", DeliveryID);
			OutputString = OutputString.Replace("[ObjID]", "-40");

			OutputString = Address.ReplaceContact(Contact, OutputString, "", "");

			OutputLiteral.Text = OutputString;
		}

		#endregion

	}
}
