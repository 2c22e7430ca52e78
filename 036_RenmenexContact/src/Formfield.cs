/*
 * Reads form configuration: which fields a form puts on a panel, shows, requires or hides, plus
 * the form's own settings row. Panel and visible fields come from stored procedures, and the rest
 * come from inline parameterized queries. getSettingByKey reads a column only if its name is in a
 * fixed list. IsDifferentPasswordInForm turns that setting into a bool and treats any failure as
 * false.
 */
using System;
using System.Data.SqlClient;
using System.Data;
using Renmenex.ContentUpdate;

namespace Renmenex.Contact
{
	public class Formfield
	{
		public DataSet SelectPanelFields(int formular, int panel)
		{
			SqlParameter[] paras = new SqlParameter[2];
			paras[0] = new SqlParameter("@formular", formular);
			paras[1] = new SqlParameter("@panel", panel);

			string sql = "udsp_NL_Load_SelectPanelFields";
			return DB.GetDatasetSP(sql, paras);
		}
		public DataSet VisibleFields(int formular)
		{
			string sql = "udsp_NL_Load_VisibleFields";
			SqlParameter[] paras = new SqlParameter[1];
			paras[0] = new SqlParameter("formular", formular);
			   return DB.GetDatasetSP(sql, paras);
		}

		public DataSet ObligatoryFields(int formular)
		{
			return DB.GetDataset(@"
			SELECT NL_FORMFIELD.formfield, NL_FORM_FORMFIELD.obligatory, NL_FORM_FORMFIELD.fk_formfield_id  as formfield_id 
            FROM NL_FORM_FORMFIELD INNER JOIN  NL_FORMFIELD ON NL_FORM_FORMFIELD.fk_formfield_id = NL_FORMFIELD.formfield_id
            WHERE (NL_FORM_FORMFIELD.fk_form_id = @formular )", new SqlParameter("formular", formular));
		}

		public DataSet HiddenFields(int formular)
		{
			// short_name is selected only when the column exists in NL_FORMFIELD; otherwise an
			// empty short_name column keeps the result shape the same for callers.
			string sqlExpression = IsExistedColumnInFormField("short_name") ? "SELECT NL_FORMFIELD.formfield, NL_FORMFIELD.short_name, NL_FORMFIELD.param_type" : "SELECT NL_FORMFIELD.formfield, '' as short_name, NL_FORMFIELD.param_type";
			sqlExpression += @" 
			FROM NL_FORM_FORMFIELD INNER JOIN NL_FORMFIELD ON NL_FORM_FORMFIELD.fk_formfield_id = NL_FORMFIELD.formfield_id
            WHERE (NL_FORM_FORMFIELD.fk_form_id = @formular) AND (NL_FORM_FORMFIELD.hidden = 1)";
			return DB.GetDataset(sqlExpression, new SqlParameter("formular", formular));
		}

		public DataSet readSettings(int formular)
		{
			return DB.GetDataset(@"SELECT *
				FROM NL_FORM
				WHERE (form_id = @formular)", new SqlParameter("formular", formular));
		}


		public string getSettingByKey(int form, string key)
		{
			DataSet dsResult = readSettings(form);
			// The key is matched case-insensitively against this list before the row is indexed,
			// so an unknown key returns an empty string instead of causing a column lookup.
			string[] arrVariableNames = new string[]{
					"form_id", "formName", "formText", "status", "password", "passwordCreate", "passwordGenerate", "passwordLength", "optIn", "optOut", "enabled", "ActiveHashValue", "LimitNumberEmailSend", "MaxNumberUnsuccessfullyLogin", "BlockingUnsuccessfullyLoginMessage", "DifferentPasswordInForm"};
			bool find = false;
			foreach (string name in arrVariableNames)
			{
				if (name.ToLower() == key.ToLower())
				{
					find = true;
					break;
				}
			}
			// An unknown form id yields no row and so also returns an empty string.
			if (find && dsResult.Tables.Count > 0 && dsResult.Tables[0].Rows.Count > 0 )
			{
				return dsResult.Tables[0].Rows[0][key].ToString();
			} 
			else return "";
		}

		public static bool IsExistedColumnInFormField(string columnName)
		{
			// The query is used for its column set; the using block disposes the reader once
			// IsExistedColumn returns.
			using (SqlDataReader result = DB.ExecuteReader("SELECT TOP 1 * FROM NL_FORMFIELD WHERE formfield_id = 0"))
			{
				return Renmenex.ContentUpdate.UtilCommon.IsExistedColumn(result, columnName);
			}
		}

		public bool IsDifferentPasswordInForm(int formId)
		{
			try
			{
				string value = getSettingByKey(formId, "DifferentPasswordInForm");
				// Accepts "true" or "1" in any case, with surrounding spaces trimmed; e.g. " True
				// " gives true, while "0" or an empty value gives false.
				return !string.IsNullOrEmpty(value) && (value.Trim().ToLower() == "true" || value.Trim().ToLower() == "1");
			}
			catch { return false; }
		}
	}
}
