/*
 * Supplies UI label texts from MASK_LABELLING for one language. Labels can be preloaded into a
 * Hashtable in two ways: for a category by setting CategoryID, or for a fixed set of address-form
 * keys through the preloadInfo constructor. Without a preload, GetString queries the database once
 * per key. Any error in GetString yields an empty string, and the two-argument overload then falls
 * back to its default.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Collections;
using System.Data;

namespace Renmenex.Contact
{
	public class Labelling
	{
		#region Properties
		public bool EncodeHTML { get; set; }
		private string mLanguage;
		private int mCategoryID;
		#endregion
		#region private fields
		/// <summary>
		/// While null, GetString queries the database for each key; once set, only keys present in
		/// the table are found.
		/// </summary>
		private Hashtable Dict;
		#endregion
	
		public int CategoryID
		{
			get { return mCategoryID; }
			// Setting the category reloads the label table at once, so mLanguage must already be
			// set; the constructor that takes a category assigns the language first.
			set
			{
				mCategoryID = value;
				loadDictionary();
			}
		}


		#region constructors

		public Labelling() 
		{
			EncodeHTML = false;
		}

		public Labelling(string lang)
		{
			mLanguage = lang;
		}

		public Labelling(string lang, int categoryID)
		{
			mLanguage = lang;
			CategoryID = categoryID;
		}

		public Labelling(string lang, bool preloadInfo)
		{
			mLanguage = lang;
			if (preloadInfo)
			{
				List<string> labelKeys = new List<string>()
				{
					"pnlPerson", "Company", "SalutationID", "SurName", "FirstName", "adrJob",
					"pnlAddress", "Address1", "Address2", "PostBox", "CountryCode", "PostalCode", "City", "Region", "adrDistrict",
					"pnlContact", "Phone", "Email"
				};
				// The keys come from the fixed list above and are joined into a quoted IN list,
				// e.g. 'pnlPerson','Company', and so on.
				string sql = string.Format("SELECT label_value, label_key FROM MASK_LABELLING WHERE label_key IN ('{0}') and fk_language_id = @language ", string.Join("','", labelKeys.ToArray()));
				DataSet dsLabels = DB.GetDataset(sql, new SqlParameter("@language", (object)mLanguage ?? DBNull.Value));
				Dict = new Hashtable();
				if (dsLabels.Tables.Count > 0)
				{
					foreach (DataRow row in dsLabels.Tables[0].Rows)
					{
						// A duplicate label_key makes Add throw here, whereas loadDictionary
						// ignores duplicates.
						Dict.Add(row["label_key"].ToString(), row["label_value"].ToString());
					}
				}
			}
		}

		#endregion


		#region public methods

		public string GetString(string key)
		{
			string val="";
            try
            {
				if (Dict == null)
				{
					string sqlExpress = "SELECT label_value FROM MASK_LABELLING WHERE (label_key = @key) and (fk_language_id = @language)";
					SqlParameter[] paras = new SqlParameter[2];
					paras[0] = new SqlParameter("@key", key ?? "");
					paras[1] = new SqlParameter("@language", (object)mLanguage ?? DBNull.Value);
					val = DB.ExecuteScalar(sqlExpress, paras).ToString();
				}
				else
				{
					// A key missing from the table gives null, and the exception that follows is
					// swallowed, so val stays empty.
					val = Dict[key].ToString();
				}
				if (EncodeHTML)
				{
					// Encoding applies to both the database path and the table path; EncodeHTML
					// defaults to false unless set.
					val = System.Web.HttpUtility.HtmlEncode(val);
				}
			} 
			catch { }
			return val;
		}

		/// <param name="key">Label Key</param>
		/// <param name="defaultVal">default value</param>
		/// <returns></returns>
		public string GetString(string key, string defaultVal)
		{
			string val = GetString(key);
			// An empty label, a missing key or any lookup error all return defaultVal.
			if (string.IsNullOrEmpty(val)) return defaultVal;
			return val;
		}
		
		#endregion


		#region private methods

		/// <summary>
		/// liest die Labels an Hand der Kategorie und 
		/// der Sprache und stellt sie in einem Hashtable zur Verfügung.
		/// </summary>
		private void loadDictionary()
		{
			string sqlExpress = "SELECT label_value, label_key FROM MASK_LABELLING WHERE (label_cat = " + mCategoryID.ToString() + ") and (fk_language_id = @language) ";
			DataSet dsLabels = DB.GetDataset(sqlExpress, new SqlParameter("@language", (object)mLanguage ?? DBNull.Value));
			Dict = new Hashtable();

			if (dsLabels.Tables.Count > 0)
			{
				foreach (DataRow row in dsLabels.Tables[0].Rows)
				{
					// Duplicate keys are skipped, so the first value read is kept.
					try{ Dict.Add(row["label_key"].ToString(), row["label_value"].ToString()); } 
					catch { }

				}
			}
		}

		#endregion
	}
}
