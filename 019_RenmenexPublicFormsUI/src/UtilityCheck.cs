/*
 * Request-time checks against contact, delivery, form and category-topic data. Many methods run
 * one parameterized query and treat "a row was read" as success. The CheckContactPermission
 * overloads and CheckDOIContactPermission return the matched contact id and redirect to er.aspx on
 * no match (one overload only if asked). The category-topic checks share CUCategories and set its
 * ObjID before each read. The class also upgrades URLs, parses interval strings and renews
 * enrolment dates.
 */
using System;
using System.Data;
using Microsoft.ApplicationBlocks.Data;
using System.Web;
using System.Web.Security;
using System.Data.SqlClient;

using System.Text.RegularExpressions;

namespace Renmenex.PublicForms.UI
{	
	public class UtilityCheck 
	{

		#region Objects

		protected HttpRequest Request;
		protected HttpResponse Response;

		protected global::Renmenex.Contact.Contact Contact;

		protected global::Renmenex.Contact.CategoriesTopics CUCategories = new global::Renmenex.Contact.CategoriesTopics();

		#endregion

		#region Methods

		public void CheckURL() 
		{
			
			string SecureUrl = "";

			Request = HttpContext.Current.Request;
			
			if (Request.Url.AbsoluteUri.Substring(0,5) == "http:")
			{
				SecureUrl = Request.Url.AbsoluteUri;
			
				// Only URLs containing "cu3" or "contentupdate" are redirected; the scheme and
				// host are swapped by plain string replacement.
				if (SecureUrl.IndexOf("cu3") >= 0 || SecureUrl.IndexOf("contentupdate") >= 0) 
				{
					SecureUrl = SecureUrl.Replace("http:","https:");
					SecureUrl = SecureUrl.Replace("legacy-forms.example","secure-forms.example");					
					HttpContext.Current.Response.Redirect(SecureUrl);
					
				}
			}

		}

		/// <summary>
		/// Returns true when no other contact with a status below 11 uses the email. The contact's
		/// own row is excluded, so keeping one's current address is valid.
		/// </summary>
		public bool CheckContactEmail(string ContactID, string Email)
		{
			
			SqlDataReader dr;

			bool Valid = true;
			
			SqlParameter[] aParam = new SqlParameter[2];
			aParam[0] = new SqlParameter("@ContactID", ContactID);
			aParam[1] = new SqlParameter("@Email", Email);
			string Sql = 
				"SELECT contact_id " +
				"FROM NL_CONTACT " +
				"WHERE (fk_contactstatus_id < 11) AND (email = @Email) AND (NOT (contact_id = @ContactID))" +
				"";

			dr = SqlHelper.ExecuteReader(global::Renmenex.Contact.DB.Connection, CommandType.Text, Sql, aParam);
			if (dr.Read())
			{
				Valid = false;			
			}
			dr.Close();

			return Valid;

		}


		/// <summary>
		/// Defaults to redirecting when there is no match.
		/// </summary>
		public string CheckContactPermission(string ContactID, string Code)
		{
			return CheckContactPermission(ContactID, Code, true);
		}

		/// <summary>
		/// Returns the contact id (the contact_id column) as a string, or an empty string when no
		/// match and no redirect.
		/// </summary>
		public string CheckContactPermission(string ContactID, string Code, bool redirectWhenInvalid)
		{
			
			SqlDataReader dr;

			int Result = 0;
			string FoundContactID = "";
			
			SqlParameter[] aParam = new SqlParameter[2];
			aParam[0] = new SqlParameter("@Code", Code);
			aParam[1] = new SqlParameter("@ContactID", ContactID);
			string Sql = 
				"SELECT TOP 1 contact_id " +
				"FROM NL_CONTACT " +
				"WHERE (code = @Code AND contact_id=@ContactID AND fk_contactstatus_id<>99)" +
				"";

			dr = SqlHelper.ExecuteReader(global::Renmenex.Contact.DB.Connection, CommandType.Text, Sql, aParam);
			// Contacts with status 99 never match.
			if (dr.Read())
			{
				Result++;
				FoundContactID = dr["contact_id"].ToString();
			}
			else if (redirectWhenInvalid)
			{
				// The reader is closed before the redirect because Redirect ends the request and
				// the later Close would not run.
				dr.Close();
				HttpContext.Current.Response.Redirect("er.aspx");
			}
			dr.Close();

			return FoundContactID;

		}

		/// <summary>
		/// Requires an exact status and always redirects on no match.
		/// </summary>
		public string CheckContactPermission(string ContactID, string Code, int status)
		{
			
			SqlDataReader dr;

			int Result = 0;
			string FoundContactID = "";
			
			SqlParameter[] aParam = new SqlParameter[3];
			aParam[0] = new SqlParameter("@Code", Code);
			aParam[1] = new SqlParameter("@ContactID", ContactID);
			aParam[2] = new SqlParameter("@status", status);
			string Sql = 
				"SELECT TOP 1 contact_id " +
				"FROM NL_CONTACT " +
				"WHERE (code = @Code AND contact_id=@ContactID AND fk_contactstatus_id=@status)" +
				"";

			dr = SqlHelper.ExecuteReader(global::Renmenex.Contact.DB.Connection, CommandType.Text, Sql, aParam);
			if (dr.Read())
			{
				Result++;
				FoundContactID = dr["contact_id"].ToString();
			}
			else
			{
				dr.Close();
				HttpContext.Current.Response.Redirect("er.aspx");
			}
			dr.Close();

			return FoundContactID;

		}

		/// <summary>
		/// Same query as the status overload; the redirect also carries msg=hash and the form id.
		/// </summary>
		public string CheckContactPermission(string ContactID, string Code, int status, string formid)
		{
			
			SqlDataReader dr;

			int Result = 0;
			string FoundContactID = "";
			
			SqlParameter[] aParam = new SqlParameter[3];
			aParam[0] = new SqlParameter("@Code", Code);
			aParam[1] = new SqlParameter("@ContactID", ContactID);
			aParam[2] = new SqlParameter("@status", status);
			string Sql = 
				"SELECT TOP 1 contact_id " +
				"FROM NL_CONTACT " +
				"WHERE (code = @Code AND contact_id=@ContactID AND fk_contactstatus_id=@status)" +
				"";

			dr = SqlHelper.ExecuteReader(global::Renmenex.Contact.DB.Connection, CommandType.Text, Sql, aParam);
			if (dr.Read())
			{
				Result++;
				FoundContactID = dr["contact_id"].ToString();
			}
			else
			{
				dr.Close();
				HttpContext.Current.Response.Redirect("er.aspx?msg=hash&form="+formid);
			}
			dr.Close();

			return FoundContactID;

		}

		/// <summary>
		/// Matches only contacts with status 2 or 3.
		/// </summary>
		public string CheckDOIContactPermission(string ContactID, string Code)
		{
			
			SqlDataReader dr;

			int Result = 0;
			string FoundContactID = "";
			
			SqlParameter[] aParam = new SqlParameter[2];
			aParam[0] = new SqlParameter("@Code", Code);
			aParam[1] = new SqlParameter("@ContactID", ContactID);
			string Sql = 
				"SELECT TOP 1 contact_id " +
				"FROM NL_CONTACT " +
				"WHERE (code = @Code) AND (contact_id=@ContactID) AND (fk_contactstatus_id = 3 OR fk_contactstatus_id = 2)" +
				"";

			dr = SqlHelper.ExecuteReader(global::Renmenex.Contact.DB.Connection, CommandType.Text, Sql, aParam);
			if (dr.Read())
			{
				Result++;
				FoundContactID = dr["contact_id"].ToString();
			}
			else
			{
				dr.Close();
				HttpContext.Current.Response.Redirect("er.aspx");
			}
			dr.Close();

			return FoundContactID;

		}

		/// <summary>
		/// No redirect here; no match simply returns false.
		/// </summary>
		public bool CheckContactStatus(string ContactID, string Code, int Status)
		{
			
			SqlDataReader dr;

			bool Valid = false;
			
			SqlParameter[] aParam = new SqlParameter[3];
			aParam[0] = new SqlParameter("@Code", Code);
			aParam[1] = new SqlParameter("@ContactID", ContactID);
			aParam[2] = new SqlParameter("@Status", Status);
			string Sql = 
				"SELECT TOP 1 contact_id " +
				"FROM NL_CONTACT " +
				"WHERE (code=@Code " +
				"AND contact_id=@ContactID " +
				"AND fk_contactstatus_id=@Status)" +
				"";

			dr = SqlHelper.ExecuteReader(global::Renmenex.Contact.DB.Connection, CommandType.Text, Sql, aParam);
			if (dr.Read())
			{
				Valid = true;
			}
			dr.Close();

			return Valid;

		}

		public bool CheckNewsletterDeliveryID(string newsletterDeliveryID)
		{
			
			SqlDataReader dr;

			bool Valid = false;
			
			// An id of "0" returns false without a query; otherwise only deliveries with obj_type
			// 23 count.
			if (newsletterDeliveryID != "0")
			{
			
				SqlParameter[] aParam = new SqlParameter[1];
				aParam[0] = new SqlParameter("@NewsletterDeliveryID", newsletterDeliveryID);
				string Sql = 
					@"SELECT TOP 1 newsletterdelivery_id
					FROM NL_DELIVERY
					WHERE (obj_type = 23
					AND newsletterdelivery_id=@NewsletterDeliveryID)
					";

				dr = SqlHelper.ExecuteReader(global::Renmenex.Contact.DB.Connection, CommandType.Text, Sql, aParam);
				if (dr.Read())
				{
					Valid = true;
				}
				dr.Close();
			
			}

			return Valid;

		}


		/// <summary>
		/// True when Utility finds a positive object id for the delivery.
		/// </summary>
		public bool CheckNotificationDeliveryID(string notificationDeliveryID)
		{
			
			Utility t = new Utility();
			
			return t.GetNotificationDeliveryObjID(notificationDeliveryID) > 0;

		}




		/// <summary>
		/// True if any listed id is among the object's category topics. "3,,7" splits to 3 and 7
		/// because empty entries are removed; an empty string yields no ids and so returns false.
		/// </summary>
		public bool CheckObjCategoriesTopics(int ObjID, string CatTopicID) 
		{

			DataSet dsObjForm;

			bool check = false;   

			string[] splitCatTopicIDListe = CatTopicID.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries );

			DataView dvObjCatTopic = new DataView();

			CUCategories.ObjID = ObjID;
			dsObjForm = CUCategories.GetListObjCategoriesTopics;
			dvObjCatTopic.Table = dsObjForm.Tables[0];

			if (splitCatTopicIDListe != null) 
			{

				for (int i= 0; i < dvObjCatTopic.Count; i++) 
				{
					for (int j = 0; j < splitCatTopicIDListe.Length; j++) 
					{
						if (dvObjCatTopic[i]["fk_categories_topics_id"].ToString() == splitCatTopicIDListe[j].ToString()) 
						{
							check = true;
						}
					}
				}
			}

			return check;

		}


		/// <summary>
		/// True only when every mandatory topic id appears in the list. Wrapping the list in commas
		/// stops partial matches: "13,4" becomes ",13,4,", which does not contain ",3,". An empty
		/// list fails any mandatory topic, and an object with no mandatory topics returns true.
		/// </summary>
		public bool CheckObjMandatoryCategoriesTopics(int ObjID, string CatTopicID) 
		{

			DataSet dsObjForm;

			bool check = true;

			string compString = string.IsNullOrEmpty(CatTopicID)?"":"," + CatTopicID + ",";

			DataView dvObjCatTopic = new DataView();

			CUCategories.ObjID = ObjID;
			dsObjForm = CUCategories.GetListObjMandatoryCategoriesTopics;
			dvObjCatTopic.Table = dsObjForm.Tables[0];

			for (int i = 0; i < dvObjCatTopic.Count; i ++)
			{
				if(compString.IndexOf("," + dvObjCatTopic[i]["fk_categories_topics_id"].ToString() + ",") < 0)
				{
					check = false;
					break;
				}
			}

			return check;

		}

		/// <summary>
		/// For each of the object's topics, calls the stored procedure with the contact and the
		/// expiry days, and returns true if any call read a row. ShowChecked stays set on the
		/// shared CUCategories for later calls on this instance.
		/// </summary>
		public bool CheckObjCategoriesTopics(int ObjID, int ContactID, int ExpirationDays) 
		{

			SqlDataReader dr;
			
			DataSet	dsTopics;
			
			bool check = false;   
			
			DataView dvObjCatTopic = new DataView();
			
			CUCategories.ObjID = ObjID;
			CUCategories.ShowChecked = true;
			dsTopics = CUCategories.GetListObjCategoriesTopics;
			dvObjCatTopic.Table = dsTopics.Tables[0];

			SqlParameter[] sprocParams = new SqlParameter[3];
			string Sql = "NL_SaveContactDOICategoriyTopic";
			
			for (int i= 0; i < dvObjCatTopic.Count; i++) 
			{

				sprocParams[0] = new SqlParameter("@CatTopicID", SqlDbType.Int);
				sprocParams[0].Value = Convert.ToInt32(dvObjCatTopic[i]["fk_categories_topics_id"]);

				sprocParams[1] = new SqlParameter("@ContactID", SqlDbType.Int);
				sprocParams[1].Value = ContactID;

				sprocParams[2] = new SqlParameter("@Days", SqlDbType.Int);
				sprocParams[2].Value = ExpirationDays;
				
				dr = SqlHelper.ExecuteReader(global::Renmenex.Contact.DB.Connection, CommandType.StoredProcedure, Sql, sprocParams);
				
				if (dr.Read())
				{
					check = true;
				}
				dr.Close();
				
			}
			
			return check;

		}

		/// <summary>
		/// Absicherung dass bei Gästebucheinträgen und Freunde werben ein Formular ausgibt, 
		/// wenn das ausgewählte Formular nicht aktiv ist.
		/// </summary>
		/// <param name="formId"></param>
		/// <returns></returns>
		public bool CheckFormActive(int formId) {
			SqlDataReader dr = null;
			bool check = false;

			// Any exception leaves check false, so a database error reads as an inactive form.
			try
			{
				SqlParameter[] aParam = new SqlParameter[1];
				aParam[0] = new SqlParameter("@FormId", formId);
				string sql = "SELECT TOP 1 form_id from nl_form WHERE form_id = @FormId AND [status] = 1";
				dr = SqlHelper.ExecuteReader(global::Renmenex.Contact.DB.Connection, CommandType.Text, sql, aParam);
				if (dr.Read())
				{
					check = true;
				}
			}
			catch (Exception)
			{
			}
			finally
			{
                // Runs on every path, including after an exception, and closes the reader only if
                // one was opened.
                if (dr != null && !dr.IsClosed) dr.Close();
			}

			return check;
		}

		/// <summary>
		/// IP-Address muss IP-Restriction erfüllen
		/// </summary>
		/// <param name="formId"></param>
		/// <param name="ipAddress"></param>
		/// <returns></returns>
		public bool CheckAllowedIpAddress(int formId, string ipAddress)
		{
			SqlDataReader dr = null;
			var check = false;
			
			try
			{
				SqlParameter[] aParam = new SqlParameter[2];
				aParam[0] = new SqlParameter("@FormId", formId);
				aParam[1] = new SqlParameter("@IpAddress", ipAddress);
				
				// The stored procedure decides; any returned row means allowed, and an exception
				// means not allowed.
				dr = SqlHelper.ExecuteReader(global::Renmenex.Contact.DB.Connection, CommandType.StoredProcedure, "udsp_NL_CheckAllowedIpAddress", aParam);
				
				if (dr.Read())
				{
					check = true;
				}
			}
			catch (Exception)
			{
				
			}
			finally
			{
                if (dr != null && !dr.IsClosed) dr.Close();
			}

			return check;
		}

		/// <summary>
		/// Konvertiert eine ParamString eines Format ~30d zur int.
		/// Der / das Ende (m, w, d) steht für (Monat, Woche, Tag) wobei eine ~30day = 30
		/// Tage ist, eine ~30w = 30 Wochen sind gleich d.h. (7 * 30 = 210 Tage). Eine ~30m = 
		/// 30 Monate ist somit gleich (30 * 30 = 900) Tage.
		/// </summary>
		/// <param name="str">Parameter String im Format nnm|w|d</param>
		/// <returns>Anzahl Tage als Integer</returns>
		public int StringToTotalDays(string str) {
			// Finds the first run of digits followed by d, w or m anywhere in the string. "~30w"
			// gives 30*7=210 and "~2m" gives 60. The match is case-sensitive, so "30D" gives 0, as
			// does a string with no match.
			Match mMatchFirst = Regex.Match(str, @"(\d+)([dwm])");
			if (mMatchFirst.Success)
			{
				int count = 0;
				// TryParse leaves count at 0 when the digits overflow int, so a huge value yields 0
				// days.
				int.TryParse(mMatchFirst.Groups[1].Value, out count);

				//m,w,d
				int factor = 1;
				switch (mMatchFirst.Groups[2].Value)
				{
					case "m":
						factor = 30;
						break;
					case "w":
						factor = 7;
						break;
					// Only "d" can reach this branch, since the pattern allows only d, w or m.
					default:
						factor = 1;
						break;
				}

				return count * factor;
			}
			else return 0;
		}

		/// <summary>
		/// Setzt das Einschreibedatum für "normale" Kontakte.
		/// In der Regel sind das Kontakte, welche sich für einen Newsletter registriert haben.
		/// </summary>
		/// <param name="contactId">Bestimme den Kontakt bei welchen das Einschreibedatum gesetzt wird</param>
		public void UpdateDateEnrolment(string contactId)
		{
			SqlParameter[] aParam = new SqlParameter[1];
			aParam[0] = new SqlParameter("@contactId", contactId);
			// The enrolment date update itself is done entirely by the stored procedure.
			global::Renmenex.Contact.DB.ExecuteNonQuerySP("udsp_NL_Renew_DateEnrolment", aParam);
		}

		#endregion

	}

}
