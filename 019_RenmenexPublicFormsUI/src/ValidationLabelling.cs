using System;
using System.Data.SqlClient;
using System.Collections.Generic;

namespace Renmenex.PublicForms.UI
{
	/// <summary>
	/// ValidationLabelling stellt den möglichkeit dar, 
	/// Feldvalidierungsfehlermeldungen zu übersteuern.</br>
	/// z.B.</br>
	/// "Das Feld Vorname muss ausgefüllt werden!" auf "Bitte geben sie ihren Vornamen ein!"
	/// </summary>
	public class ValidationLabelling
	{
		/// <summary>
		/// Gibt die Id des Formulars an
		/// </summary>
		private int _formId;

		/// <summary>
		/// Gibt die LanguageId des Formulars and (wird anhand der selektierten contactversion gesetzt)
		/// </summary>
		private int _langId;

		/// <summary>
		/// Dictionary wo die Label für die Fehlermeldungen abgelegt werden 
		/// Key = formfeldname
		/// Value = Beschreibung (Label)
		/// </summary>
		private Dictionary<string, string> dict;

		/// <summary>
		/// Lädt beim initialeren aufruf der Klasse alle labels in ein dictionary
		/// </summary>
		private void loadDictionary()
		{
			dict = new Dictionary<string, string>();

			const string querySql = @"SELECT DISTINCT [Message], formfield FROM [NL_FORM_FORMFIELD_Lang]
                            INNER JOIN NL_Formfield
                            ON [NL_FORM_FORMFIELD_Lang].fk_formfield_id = NL_Formfield.formfield_id
                            WHERE [NL_FORM_FORMFIELD_Lang].fk_language_id = @langId
	                            AND [NL_FORM_FORMFIELD_Lang].fk_form_id = @formId";

			SqlParameter[] aParam = new[]{
				new SqlParameter("@formId", this._formId),
				new SqlParameter("@langId", this._langId)
			};
			try
			{
				SqlDataReader dr = global::Renmenex.Contact.DB.ExecuteReader(querySql, aParam);
				// A field that appears with several distinct messages keeps only the first one
				// read; the duplicate Add throws and is ignored.
				while (dr.Read())
				{
					try
					{
						dict.Add(dr["formfield"].ToString(), dr["message"].ToString());
					}
					catch (Exception)
					{
					}
				}
				dr.Close();
			}
			catch (Exception)
			{
				
			}
		}
		
		/// <summary>
		/// Gibt eine Validierungsfehlermeldung je nach Musterbrief/Sprache zurück
		/// </summary>
		/// <param name="key">Schlüssel des gesuchten validierungsfehlermeldung (das zu prüfende Feld aus der Struktur)</param>
		/// <param name="defaultMessage">Wird verwendet, wenn keine Beschreibung vorhanden ist oder ein Fehler auftritt</param>
		/// <returns>Fehlermeldung aus entweder der Datenbank Label oder defaultMessage</returns>
		public string GetString(string key, string defaultMessage)
		{
			if (dict.ContainsKey(key)) return dict[key];
			else return defaultMessage;
		}

		/// <summary>
		/// Validierungsklasse, mit welcher die Sprachlabel für Fehlermeldungen von Formularvalidierungen
		/// geladen und bereitgestellt werden.
		/// Die Validierungsmeldungen werden aus der Datenbank geladen.
		/// </summary>
		/// <param name="formId"></param>
		/// <param name="langId"></param>
		public ValidationLabelling(int formId, int langId)
		{
			this._formId = formId;
			this._langId = langId;
			
			//Das Dictionary wird nur einmal beim Initialisieren der Seite entsprechend langId und formId geladen
			if (dict==null) this.loadDictionary();
		}
	}
}
