/*
 * Turns CRLF-separated "Label: value" text into either HTML table rows or tab-aligned plain text.
 * Both optimizers can HTML-decode the input first, then split it on "\r\n". When removeEmptys is
 * set, both drop lines whose final colon is followed only by whitespace. OptimizeText can pass
 * long lines to WordWrap. WordWrap uses BreakLine to cut at the last whitespace within the width,
 * or to cut hard when there is none.
 */
using System;
using System.Web;
using System.Text;
using System.Text.RegularExpressions;

namespace Renmenex.Utility
{
	public class CUMailer
	{
		/// <summary>
		/// Builds HTML rows from "Label: value" lines, then applies string replacements that close
		/// open tables and turn markers into tags or inline styles.
		/// </summary>
		public static string OptimizeHtml(string str, bool removeEmptys, bool useTabs, bool entitiesDecode)
		{
			StringBuilder optimized = new StringBuilder();
			if(entitiesDecode)
				str = System.Web.HttpUtility.HtmlDecode(str);
			string[] Lines = Regex.Split(str, "\r\n");
			Regex labelRegex = new Regex(":\\s+$");
			Regex clearlabelRegex = new Regex("^.+:");
			for(int i = 0; i < Lines.Length; i++)
			{
				// A blanked line is never appended, so for example "Phone: " disappears from the
				// output entirely.
				if(removeEmptys && labelRegex.IsMatch(Lines[i])) //Замечать пустые строки
					Lines[i] = "";
				else
				{
					string[] splitted = Lines[i].Split(":".ToCharArray()); //Разделить строки
					if(clearlabelRegex.IsMatch(Lines[i])) //Если найден разделитель
					{
						// Only lines with exactly one colon become rows, so "Time: 10:30" splits
						// into three parts and takes the else branch. The value is tested after
						// stripping tags.
						if(splitted.Length == 2 && !String.IsNullOrEmpty(splitted[0].Trim()) && !String.IsNullOrEmpty(Regex.Replace(splitted[1], "<.*?>","")))
						{
							string name = splitted[0].Trim() + ":";
							string val = splitted[1].Trim();
							// The name includes its colon, so "Date of delivery:" (17 characters)
							// gets its own spanning row, with the value on the next row.
							if(name.Length > 16)
								Lines[i] = String.Format("<tr><td colspan='2'>{0}</td></tr><tr><td class='label'>&nbsp;</td><td>{1}</td></tr>", name, val);
							else
								Lines[i] = String.Format("<tr><td class='label'>{0}</td><td>{1}</td></tr>", name, val);
							optimized.AppendLine(Lines[i]);
						}
						else
						{
							// A colon is guaranteed here, so splitted[1] exists. The line is kept
							// unless that part is empty or only commas and dots. It is appended
							// without a line break, so it runs into the next output line.
							if(!String.IsNullOrEmpty(splitted[1].Trim().Trim(",.".ToCharArray())))
								optimized.Append(Lines[i]);
						}
					}
					else
					{
						// Lines with no colon after the first character land here. Those starting
						// with ":" are dropped, and empty lines are kept.
						if(!Lines[i].StartsWith(":"))
							optimized.AppendLine(Lines[i]);
					}
				}
			}
			str = optimized.ToString().Trim();
			
			//Закрыть незакрытые таблицы
			str = str.Replace("</tr>\r\n<table>", "</tr></table>\r\n<table>");


			// A row followed directly by a paragraph gets its table closed first.
			str = str.Replace("</tr>\r\n<p>", "</tr></table>\r\n<p>");

			//Заменить классы на теги стилей
			str = str.Replace("<td class='label'>", "<td style='width:150px;'>");

			str = str.Replace("[bold]", "<strong>").Replace("[/bold]", "</strong>");
			str = str.Replace("[linebreak]", "<br />");
			// The URL-encoded newline "%0A" becomes a line break, just like the [linebreak]
			// marker.
			str = str.Replace("%0A", "<br />");
			return str;		
		}

		/// <summary>
		/// Pads "Label: value" lines with tabs so the values line up, and wraps lines longer than
		/// wrapAt.
		/// </summary>
		public static string OptimizeText(string str, bool removeEmptys, bool useTabs, bool entitiesDecode, int wrapAt)
		{
			StringBuilder optimized = new StringBuilder();
			if(entitiesDecode)
				str = System.Web.HttpUtility.HtmlDecode(str);
			string[] Lines = Regex.Split(str, "\r\n");
			Regex labelRegex = new Regex(":\\s+$");
			Regex clearlabelRegex = new Regex("^.+:");
			for(int i = 0; i < Lines.Length; i++)
			{
				if(removeEmptys && labelRegex.IsMatch(Lines[i])) //Замечать пустые строки
					Lines[i] = "";
				else
				{
					if(useTabs && clearlabelRegex.IsMatch(Lines[i])) //Если найден разделитель
					{
						// Empty parts are discarded, so "Name:" yields one part and stays
						// unchanged, and "Time: 10:30" yields three parts and also stays
						// unchanged.
						string[] splitted = Lines[i].Split(":".ToCharArray(), StringSplitOptions.RemoveEmptyEntries); //Разделить строки
						if(splitted.Length == 2)
						{
							string name = splitted[0].Trim() + ":";
							string val = splitted[1].Trim();
							// Rounds up (16 - length) / 4. For "Name:" (5): 11/4 = 2, remainder 3,
							// so 3 tabs. For length 8: 2 + 1 = 3, and for 12: 1 + 1 = 2. Names of
							// 16 or more characters get none, because -1/4 and -1%4 both give 0 or
							// less.
							int repeatCount = (16 - name.Length)/4 + ((16 - name.Length)%4 > 0 ? 1 : 0);
							if(name.Length == 8 || name.Length == 12) // 2 табуляции для 8-ми и 12 символов (E-Mail/GSM-No.)
								repeatCount ++;
							for(int t = 0; t < repeatCount; t++)
							{
								name += "\t";
							}
							
							Lines[i] = String.Format("{0}{1}", name, val);
						}
					}
					// The leading CRLF starts the wrapped block on a fresh line. WordWrap's
					// trailing newline plus AppendLine leaves an empty line after it.
					if(wrapAt > 0 && Lines[i].Length > wrapAt)
					{
						Lines[i] = "\r\n" + WordWrap(Lines[i], wrapAt);
					}
					optimized.AppendLine(Lines[i]);
				}
			}
			str = optimized.ToString().Trim();
			return str;
		}

		/// <summary>
		/// Wraps each Environment.NewLine-separated line separately, ending every output line, the
		/// last included, with a newline. A width below 1 returns the text untouched.
		/// </summary>
		public static string WordWrap(string text, int width)
		{
			if (width < 1) return text;
			int pos, next;
			StringBuilder sb = new StringBuilder();
			for (pos = 0; pos < text.Length; pos = next)
			{
				int eol = text.IndexOf(Environment.NewLine, pos);

				if (eol == -1) 
					next = eol = text.Length; 
				else
					next = eol + Environment.NewLine.Length;

				// An empty source line (eol == pos) produces just a newline.
				if (eol > pos)
				{
					do
					{
						int len = eol - pos;
						if (len > width)
							len = BreakLine(text, pos, width);
						sb.Append(text, pos, len);
						sb.Append(Environment.NewLine);
						pos += len;
						// Skips whitespace after a break so the next piece does not start with
						// spaces.
						while (pos < eol && Char.IsWhiteSpace(text[pos]))
							pos++;
					}
					while (eol > pos);
				}
				else sb.Append(Environment.NewLine);
			}
			return sb.ToString();
		}

		/// <summary>
		/// Returns how many characters of the line to take. It scans back from pos+max, which is in
		/// range because callers only break when the remaining length exceeds max. For "hello
		/// world" with max 8, it finds the space at 5, steps back over it, and returns 5 ("hello").
		/// With no whitespace it returns max, a hard cut.
		/// </summary>
		private static int BreakLine(string text, int pos, int max)
		{
			int i = max;
			while (i >= 0 && !Char.IsWhiteSpace(text[pos + i]))
				i--;
			if (i < 0)
				return max;
			while (i >= 0 && Char.IsWhiteSpace(text[pos + i]))
				i--;
			return i + 1;
		}
	}
}
