/*
 * Parses nullable integers, builds SQL WHERE fragments from semicolon-separated filter
 * expressions, and fills text templates with contact data. ReplaceContact is the main path. It
 * replaces bracketed placeholders with Contact fields and reads per-language title and salutation
 * rows through SqlHelper on DB.Connection. It then resolves supplement texts through GetTextValue,
 * builds URLs, and passes the result to RemoveEmptyPlaceHolder to drop conditional blocks left
 * empty. SplitStringWhere picks terms with SplitString by 1-based position and formats numbers
 * with ToSqlNumber. Two more helpers read and write a contact's checked category topics.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;
using Microsoft.ApplicationBlocks.Data;

namespace Renmenex.Contact
{
	/// <summary>
	/// The very valuable Utility class.
	/// </summary>
	public class Utility
	{
		/// <summary>Converts the string to int32 or the default value.</summary>
		/// <param name="value">The string.</param>
		/// <param name="defaultValue">The default value.</param>
		/// <returns>The converted string or the default value.</returns>
		public static int? ToInt32(string value, int? defaultValue)
		{
			// The default is returned unchanged for null, empty or unparsable text: ("abc", 5)
			// gives 5, ("42", 5) gives 42.
			int? result = defaultValue;
			if (!string.IsNullOrEmpty(value))
			{
				int temp;
				bool success = int.TryParse(value, out temp);
				if (success)
					result = temp;
			}
			return result;
		}

		/// <summary>
		/// Build SQLSelect.
		/// </summary>
		/// <param name="Field">Fieldname.</param>
		/// <param name="Expression">Select Expression.</param>
		/// <param name="DataType">Data Type.</param>
		/// <returns></returns>
		public string SplitStringWhere(string Field, string Expression, int DataType)
		{
			// Each ';'-separated term of Expression becomes one condition on Field, and the
			// conditions are joined with OR. Example: Field "zip", Expression "1000-1999;3000",
			// DataType 3 gives "  (zip BETWEEN 1000 AND 1999) OR zip = 3000". The third pass reads
			// an empty term and ends the loop.
			string SQL = "";
			string Between;
			int i = 1;
			// Seeded with a non-empty value so that the loop body runs at least once.
			string SQLExpression = "1";
			while (SQLExpression != "")
			{
				// The loop stops at the first empty term, so in "a;;b" only "a" is used. An empty
				// Expression yields an empty result.
				Between = SplitString(Expression, ";", i);
				SQLExpression = "";
				if (Expression != "")
				{
					SQLExpression = Between;
				}
				if (SQLExpression != "")
				{
					int Pos;
					string Op = "OR";
					// The first condition gets no operator, so the fragment never starts with OR.
					if (i == 1)
					{
						Op = "";
					}
					// Any '-' marks a range, and only the first two '-'-separated pieces are used:
					// "1-2-3" becomes BETWEEN 1 AND 2. A term such as "-5" therefore has an empty
					// lower bound.
					Pos = Between.IndexOf("-", 0);
					// DataType 3 selects numeric output; every other value produces N-quoted
					// string literals.
					if (DataType == 3)
					{
						// Number
						if (Pos != -1)
						{
							// Both bounds go through ToSqlNumber, which throws FormatException on
							// non-numeric text, so one bad term aborts the whole build.
							SQL =
								SQL + " " + Op + " (" + Field + " BETWEEN " + ToSqlNumber(SplitString(Between, "-", 1)) + " AND " +
								ToSqlNumber(SplitString(Between, "-", 2)) + ")";
						}
						else
						{
							SQL = SQL + " " + Op + " " + Field + " = " + ToSqlNumber(Between);
						}
					}
					else
					{
						if (Pos != -1)
						{
							// String bounds are written as N'' Unicode literals with embedded
							// single quotes doubled.
							SQL =
								SQL + " " + Op + " (" + Field + " BETWEEN N'" + SplitString(Between, "-", 1).Replace("'", "''") + "' AND N'" +
								SplitString(Between, "-", 2).Replace("'", "''") + "')";
						}
						else
						{
							if (DataType == 2)
							{
								// DataType 2 is a prefix match: '*' becomes '%' and a trailing '%'
								// is always added, so "Sm*th" gives LIKE N'Sm%th%'.
								SQL = SQL + " " + Op + " (" + Field + " LIKE N'" + Between.Replace("*", "%").Replace("'", "''") + "%')";
							}
							else
							{
								// Any DataType other than 2 or 3 compares for exact equality.
								SQL = SQL + " " + Op + " (" + Field + " = N'" + Between.Replace("'", "''") + "')";
							}
						}
					}
				}
				// Moves to the next 1-based term position for SplitString.
				i = i + 1;
			}
			return SQL;
		}

		/// <summary>
		/// Formats a numeric filter value as an SQL number literal.
		/// </summary>
		/// <param name="value">The numeric value as text.</param>
		/// <returns>The number in invariant notation.</returns>
		private static string ToSqlNumber(string value)
		{
			decimal number;
			// NumberStyles.Number with the invariant culture accepts a sign, ',' thousands
			// separators and '.' as the decimal point.
			if (!decimal.TryParse(value, NumberStyles.Number, CultureInfo.InvariantCulture, out number))
				throw new FormatException("The filter value '" + value + "' is not a number.");
			// The number is re-formatted invariantly so the SQL literal always uses '.', e.g.
			// "1,234.50" becomes "1234.50".
			return number.ToString(CultureInfo.InvariantCulture);
		}

		/// <summary>
		/// Splits a Sting by Delimiter.
		/// </summary>
		/// <param name="CharacterExpression">Sourcestring.</param>
		/// <param name="Delimiter">Delimiter Sign.</param>
		/// <param name="Position">Position.</param>
		/// <returns>A Sting.</returns>
		public string SplitString(string CharacterExpression, string Delimiter, int Position)
		{
			string Splitter = "";
			string[] DellArray = null;
			int i = 1;

			// Convert.ToChar requires Delimiter to be exactly one character. A null
			// CharacterExpression throws here.
			DellArray = CharacterExpression.Split(Convert.ToChar(Delimiter));

			// Position is 1-based: ("a;b;c", ";", 2) gives "b". A position of 0, a negative
			// position or one past the last piece gives "".
			foreach (string s in DellArray)
			{
				if (i == Position)
					Splitter = s;
				i++;
			}
			return Splitter;
		}

		/// <summary>
		/// Tries to parse a int value and returns a new nullable int or null for an empty nullable int.
		/// </summary>
		/// <param name="valueToParse">The value to parse.</param>
		/// <returns>The new converted value or null.</returns>
		public static int? ParseNullableInt(string valueToParse)
		{
			int parsedInt;
			// int.TryParse returns false for null, so null and unparsable text both give null.
			// Surrounding whitespace is accepted, so " 12 " gives 12.
			if (int.TryParse(valueToParse, out parsedInt))
			{
				return parsedInt;
			}
			return null;
		}

		/// <summary>
		/// Parses a object to int and returns a nullable int value.
		/// </summary>
		/// <param name="objToParse">The object to parse.</param>
		/// <returns>The converted nullable int value.</returns>
		public static int? ParseNullableInt(object objToParse)
		{
			if (objToParse != null)
			{
				int parsedInt;
				// Goes through ToString, so a boxed 7 gives 7 but a boxed 7.5 gives null.
				// DBNull.Value turns into "" and gives null.
				if (int.TryParse(objToParse.ToString(), out parsedInt))
				{
					return parsedInt;
				}
			}
			return null;
		}

		/// <summary>
		/// Replace Contact Place holders into Value.
		/// </summary>
		/// <param name="contactId">Contact's database identity.</param>
		/// <param name="Value">Value that holds the placeholders.</param>
		/// <param name="URL">Base URL of this site.</param>
		/// <param name="NLFormID">The id of the form that should be used for the network letter specific URLs.</param>
		/// <returns>A value that has the placeholders replaced.</returns>
		public static string ReplaceContact(int contactId, string Value, string URL, string NLFormID)
		{
			// Builds a Contact from the id's text and uses the Contact overload for all
			// replacements.
			return ReplaceContact(new Contact(contactId.ToString()), Value, URL, NLFormID);
		}

		/// <summary>
		/// Replace Contact Place holders into Value.
		/// </summary>
		/// <param name="contact">Contact.</param>
		/// <param name="Value">Value that holds the placeholders.</param>
		/// <param name="URL">Base URL off this site.</param>
		/// <param name="NLFormID">The id of the form that should be used for the network letter specific URLs.</param>
		/// <returns>A value that has the placeholders replaced.</returns>
		public static string ReplaceContact(Contact contact, string Value, string URL, string NLFormID)
		{
			// Replacements run in this order with case-sensitive matching. Text inserted by an
			// earlier step is also searched by later steps.
			Value = Value.Replace("[ContactID]", contact.ContactID);
			Value = Value.Replace("[Salutation]", contact.Salutation);
			Value = Value.Replace("[SalutationText]", contact.SalutationText);
			Value = Value.Replace("[SurName]", contact.SurName);
			// [LastName] is an alias that takes the same SurName value.
			Value = Value.Replace("[LastName]", contact.SurName);
			Value = Value.Replace("[FirstName]", contact.FirstName);
			Value = Value.Replace("[Address]", contact.Address1).Replace("[Address_1]", contact.Address1).Replace("[Adresse1]", contact.Address1);
			Value = Value.Replace("[Address_2]", contact.Address2).Replace("[Adresse2]", contact.Address2);
			Value = Value.Replace("[Zip]", contact.PostalCode).Replace("[Postalcode]", contact.PostalCode).Replace("[PLZ]", contact.PostalCode);
			Value = Value.Replace("[City]", contact.City).Replace("[Ort]", contact.City);
			Value = Value.Replace("[Email]", contact.Email);
			Value = Value.Replace("[Comment]", contact.Comment);
			Value = Value.Replace("[Code]", contact.Code);
			Value = Value.Replace("[Password]", contact.Password);
			Value = Value.Replace("[ContactHash]", contact.GetContactHash());
			Value = Value.Replace("[ContactHashDate]", contact.GetContactHashDate());
			Value = Value.Replace("[Country]", contact.Country).Replace("[Land]", contact.Country);

			// A personal greeting is built only for a non-blank surname with SalutationID "1" or
			// "2". Every other contact gets the generic salutation text of its language. This same
			// test is repeated for the per-language particulars further down.
			if (contact.SurName.Trim() != "" && (contact.SalutationID == "1" || contact.SalutationID == "2"))
			{
				// Ausgabe Begrüssung vor Vorname & Nachname
				string Particulars = "";

				#region Begruessung (particulars & particulars2)

				// Empty parts are skipped without extra spaces: SalutationText "Dear", Title "Dr."
				// and SurName "Smith" give "Dear Dr. Smith", and an empty title gives "Dear
				// Smith".
				if (!contact.SalutationText.Trim().Equals(""))
					Particulars = contact.SalutationText.Trim() + " ";
				if (!contact.Title.Trim().Equals(""))
					Particulars = Particulars + contact.Title.Trim() + " ";
				Particulars += contact.SurName.Trim();
                
				Value = Value.Replace("[Particulars]", Particulars);
                // With the familiar flag unset, [ParticularsFamiliarSalutation] receives the
                // formal greeting here. This must happen before the replacement below, which would
                // otherwise blank it.
                if( !(contact.FamiliarSalutation.HasValue && contact.FamiliarSalutation.Value )){
                    Value = Value.Replace("[ParticularsFamiliarSalutation]", Particulars);
                }
                

				// The same variable is reused for [Particulars2]: the long salutation text,
				// followed by a space and the surname when SalutationLongName is set.
				Particulars = "";
				if (!contact.SalutationLongText.Trim().Equals(""))
					Particulars = contact.SalutationLongText.Trim();
				if (contact.SalutationLongName)
					Particulars = Particulars + " " + contact.SurName.Trim();
				Value = Value.Replace("[Particulars2]", Particulars);
				#endregion Begruessung (particulars & particulars2)
			}
			else
			{
				#region Begruessung2 (particulars)
				// Reads the first salutation_text with salutation_id 0 in the contact's language.
				// In this branch only [Particulars] is filled.
				List<SqlParameter> parameters = new List<SqlParameter>();
				parameters.Add(new SqlParameter("@lang_id", contact.LanguageID));
				string sqlCommand = "SELECT TOP 1 salutation_text FROM NL_SALUTATION WHERE (fk_language_id = @lang_id) AND (salutation_id = 0)";
				string partTxt = SqlHelper.ExecuteScalar(DB.Connection, System.Data.CommandType.Text, sqlCommand, parameters.ToArray()).ToString();
				Value = Value.Replace("[Particulars]", partTxt);

				#endregion Begruessung2 (particulars)
			}
			// With the familiar flag set, the placeholder becomes FamiliarSalutationText, a space
			// and FirstName, e.g. "Hi Anna". Otherwise any remaining occurrence is removed.
			if(contact.FamiliarSalutation.HasValue && contact.FamiliarSalutation.Value){
				Value = Value.Replace("[ParticularsFamiliarSalutation]", string.Format("{0} {1}", contact.FamiliarSalutationText, contact.FirstName));
			} else {
				Value = Value.Replace("[ParticularsFamiliarSalutation]", "");
			}
			// Exceptions from these lookups are caught, so the supplement and URL replacements
			// below still run. Placeholders not reached before the exception stay unreplaced.
			try
			{
				#region Titel, Anrede, Anredelang und Particulars in den verschiedenen Sprachen

				#region Titel
				// Finds the title_id of the first row whose title equals the contact's title, then
				// reads every language row with that id in ascending fk_language_id order.
				List<SqlParameter> parameters = new List<SqlParameter>();
				parameters.Add(new SqlParameter("@title", contact.Title));

				string sqlCommand = @"SELECT title_id, title, status, fk_language_id
                            FROM NL_TITLE
                            WHERE (title_id = (SELECT TOP (1) title_id
                                               FROM NL_TITLE AS NL_TITLE_TEMP
                                               WHERE (title = @title))) ORDER BY fk_language_id ASC";
				SqlDataReader dr = SqlHelper.ExecuteReader(DB.Connection, CommandType.Text, sqlCommand, parameters.ToArray());

				int I = 0;
				// Four slots, filled in row order. Slots 0 to 3 feed the DE, FR, IT and EN
				// placeholders below. Missing rows leave "" in their slots, and rows beyond four
				// are dropped by the break.
				string[] Title = { "", "", "", "" };

				while (dr.Read())
				{
					if (Title.Length <= I)
						break;
					// Ordinal 1 is the title column in this select list. A NULL title leaves the
					// slot empty but still consumes it.
					if (!dr.IsDBNull(1)) Title[I] = dr["title"].ToString();
					I++;
				}
				dr.Close();
				#endregion Titel

				#region Anrede
				// The list is cleared so that only the new salutation parameter is passed to the
				// next command.
				parameters.Clear();
				parameters.Add(new SqlParameter("@ContactSalutation", contact.Salutation));

				sqlCommand = @"SELECT salutation_id, salutation, fk_language_id, fk_sex_id, status, salutation_text, salutationX
                    FROM NL_SALUTATION
                    WHERE (salutation_id = (SELECT TOP (1) salutation_id
                                            FROM NL_SALUTATION AS NL_SALUTATION_TEMP
                                            WHERE (salutation = @ContactSalutation))) ORDER BY fk_language_id";
				dr = SqlHelper.ExecuteReader(DB.Connection, CommandType.Text, sqlCommand, parameters.ToArray());

				I = 0;
				string[] Salutation = { "", "", "", "" };
				string[] SalutationText = { "", "", "", "" };

				while (dr.Read())
				{
					if (Salutation.Length <= I)
						break;
					// Ordinals 1 and 5 are the salutation and salutation_text columns of this
					// select.
					if (!dr.IsDBNull(1)) Salutation[I] = dr["salutation"].ToString();
					if (!dr.IsDBNull(5)) SalutationText[I] = dr["salutation_text"].ToString();
					I++;
				}
				dr.Close();
				#endregion Anrede

				#region Anredelang
				parameters.Clear();
				// Same pattern again for the long salutation, keyed on the contact's
				// SalutationLong value.
				parameters.Add(new SqlParameter("@ContactSalutationLong", contact.SalutationLong));

				sqlCommand = @"SELECT [salutationLong_id], [salutationLong], [salutationLongName], [fk_language_id], [fk_sex_id], [status], [salutationLong_text], [salutationLongX]
                        FROM [NL_SALUTATIONLONG]
                        WHERE (salutationLong_id = (SELECT TOP (1) salutationLong_id
                                                    FROM NL_SALUTATIONLONG AS NL_SALUTATIONLONG_TEMP
                                                    WHERE (salutationLong = @ContactSalutationLong))) ORDER BY fk_language_id";
				dr = SqlHelper.ExecuteReader(DB.Connection, CommandType.Text, sqlCommand, parameters.ToArray());

				I = 0;
				string[] SalutationLong = { "", "", "", "" };
				string[] SalutationLongText = { "", "", "", "" };

				while (dr.Read())
				{
					if (SalutationLong.Length <= I)
						break;
					if (!dr.IsDBNull(1)) SalutationLong[I] = dr["salutationLong"].ToString();
					if (!dr.IsDBNull(5)) SalutationLongText[I] = dr["salutationLong_text"].ToString();
					I++;
				}
				dr.Close();

				#endregion Anredelang

				// Slot index maps to the language suffix: 0 is DE, 1 is FR, 2 is IT and 3 is EN.
				Value = Value.Replace("[TitleDE]", Title[0]);
				Value = Value.Replace("[TitleFR]", Title[1]);
				Value = Value.Replace("[TitleIT]", Title[2]);
				Value = Value.Replace("[TitleEN]", Title[3]);
				Value = Value.Replace("[SalutationDE]", Salutation[0]);
				Value = Value.Replace("[SalutationFR]", Salutation[1]);
				Value = Value.Replace("[SalutationIT]", Salutation[2]);
				Value = Value.Replace("[SalutationEN]", Salutation[3]);
				Value = Value.Replace("[SalutationTextDE]", SalutationText[0]);
				Value = Value.Replace("[SalutationTextFR]", SalutationText[1]);
				Value = Value.Replace("[SalutationTextIT]", SalutationText[2]);
				Value = Value.Replace("[SalutationTextEN]", SalutationText[3]);
				Value = Value.Replace("[SalutationLongDE]", SalutationLong[0]);
				Value = Value.Replace("[SalutationLongFR]", SalutationLong[1]);
				Value = Value.Replace("[SalutationLongIT]", SalutationLong[2]);
				Value = Value.Replace("[SalutationLongEN]", SalutationLong[3]);
				Value = Value.Replace("[SalutationLongTextDE]", SalutationLongText[0]);
				Value = Value.Replace("[SalutationLongTextFR]", SalutationLongText[1]);
				Value = Value.Replace("[SalutationLongTextIT]", SalutationLongText[2]);
				Value = Value.Replace("[SalutationLongTextEN]", SalutationLongText[3]);

				// Parts are joined with single spaces without skipping empty ones. SalutationText
				// "Dear", an empty title and SurName "Smith" give "Dear  Smith" with two spaces.
				if (contact.SurName.Trim() != "" && (contact.SalutationID == "1" || contact.SalutationID == "2"))
				{
					// Ausgabe Begrüssung vor Vorname & Nachname

					#region Begruessung (particulars & particulars2)

					Value = Value.Replace("[ParticularsDE]", SalutationText[0] + " " + Title[0] + " " + contact.SurName);
					Value = Value.Replace("[ParticularsFR]", SalutationText[1] + " " + Title[1] + " " + contact.SurName);
					Value = Value.Replace("[ParticularsIT]", SalutationText[2] + " " + Title[2] + " " + contact.SurName);
					Value = Value.Replace("[ParticularsEN]", SalutationText[3] + " " + Title[3] + " " + contact.SurName);

					// SalutationLongName decides whether the surname follows each language's long
					// salutation text.
					if (contact.SalutationLongName)
					{
						Value = Value.Replace("[Particulars2DE]", SalutationLongText[0] + " " + contact.SurName);
						Value = Value.Replace("[Particulars2FR]", SalutationLongText[1] + " " + contact.SurName);
						Value = Value.Replace("[Particulars2IT]", SalutationLongText[2] + " " + contact.SurName);
						Value = Value.Replace("[Particulars2EN]", SalutationLongText[3] + " " + contact.SurName);
					}
					else
					{
						Value = Value.Replace("[Particulars2DE]", SalutationLongText[0]);
						Value = Value.Replace("[Particulars2FR]", SalutationLongText[1]);
						Value = Value.Replace("[Particulars2IT]", SalutationLongText[2]);
						Value = Value.Replace("[Particulars2EN]", SalutationLongText[3]);
					}
					#endregion Begruessung (particulars & particulars2)
				}
				else
				{
					// For the generic greeting, all per-language particulars are blanked.
					Value = Value.Replace("[ParticularsDE]", "");
					Value = Value.Replace("[ParticularsFR]", "");
					Value = Value.Replace("[ParticularsIT]", "");
					Value = Value.Replace("[ParticularsEN]", "");
					Value = Value.Replace("[Particulars2DE]", "");
					Value = Value.Replace("[Particulars2FR]", "");
					Value = Value.Replace("[Particulars2IT]", "");
					Value = Value.Replace("[Particulars2EN]", "");
				}
				#endregion Titel, Anrede, Anredelang und Particulars in den verschiedenen Sprachen
			}
			catch (Exception)
			{
			}

			#region Supplements

			// Free-text supplements are inserted as stored. The four ID placeholders are resolved
			// to texts in the contact's language.
			Value = Value.Replace("[Supplement1]", contact.Supplement1);
			Value = Value.Replace("[Supplement2]", contact.Supplement2);
			Value = Value.Replace("[Supplement3]", contact.Supplement3);
			Value = Value.Replace("[Supplement4]", contact.Supplement4);
			Value = Value.Replace("[Supplement5]", contact.Supplement5);
			// GetTextValue returns "" when no active row matches, so an unknown id removes the
			// placeholder.
			Value = Value.Replace("[Supplement1ID]", GetTextValue(contact.Supplement1ID, "NL_SUPPLEMENT1", "supplement", "supplement_id", contact.LanguageID));
			Value = Value.Replace("[Supplement2ID]", GetTextValue(contact.Supplement2ID, "NL_SUPPLEMENT2", "supplement", "supplement_id", contact.LanguageID));
			Value = Value.Replace("[Supplement3ID]", GetTextValue(contact.Supplement3ID, "NL_SUPPLEMENT3", "supplement", "supplement_id", contact.LanguageID));
			Value = Value.Replace("[Supplement4ID]", GetTextValue(contact.Supplement4ID, "NL_SUPPLEMENT4", "supplement", "supplement_id", contact.LanguageID));
			#endregion Supplements

            #region Elternbeziehung
            Value = Value.Replace("[ParentRelation]", contact.getParentRelation(contact.ContactID));
            #endregion

			#region We got a lot of URLs here...

			// URL is prepended unchanged, so it must already end with its path separator. Code and
			// ContactID are appended as query values.
			Value = Value.Replace("[ProfilURL]", URL + "ua.aspx?co=" + contact.Code + "&ci=" + contact.ContactID);
			Value = Value.Replace("[UnsubscribeURL]", URL + "uu.aspx?co=" + contact.Code + "&ci=" + contact.ContactID);
			Value = Value.Replace("[DoubleOptInURL]", URL + "doi.aspx?co=" + contact.Code + "&ci=" + contact.ContactID + "&fi=" + NLFormID);

            // URLs for content managing settings

			Value = Value.Replace("[NLProfilURL]", URL + "nlpro.aspx?co=" + contact.Code + "&ci=" + contact.ContactID + "&fi=" + NLFormID);
            // Each URL/Link pair receives the same address. The Unsubscribe and Categories
            // variants differ from the profile address only by the added p value.
            Value = Value.Replace("[NLProfilLink]", URL + "nlpro.aspx?co=" + contact.Code + "&ci=" + contact.ContactID + "&fi=" + NLFormID);

            Value = Value.Replace("[NLUnsubscribeURL]", URL + "nlpro.aspx?co=" + contact.Code + "&ci=" + contact.ContactID + "&fi=" + NLFormID + "&p=3");
            Value = Value.Replace("[NLUnsubscribeLink]", URL + "nlpro.aspx?co=" + contact.Code + "&ci=" + contact.ContactID + "&fi=" + NLFormID + "&p=3");

			Value = Value.Replace("[NLCategoriesURL]", URL + "nlpro.aspx?co=" + contact.Code + "&ci=" + contact.ContactID + "&fi=" + NLFormID + "&p=2");
            Value = Value.Replace("[NLCategoriesLink]", URL + "nlpro.aspx?co=" + contact.Code + "&ci=" + contact.ContactID + "&fi=" + NLFormID + "&p=2");

			Value = Value.Replace("[NLDoubleOptInURL]", URL + "nldoi.aspx?co=" + contact.Code + "&ci=" + contact.ContactID + "&fi=" + NLFormID);
            Value = Value.Replace("[NLDoubleOptInLink]", URL + "nldoi.aspx?co=" + contact.Code + "&ci=" + contact.ContactID + "&fi=" + NLFormID);

			// These links keep a literal [CourseID] placeholder, which this method does not fill.
			// The p value joins a leading number, the contact id, the code and that placeholder
			// with '-'.
			Value = Value.Replace("[CourseAddressURL]", URL + "cs.aspx?p=1-" + contact.ContactID + "-" + contact.Code + "-[CourseID]");
			Value = Value.Replace("[CourseAbsenceURL]", URL + "cs.aspx?p=2-" + contact.ContactID + "-" + contact.Code + "-[CourseID]");
			Value = Value.Replace("[CourseSettingsURL]", URL + "cs.aspx?p=3-" + contact.ContactID + "-" + contact.Code + "-[CourseID]");

			#endregion We got a lot of URLs here...

			// Runs after all replacements, so that conditional blocks whose fields came out empty
			// are detected.
			return RemoveEmptyPlaceHolder(Value);
		}

		/// <summary>
		/// Gets a target language value from database, crieria, code id, alternativ value, language id.
		/// </summary>
		/// <param name="Criteria">Current language name.</param>
		/// <param name="Table">Table.</param>
		/// <param name="Col">Column.</param>
		/// <param name="CheckCol">CheckCol.</param>
		/// <param name="Lang">Parameter of text value.</param>
		/// <returns>Value.</returns>
		public static string GetTextValue(string Criteria, string Table, string Col, string CheckCol, string Lang)
		{
			// Returns the first matching row's column text, or "" when no row has status 1 and the
			// requested language. A NULL column value also becomes "".
			string value = "";
			SqlParameter[] CParam = new SqlParameter[2];
			CParam[0] = new SqlParameter("@Criteria", Criteria);
			CParam[1] = new SqlParameter("@Language", Lang);
			// Table and column names are placed into the statement text as given, so callers pass
			// fixed identifiers, as ReplaceContact does. Criteria and Lang are bound as
			// parameters.
			string sql = "SELECT " + Col + " FROM " + Table + " WHERE (" + CheckCol + " = @Criteria) AND (status = 1) AND fk_language_id = @Language";
			SqlDataReader dr = SqlHelper.ExecuteReader(DB.Connection, CommandType.Text, sql, CParam);

			if (dr.Read())
			{
				value = dr[Col].ToString();
			}

			dr.Close();
			return value;
		}

		/// <summary>
		/// Returns the Category Topics Ids by a specific contact.
		/// </summary>
		/// <param name="contactId">The contact Id.</param>
		/// <returns>List of int.</returns>
		public static List<int> GetCategoriesTopicsIdByContact(string contactId)
		{
			// A non-numeric contactId returns an empty list without querying.
			List<int> idCategoriesTopicsList = new List<int>();
			int contactIdInt = 0;
			if (int.TryParse(contactId, out contactIdInt))
			{
				// The id is formatted into the query only after int parsing, so only an integer is
				// placed there. DISTINCT removes duplicate topics.
				const string SQL = "SELECT DISTINCT ISNULL(fk_categories_topics_id, 0) categories_topics_id FROM NL_CONTACT_CATEGORIES_TOPICS WHERE fk_contact_id = {0} AND checked = 1";
				string query = string.Format(SQL, contactIdInt);

				using (var dr = SqlHelper.ExecuteReader(DB.Connection, CommandType.Text, query))
				{
					while (dr.Read())
					{
						var topicId = dr.GetInt32(dr.GetOrdinal("categories_topics_id"));
						// ISNULL maps missing topic ids to 0, and this filter drops them, along
						// with any non-positive ids.
						if (topicId > 0) idCategoriesTopicsList.Add(topicId);
					}
					dr.Close();
				}
			}

			return idCategoriesTopicsList;
		}

		/// <summary>
		/// Saves all contact involved category topics to db.
		/// </summary>
		/// <param name="contactId">The contact Id.</param>
		/// <param name="categoryTopicIds">The list of category topic ids.</param>
		/// <param name="isChecked">Flag if checked.</param>
		/// <param name="formId">Db part. The FK for the form id.</param>
		/// <param name="objId">"DB part. Object id.</param>
		public static void SaveContactCategoryTopics(int contactId, List<int> categoryTopicIds, bool isChecked, int formId, int objId)
		{
			// Nothing is written for a non-positive contact id or a null or empty id list.
			if (contactId > 0 && categoryTopicIds != null && categoryTopicIds.Any())
			{
				// The ids go to the stored procedure as one comma-separated parameter: [3, 7, 12]
				// becomes "3,7,12".
				string categoryTopicIdsTo = string.Join(",", categoryTopicIds.Select(id => id.ToString()).ToArray());
				// A non-positive objId is sent as DBNull, while formId is always passed through
				// unchanged.
				var parameters = new[]
					{
						new SqlParameter("@CategoryTopicIds", categoryTopicIdsTo), new SqlParameter("@ContactId", contactId),
						new SqlParameter("@Checked", isChecked), new SqlParameter("@FormId", formId),
						new SqlParameter("@ObjId", (objId > 0) ? objId : (object) DBNull.Value)
					};

				SqlHelper.ExecuteNonQuery(DB.Connection, CommandType.StoredProcedure, "udsp_CONT_SaveContactCategoryTopics", parameters);
			}
		}

		/// <summary>Removes the empty place holder, when there is a conditional place holder [BeginCheck]...[CheckEmpty][EndCheckEmpty]...[EndCheck].</summary>
		/// <param name="value">The value.</param>
		/// <returns>The converted value.</returns>
		public static string RemoveEmptyPlaceHolder(string value)
		{
			// Matches each [BeginCheck]...[EndCheck] block up to its first [EndCheck], so blocks
			// do not nest. The match ignores case and spans line breaks.
			var regex = new Regex(@"\[BeginCheck\](?:(?!\[EndCheck\]).)*\[EndCheck\]", RegexOptions.IgnoreCase | RegexOptions.Singleline);
			if (regex.IsMatch(value))
			{
				foreach (Match match in regex.Matches(value))
				{
					// A block is dropped when its check area holds only whitespace.
					// "[BeginCheck]Tel: [CheckEmpty] [EndCheckEmpty][EndCheck]" is removed
					// entirely, while the same block with "123" inside becomes "Tel: 123".
					var regex2 = new Regex(@"\[CheckEmpty\]\s*\[EndCheckEmpty\]", RegexOptions.IgnoreCase | RegexOptions.Singleline);
					if (regex2.IsMatch(match.Groups[0].Value))
					{
						// String.Replace removes every identical copy of the matched block, not
						// only this match.
						value = value.Replace(match.Groups[0].Value, string.Empty);
					}
				}
			}
			// Strips the markers that remain around kept blocks, and any unpaired markers, in any
			// letter case.
			value = Regex.Replace(value, @"\[BeginCheck\]|\[CheckEmpty\]|\[EndCheckEmpty\]|\[EndCheck\]", string.Empty, RegexOptions.IgnoreCase);
			return value;
		}
	}
}
