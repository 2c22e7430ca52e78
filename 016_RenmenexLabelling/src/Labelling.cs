/*
 * Reads and edits translated interface labels, stored per language in the UILabelling table.
 * Instances serve lookups: getString goes through Labels, which keeps one case-insensitive
 * dictionary per language in ASP.NET application state. LoadLabels fills that dictionary on first
 * use, and all instances share it under one static lock. The static methods work directly against
 * the database to add labels and languages, list two languages side by side and update values.
 * Those writes do not touch the cached dictionaries, so a language that is already loaded keeps
 * the values it was loaded with.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using Microsoft.ApplicationBlocks.Data;
using System.Text;
using System.Web;
using System.Collections.Generic;
namespace Renmenex.Labelling
{
	/// <summary>
	/// Access the database for Translatable Strings displayed on the web Pages.
	/// </summary>
	public class Labelling
	{
		/// <summary>
		/// Language ID whose labels are processed.
		/// </summary>
		private int LanguageCode;
		private Dictionary<string,string> labels = null;
		/// <summary>
		/// It is static, so every instance serializes on this lock while reading or filling the
		/// shared cache.
		/// </summary>
		private static readonly object labelsCacheLock = new object();

		/// <summary>
		/// Create the object for a specified language.
		/// </summary>
		/// <param name="language">Process labels in this language.</param>
		public Labelling(int language)
		{
			LanguageCode=language;
		}
		public static void addLabel(string key, string val,int language)
		{
			// A row with this key and language must not already exist; otherwise the exception is
			// thrown and nothing is inserted. A null key or value is stored as an empty string.
			SqlParameter[] countParams = new SqlParameter[2];
			countParams[0] = new SqlParameter("@key", key ?? "");
			countParams[1] = new SqlParameter("@language", language);
			DataSet countResult = SqlHelper.ExecuteDataset(DB.DSN, CommandType.Text, "select count(*) from UILabelling where label_key=@key and fk_language_id = @language", countParams);
			if(Convert.ToInt32(countResult.Tables[0].Rows[0][0].ToString()) > 0)
				throw ExistingLabelException();
			SqlParameter[] insertParams = new SqlParameter[3];
			insertParams[0] = new SqlParameter("@key", key ?? "");
			insertParams[1] = new SqlParameter("@value", val ?? "");
			insertParams[2] = new SqlParameter("@language", language);
			SqlHelper.ExecuteNonQuery(DB.DSN, CommandType.Text, "insert into UILabelling (label_key, label_value, fk_language_id) VALUES (@key, @value, @language)", insertParams);
		}

		public static void addLanguage(int id,string language, bool active)
		{
			SqlParameter[] p= new SqlParameter[3];
			p[0]= new SqlParameter("@language_id",id);
			p[1]= new SqlParameter("@bezeichnung",language);
			// The active case passes 1; the inactive case gives the parameter a type but sets no
			// value.
			if (active)
			{
				p[2] = new SqlParameter("@active", 1);
			}
			else
			{
				p[2] = new SqlParameter("@active", System.Data.SqlDbType.BigInt);
			}
			DB.Execute("CU_AddLanguage",p);
		}
		private Dictionary<string,string> Labels
		{
			get
			{
				string cacheKey = "CULabelling_Labels";
				lock(labelsCacheLock)
				{
					// This needs a current HTTP request. The application-wide dictionary maps each
					// language id to that language's labels and is created once, inside the lock.
					if(HttpContext.Current.Application[cacheKey]==null)
					{
						HttpContext.Current.Application[cacheKey] = new Dictionary<int,Dictionary<string,string>>();
					}
					Dictionary<int,Dictionary<string,string>> labelCache= HttpContext.Current.Application[cacheKey] as Dictionary<int,Dictionary<string,string>>;
					// A language is loaded only on its first request. If LoadLabels throws,
					// nothing is stored and the next access tries again.
					if(!labelCache.ContainsKey(LanguageCode))
					{
						labelCache[LanguageCode]=LoadLabels();
					}

					return  labelCache[LanguageCode]  ;
				}
			}
		}

		/// <summary>
		/// Retrieve the labelled string corresponding to the given key.
		/// </summary>
		/// <param name="key">Which string should be retrieved.</param>
		/// <returns>A labelled string for displaying in the application.</returns>
		public string getString(string key)
		{
            try
            {
                string label = string.Empty;
                // Labels is read twice here, and each read takes the lock. An unknown key gives an
                // empty string, and so does any failure, such as a null key, no HTTP context or a
                // failed load.
                if (Labels.ContainsKey(key))
                {
                    label = Labels[key];
                }
                return label;
            }
            catch (Exception)
            {
                return "";
            }
		}
		private Dictionary<string,string> LoadLabels()
		{
			// Keys compare without regard to case, so getString("SAVE") finds a row stored as
			// "save". Two keys that differ only in case make Add throw, and the whole load fails.
			Dictionary<string, string> labels = new Dictionary<string,string>(StringComparer.OrdinalIgnoreCase);
			SqlDataReader dr;
			string SQLString="select label_key, label_value from UILabelling where fk_language_id="+LanguageCode;
			dr= SqlHelper.ExecuteReader(DB.DSN,CommandType.Text ,SQLString);	
			while(dr.Read())
			{
				// DB.ToString turns NULL keys or values into empty strings.
				labels.Add(DB.ToString(dr["label_key"]),DB.ToString(dr["label_value"]));
			}
			dr.Close();
			return labels;

		}
		public static DataSet getLanguages()
		{
			return DB.GetDataset("select name, language_id from LANGUAGE");
		}
		/// <summary>
		/// The empty filters stop mode 2 from adding any condition.
		/// </summary>
		public static DataSet getLabels(int langID1, int langID2, int mode)
		{
			return getLabels(langID1,langID2,mode,"","","");
		}

		public static DataSet getLabels(int langID1, int langID2, int mode, string objectType, 
			string labelContains, string valueContains)
		{
			StringBuilder sbSQLString = new StringBuilder();
			DataSet dsRueckgabe = null;

			// Every mode pairs rows of langID1 and langID2 by key with inner joins, so a key
			// missing in either language is left out. Mode 0 returns all pairs. Mode 1 returns
			// only pairs where either value is empty or NULL. Mode 2 applies the optional filters.
			// Any other mode returns null.
			switch (mode)
			{
				case 0:
					sbSQLString.AppendFormat("SELECT UILabelling.label_key AS bezeichnung, UILabelling.label_value AS language1, UILabelling_1.label_value AS language2, LANGUAGE_1.language_id AS languageID1, [LANGUAGE].language_id AS languageID2 FROM UILabelling INNER JOIN UILabelling UILabelling_1 ON UILabelling.label_key = UILabelling_1.label_key INNER JOIN [LANGUAGE] ON UILabelling_1.fk_language_id = [LANGUAGE].language_id INNER JOIN [LANGUAGE] LANGUAGE_1 ON UILabelling.fk_language_id = LANGUAGE_1.language_id WHERE (UILabelling.fk_language_id = {0}) AND (UILabelling_1.fk_language_id = {1})",langID1,langID2);
					dsRueckgabe = DB.GetDataset(sbSQLString.ToString());
					break;
				case 1:
					sbSQLString.AppendFormat("SELECT UILabelling.label_key AS bezeichnung, UILabelling.label_value AS language1, UILabelling_1.label_value AS language2, LANGUAGE_1.language_id AS languageID1, [LANGUAGE].language_id AS languageID2 FROM UILabelling INNER JOIN UILabelling UILabelling_1 ON UILabelling.label_key = UILabelling_1.label_key INNER JOIN [LANGUAGE] ON UILabelling_1.fk_language_id = [LANGUAGE].language_id INNER JOIN [LANGUAGE] LANGUAGE_1 ON UILabelling.fk_language_id = LANGUAGE_1.language_id WHERE (UILabelling.fk_language_id = {0}) AND (UILabelling_1.fk_language_id = {1}) AND (UILabelling_1.label_value LIKE '' OR UILabelling.label_value LIKE '' OR UILabelling_1.label_value IS NULL OR UILabelling.label_value IS NULL)",langID1,langID2);
					dsRueckgabe = DB.GetDataset(sbSQLString.ToString());
					break;
				case 2:
					sbSQLString.Append("SELECT UILabelling.label_key AS bezeichnung, UILabelling.label_value AS language1, UILabelling_1.label_value AS language2, LANGUAGE_1.language_id AS languageID1, " +
						"[LANGUAGE].language_id AS languageID2 FROM UILabelling INNER JOIN UILabelling UILabelling_1 ON UILabelling.label_key = UILabelling_1.label_key " +
						"INNER JOIN [LANGUAGE] ON UILabelling_1.fk_language_id = [LANGUAGE].language_id " +
						"INNER JOIN [LANGUAGE] LANGUAGE_1 ON UILabelling.fk_language_id = LANGUAGE_1.language_id WHERE (UILabelling.fk_language_id = {0}) AND (UILabelling_1.fk_language_id = {1}) ");
					List<SqlParameter> filterParams = new List<SqlParameter>();
					// An empty string skips its filter, and null throws at Length. objectType
					// matches the end of the lowercased key: "button" matches "SaveButton".
					if(objectType.Length > 0)
					{
						sbSQLString.Append(" AND lower(UILabelling.label_key) like '%' + @objectType");
						filterParams.Add(new SqlParameter("@objectType", objectType));
					}
					if(labelContains.Length > 0)
					{
						sbSQLString.Append(" AND UILabelling.label_key like '%' + @labelContains + '%'");
						filterParams.Add(new SqlParameter("@labelContains", labelContains));
					}
					if(valueContains.Length > 0)
					{
						sbSQLString.Append(" AND (UILabelling.label_value like '%' + @valueContains + '%' OR UILabelling_1.label_value like '%' + @valueContains + '%')");
						filterParams.Add(new SqlParameter("@valueContains", valueContains));
					}

					// The language placeholders are filled only at this point, after the filters
					// are appended. The filter text has no braces, so string.Format changes only
					// {0} and {1}.
					dsRueckgabe = SqlHelper.ExecuteDataset(DB.DSN, CommandType.Text, string.Format(sbSQLString.ToString(),langID1,langID2), filterParams.ToArray());
					break;
			}

			return dsRueckgabe;
		}

		/// <summary>
		/// This changes only an existing row for the key and language. If no such row exists,
		/// nothing is inserted and no error is raised.
		/// </summary>
		public static void saveLabel(int languageID,string bezeichnung, string val)
		{
			SqlParameter[] updateParams = new SqlParameter[3];
			updateParams[0] = new SqlParameter("@value", val ?? "");
			updateParams[1] = new SqlParameter("@language", languageID);
			updateParams[2] = new SqlParameter("@key", bezeichnung ?? "");
			SqlHelper.ExecuteNonQuery(DB.DSN, CommandType.Text, "Update UILabelling Set label_value=@value where fk_language_id=@language and label_key=@key", updateParams);
		}

		private static Exception ExistingLabelException()
		{
			return new Exception("Eine Beschriftung mit dieser Bezeichnung existiert bereits.");
		}
		/// <summary>
		/// Named HTML entities replace the listed umlauts, accented vowels and the double quote,
		/// and other characters pass through unchanged: "Größe" becomes "Gr&amp;ouml;ße".
		/// </summary>
		private string replaceSpecialCharacters(string input)
		{
			//Umschreiben in HTML-Entities
			string output = input.Replace("ä","&auml;");
			output = output.Replace("ö","&ouml;");
			output = output.Replace("ü","&uuml;");
			output = output.Replace("Ä","&Auml;");
			output = output.Replace("Ö","&Ouml;");
			output = output.Replace("Ü","&Uuml;");
			output = output.Replace("\"","&quot;");
			output = output.Replace("â","&acirc;");
			output = output.Replace("ã","&atilde;");
			output = output.Replace("è","&egrave;");
			output = output.Replace("é","&eacute;");
			output = output.Replace("ê","&ecirc;");
			output = output.Replace("ù","&ugrave;");
			output = output.Replace("ú","&uacute;");
			output = output.Replace("û","&ucirc;");

			return output;
		}
	}
}
