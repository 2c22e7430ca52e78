/*
 * Looks up localized form, program and e-mail texts by key, per project prefix and language, from
 * label tables in the database. Every public GetString, GetEmailString and GetProgramString
 * overload funnels into GetLabel. When the caller gives no default text, the overloads supply
 * "[LabelKey: key]"; when it gives no language, they take it from UrlHelper.GetLanguageCode.
 * GetLabel keeps one dictionary per prefix and label type in HttpContext Application state. That
 * dictionary holds, per language, the labels loaded by LoadFormLabel or LoadProgramLabel, so later
 * calls are served from memory. Form labels not marked Formatted pass through
 * ReplaceSpecialCharacters before being returned.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Text.RegularExpressions;
using System.Data;
using System.Data.SqlClient;
using Microsoft.ApplicationBlocks.Data;
using System.Web;

namespace Renmenex.Helper
{
    #region common enum

    /// <summary>
    /// Each name is turned into text with ToString() and used as the table prefix, e.g. SM_UI reads
    /// tables SM_UI_Code_LabelForm and SM_UI_Code_LabelForm_Lang.
    /// </summary>
    public enum ProjectPrefix
    {
        EXHI,
        HOPN,
        NOTIFY,
        PROD,
        SHOP,
        SURVEY,
        SM_UI
    }

    /// <summary>
    /// In GetLabel, the label type selects the cache key suffix, the loader that fills the cache
    /// and whether HTML escaping applies.
    /// </summary>
    public enum LabelType
    {
        FormLable = 1,
        ProgramLabel = 2,
        EmailLabel = 3
    }

    #endregion common enum

    public class LabelHelper
    {
        #region Get Methods

        /// <summary>
        /// The enum overloads only turn the prefix into its name and forward every other argument
        /// unchanged to the matching string overload.
        /// </summary>
        public static string GetString(ProjectPrefix projectPrefix, string labelKey)
        {
            return GetString(projectPrefix.ToString(), labelKey);
        }

        public static string GetString(ProjectPrefix projectPrefix, string labelKey, string defaultValue)
        {
            return GetString(projectPrefix.ToString(), labelKey, defaultValue);
        }

        public static string GetString(ProjectPrefix projectPrefix, int languageId, string labelKey, string defaultValue)
        {
            return GetString(projectPrefix.ToString(), languageId, labelKey, defaultValue);
        }

        public static string GetEmailString(ProjectPrefix projectPrefix, string labelKey)
        {
            return GetEmailString(projectPrefix.ToString(), labelKey);
        }

        public static string GetEmailString(ProjectPrefix projectPrefix, string labelKey, string defaultValue)
        {
            return GetEmailString(projectPrefix.ToString(), labelKey, defaultValue);
        }

        public static string GetEmailString(ProjectPrefix projectPrefix, int languageId, string labelKey, string defaultValue)
        {
            return GetEmailString(projectPrefix.ToString(), languageId, labelKey, defaultValue);
        }

        public static string GetProgramString(ProjectPrefix projectPrefix, string labelKey)
        {
            return GetProgramString(projectPrefix.ToString(), labelKey);
        }

        public static string GetProgramString(ProjectPrefix projectPrefix, string labelKey, string defaultValue)
        {
            return GetProgramString(projectPrefix.ToString(), labelKey, defaultValue);
        }

        public static string GetProgramString(ProjectPrefix projectPrefix, int languageId, string labelKey, string defaultValue)
        {
            return GetProgramString(projectPrefix.ToString(), languageId, labelKey, defaultValue);
        }

        /// <summary>
        /// With no default given, a missing label is returned as text such as "[LabelKey: btnSave]"
        /// rather than as an empty string.
        /// </summary>
        public static string GetString(string projectPrefix, string labelKey)
        {
            return GetString(projectPrefix, labelKey, string.Format("[LabelKey: {0}]", labelKey));
        }

        /// <summary>
        /// Takes the language from the current request via UrlHelper.GetLanguageCode, which yields
        /// 0 when there is no request and no language marker.
        /// </summary>
        public static string GetString(string projectPrefix, string labelKey, string defaultValue)
        {
            return GetString(projectPrefix, UrlHelper.GetLanguageCode(), labelKey, defaultValue);
        }

        /// <summary>
        /// The language id is used only as the cache key and as the fk_language_id query parameter;
        /// any integer is accepted.
        /// </summary>
        public static string GetString(string projectPrefix, int languageId, string labelKey, string defaultValue)
        {
            return GetLabel(projectPrefix, languageId, labelKey, defaultValue, LabelType.FormLable);
        }

        /// <summary>
        /// Same chain as GetString, ending in GetLabel with LabelType.EmailLabel, which has its own
        /// cache entry but is loaded from the form-label tables.
        /// </summary>
        public static string GetEmailString(string projectPrefix, string labelKey)
        {
            return GetEmailString(projectPrefix, labelKey, string.Format("[LabelKey: {0}]", labelKey));
        }

        public static string GetEmailString(string projectPrefix, string labelKey, string defaultValue)
        {
            return GetEmailString(projectPrefix, UrlHelper.GetLanguageCode(), labelKey, defaultValue);
        }

        public static string GetEmailString(string projectPrefix, int languageId, string labelKey, string defaultValue)
        {
            return GetLabel(projectPrefix, languageId, labelKey, defaultValue, LabelType.EmailLabel);
        }

        /// <summary>
        /// Same chain as GetString, ending in GetLabel with LabelType.ProgramLabel, which reads the
        /// _Code_LabelProgram tables.
        /// </summary>
        public static string GetProgramString(string projectPrefix, string labelKey)
        {
            return GetProgramString(projectPrefix, labelKey, string.Format("[LabelKey: {0}]", labelKey));
        }

        public static string GetProgramString(string projectPrefix, string labelKey, string defaultValue)
        {
            return GetProgramString(projectPrefix, UrlHelper.GetLanguageCode(), labelKey, defaultValue);
        }

        public static string GetProgramString(string projectPrefix, int languageId, string labelKey, string defaultValue)
        {
            return GetLabel(projectPrefix, languageId, labelKey, defaultValue, LabelType.ProgramLabel);
        }

        /// <summary>
        /// Resolves one label. It finds or creates the shared cache for prefix and type, loads the
        /// language into it on first use, then looks the key up. For the prefix "shop" with
        /// FormLable, the cache key is "SHOPCodeLabelForm".
        /// </summary>
        private static string GetLabel(string projectPrefix, int languageId, string labelKey, string defaultValue, LabelType labelType)
        {
            // Form, program and email labels each have their own cache key.
            string applicationKey = projectPrefix.ToUpper() + (labelType == LabelType.FormLable ? "CodeLabelForm" : labelType == LabelType.EmailLabel ? "CodeLabelEmail" : "CodeLabelProgram");
            // This instance is used only when there is no HttpContext. In that case the dictionary
            // is new on each call, so labels are queried from the database every time and never
            // cached.
            Dictionary<int, Dictionary<string, LabelStructure>> dictionary = new Dictionary<int, Dictionary<string, LabelStructure>>();
            if (HttpContext.Current != null)
            {
                // Application.Lock makes the check-and-create of the shared dictionary atomic
                // across requests, so two first requests cannot install different dictionaries
                // under the same key.
                HttpContext.Current.Application.Lock();
                if (HttpContext.Current.Application[applicationKey] == null)
                {
                    HttpContext.Current.Application[applicationKey] = new Dictionary<int, Dictionary<string, LabelStructure>>();
                }
                dictionary = HttpContext.Current.Application[applicationKey] as Dictionary<int, Dictionary<string, LabelStructure>>;
                HttpContext.Current.Application.UnLock();
            }
            Dictionary<string, LabelStructure> labels;
            // The per-prefix-and-type dictionary stays locked while a missing language loads.
            // Concurrent first requests for one language therefore run a single query, and other
            // languages of the same dictionary wait until it finishes.
            lock (dictionary)
            {
                if (!dictionary.ContainsKey(languageId))
                {
                    // Email labels fall into the form-label branch here and are read from the
                    // _Code_LabelForm tables.
                    dictionary[languageId] = labelType == LabelType.ProgramLabel ?
                        LoadProgramLabel(projectPrefix, languageId) :
                        LoadFormLabel(projectPrefix, languageId);
                }

                labels = dictionary[languageId];
            }

            // Key lookup ignores case, so "BtnSave" finds "btnSave", because both loaders build
            // their dictionaries with StringComparer.OrdinalIgnoreCase. A null labelKey makes
            // ContainsKey throw ArgumentNullException.
            if (labels.ContainsKey(labelKey))
            {
                // Program and e-mail labels are returned as stored. A form label is returned raw
                // only when its Formatted column was true; otherwise its special characters are
                // turned into HTML entities.
                if (labelType != LabelType.FormLable || labels[labelKey].Formatted)
                {
                    return labels[labelKey].Text;
                }
                else
                {
                    return ReplaceSpecialCharacters(labels[labelKey].Text);
                }
            }
            else
            {
                // A missing key returns defaultValue unchanged: it is neither escaped nor cached.
                return defaultValue;
            }
        }

        /// <summary>
        /// Reads every form label of one language into a case-insensitive dictionary mapping each
        /// key to its text and Formatted flag. The prefix is spliced into table and column names,
        /// so it is first checked against ^[A-Za-z0-9_]+$. Any other prefix returns an empty
        /// dictionary. GetLabel then caches it, so every lookup for that prefix and language falls
        /// back to its default.
        /// </summary>
        private static Dictionary<string, LabelStructure> LoadFormLabel(string projectPrefix, int languageId)
        {
            Dictionary<string, LabelStructure> labels = new Dictionary<string, LabelStructure>(StringComparer.OrdinalIgnoreCase);
            if (!Regex.IsMatch(projectPrefix, @"^[A-Za-z0-9_]+$"))
            {
                return labels;
            }
            SqlParameter[] parameters = new SqlParameter[1];
            parameters[0] = new SqlParameter("@fk_language_id", languageId);
            // For the prefix "shop", the query joins SHOP_Code_LabelForm to
            // SHOP_Code_LabelForm_Lang on SHOP_Code_LabelForm_id = fk_SHOP_Code_LabelForm_id. It
            // keeps only rows whose fk_language_id equals the parameter.
            string query = @"SELECT Label_Key, Label, Formatted 
FROM   " + projectPrefix.ToUpper() + @"_Code_LabelForm 
       INNER JOIN " + projectPrefix.ToUpper() + @"_Code_LabelForm_Lang 
            ON  " + projectPrefix.ToUpper() + @"_Code_LabelForm." + projectPrefix.ToUpper() + @"_Code_LabelForm_id =  
                " + projectPrefix.ToUpper() + @"_Code_LabelForm_Lang.fk_" + projectPrefix.ToUpper() + @"_Code_LabelForm_id 
WHERE " + projectPrefix.ToUpper() + @"_Code_LabelForm_Lang.fk_language_id=@fk_language_id";
            // Database errors are not caught and propagate out of GetLabel. The loader throws
            // before GetLabel assigns anything, so nothing is stored for the language and the next
            // call queries again.
            using (SqlDataReader reader = SqlHelper.ExecuteReader(DatabaseHelper.ConnectionString, CommandType.Text, query, parameters))
            {
                while (reader.Read())
                {
                    // When a key occurs in several rows (compared ignoring case), the first row
                    // read wins. NULL values become defaults: Label_Key gives the empty-string
                    // key, Label gives empty text and Formatted gives false.
                    if (!labels.ContainsKey(DatabaseHelper.ToString(reader["Label_Key"])))
                    {
                        bool Formatted = DatabaseHelper.ToBoolean(reader["Formatted"]);
                        labels.Add(DatabaseHelper.ToString(reader["Label_Key"]), new LabelStructure(DatabaseHelper.ToString(reader["Label"]), Formatted));
                    }
                }
                reader.Close();
            }
            return labels;
        }

        /// <summary>
        /// Same shape as LoadFormLabel but over the _Code_LabelProgram tables and without a
        /// Formatted column. Each entry is stored with Formatted = true.
        /// </summary>
        private static Dictionary<string, LabelStructure> LoadProgramLabel(string projectPrefix, int languageId)
        {
            Dictionary<string, LabelStructure> labels = new Dictionary<string, LabelStructure>(StringComparer.OrdinalIgnoreCase);
            if (!Regex.IsMatch(projectPrefix, @"^[A-Za-z0-9_]+$"))
            {
                return labels;
            }
            SqlParameter[] parameters = new SqlParameter[1];
            parameters[0] = new SqlParameter("@fk_language_id", languageId);
            string query = @"SELECT Label_Key, Label 
FROM   " + projectPrefix.ToUpper() + @"_Code_LabelProgram 
       INNER JOIN " + projectPrefix.ToUpper() + @"_Code_LabelProgram_Lang 
            ON  " + projectPrefix.ToUpper() + @"_Code_LabelProgram." + projectPrefix.ToUpper() + @"_Code_LabelProgram_id =  
                " + projectPrefix.ToUpper() + @"_Code_LabelProgram_Lang.fk_" + projectPrefix.ToUpper() + @"_Code_LabelProgram_id 
WHERE " + projectPrefix.ToUpper() + @"_Code_LabelProgram_Lang.fk_language_id=@fk_language_id";
            using (SqlDataReader reader = SqlHelper.ExecuteReader(DatabaseHelper.ConnectionString, CommandType.Text, query, parameters))
            {
                while (reader.Read())
                {
                    if (!labels.ContainsKey(DatabaseHelper.ToString(reader["Label_Key"])))
                    {
                        labels.Add(DatabaseHelper.ToString(reader["Label_Key"]), new LabelStructure(DatabaseHelper.ToString(reader["Label"]), true));
                    }
                }
                reader.Close();
            }
            return labels;
        }

        /// <summary>
        /// Swaps characters in value for HTML entities (numeric for the apostrophe) by running
        /// StringBuilder.Replace once per map entry; the map is rebuilt on every call. Characters
        /// not in the map pass through unchanged. A null value gives the empty string, because
        /// StringBuilder treats a null start string as empty.
        /// </summary>
        public static string ReplaceSpecialCharacters(string value)
        {
            Dictionary<string, string> map = new Dictionary<string, string>();
            map.Add("Â", "&Acirc;");
            map.Add("â", "&acirc;");
            map.Add("´", "&acute;");
            map.Add("Æ", "&AElig;");
            map.Add("æ", "&aelig;");
            map.Add("Á", "&Aacute;");
            map.Add("á", "&aacute;");
            map.Add("À", "&Agrave;");
            map.Add("à", "&agrave;");
            map.Add("Α", "&Alpha;");
            map.Add("α", "&alpha;");
            map.Add("'", "&#39;");
            map.Add("Å", "&Aring;");
            map.Add("å", "&aring;");
            map.Add("≈", "&asymp;");
            map.Add("Ã", "&Atilde;");
            map.Add("ã", "&atilde;");
            map.Add("Ä", "&Auml;");
            map.Add("ä", "&auml;");
            map.Add("„", "&bdquo;");
            map.Add("Β", "&Beta;");
            map.Add("β", "&beta;");
            map.Add("¦", "&brvbar;");
            map.Add("•", "&bull;");
            map.Add("∩", "&cap;");
            map.Add("Ç", "&Ccedil;");
            map.Add("ç", "&ccedil;");
            map.Add("¸", "&cedil;");
            map.Add("¢", "&cent;");
            map.Add("Χ", "&Chi;");
            map.Add("χ", "&chi;");
            map.Add("ˆ", "&circ;");
            map.Add("♣", "&clubs;");
            map.Add("©", "&copy;");
            map.Add("¤", "&curren;");
            map.Add("‡", "&Dagger;");
            map.Add("†", "&dagger;");
            map.Add("↓", "&darr;");
            map.Add("°", "&deg;");
            map.Add("Δ", "&Delta;");
            map.Add("δ", "&delta;");
            map.Add("♦", "&diams;");
            map.Add("÷", "&divide;");
            map.Add("É", "&Eacute;");
            map.Add("é", "&eacute;");
            map.Add("Ê", "&Ecirc;");
            map.Add("ê", "&ecirc;");
            map.Add("È", "&Egrave;");
            map.Add("è", "&egrave;");
            map.Add("Ε", "&Epsilon;");
            map.Add("ε", "&epsilon;");
            map.Add("≡", "&equiv;");
            map.Add("Η", "&Eta;");
            map.Add("η", "&eta;");
            map.Add("Ð", "&ETH;");
            map.Add("ð", "&eth;");
            map.Add("Ë", "&Euml;");
            map.Add("ë", "&euml;");
            map.Add("€", "&euro;");
            map.Add("ƒ", "&fnof;");
            map.Add("½", "&frac12;");
            map.Add("¼", "&frac14;");
            map.Add("¾", "&frac34;");
            map.Add("⁄", "&frasl;");
            map.Add("Γ", "&Gamma;");
            map.Add("γ", "&gamma;");
            map.Add("≥", "&ge;");
            map.Add("↔", "&harr;");
            map.Add("♥", "&hearts;");
            map.Add("…", "&hellip;");
            map.Add("Í", "&Iacute;");
            map.Add("í", "&iacute;");
            map.Add("Î", "&Icirc;");
            map.Add("î", "&icirc;");
            map.Add("¡", "&iexcl;");
            map.Add("Ì", "&Igrave;");
            map.Add("ì", "&igrave;");
            map.Add("∞", "&infin;");
            map.Add("∫", "&int;");
            map.Add("Ι", "&Iota;");
            map.Add("ι", "&iota;");
            map.Add("¿", "&iquest;");
            map.Add("Ï", "&Iuml;");
            map.Add("ï", "&iuml;");
            map.Add("Κ", "&Kappa;");
            map.Add("κ", "&kappa;");
            map.Add("Λ", "&Lambda;");
            map.Add("λ", "&lambda;");
            map.Add("«", "&laquo;");
            map.Add("←", "&larr;");
            map.Add("≤", "&le;");
            map.Add("◊", "&loz;");
            map.Add("\u200E", "&lrm;");
            map.Add("‹", "&lsaquo;");
            map.Add("‘", "&lsquo;");
            map.Add("< ", "&lt;");
            map.Add("¯", "&macr;");
            map.Add("—", "&mdash;");
            map.Add("µ", "&micro;");
            map.Add("·", "&middot;");
            map.Add("−", "&minus;");
            map.Add("Μ", "&Mu;");
            map.Add("μ", "&mu;");
            map.Add("–", "&ndash;");
            map.Add("≠", "&ne;");
            map.Add("¬", "&not;");
            map.Add("Ñ", "&Ntilde;");
            map.Add("ñ", "&ntilde;");
            map.Add("Ν", "&Nu;");
            map.Add("ν", "&nu;");
            map.Add("Ó", "&Oacute;");
            map.Add("ó", "&oacute;");
            map.Add("Ô", "&Ocirc;");
            map.Add("ô", "&ocirc;");
            map.Add("Œ", "&OElig;");
            map.Add("œ", "&oelig;");
            map.Add("Ò", "&Ograve;");
            map.Add("ò", "&ograve;");
            map.Add("‾", "&oline;");
            map.Add("Ω", "&Omega;");
            map.Add("ω", "&omega;");
            map.Add("ª", "&ordf;");
            map.Add("º", "&ordm;");
            map.Add("Ø", "&Oslash;");
            map.Add("ø", "&oslash;");
            map.Add("Õ", "&Otilde;");
            map.Add("õ", "&otilde;");
            map.Add("Ö", "&Ouml;");
            map.Add("ö", "&ouml;");
            map.Add("¶", "&para;");
            map.Add("∂", "&part;");
            map.Add("‰", "&permil;");
            map.Add("Φ", "&Phi;");
            map.Add("φ", "&phi;");
            map.Add("Π", "&Pi;");
            map.Add("π", "&pi;");
            map.Add("±", "&plusmn;");
            map.Add("£", "&pound;");
            map.Add("″", "&Prime;");
            map.Add("′", "&prime;");
            map.Add("∏", "&prod;");
            map.Add("Ψ", "&Psi;");
            map.Add("ψ", "&psi;");
            map.Add("√", "&radic;");
            map.Add("»", "&raquo;");
            map.Add("→", "&rarr;");
            map.Add("®", "&reg;");
            map.Add("Ρ", "&Rho;");
            map.Add("ρ", "&rho;");
            map.Add("\u200F", "&rlm;");
            map.Add("›", "&rsaquo;");
            map.Add("’", "&rsquo;");
            map.Add("‚", "&sbquo;");
            map.Add("Š", "&Scaron;");
            map.Add("š", "&scaron;");
            map.Add("§", "&sect;");
            map.Add("\u00AD", "&shy;");
            map.Add("Σ", "&Sigma;");
            map.Add("σ", "&sigma;");
            map.Add("ς", "&sigmaf;");
            map.Add("♠", "&spades;");
            map.Add("∑", "&sum;");
            map.Add("¹", "&sup1;");
            map.Add("²", "&sup2;");
            map.Add("³", "&sup3;");
            map.Add("ß", "&szlig;");
            map.Add("Τ", "&Tau;");
            map.Add("τ", "&tau;");
            map.Add("Θ", "&Theta;");
            map.Add("θ", "&theta;");
            map.Add("Þ", "&THORN;");
            map.Add("þ", "&thorn;");
            map.Add("˜", "&tilde;");
            map.Add("×", "&times;");
            map.Add("™", "&trade;");
            map.Add("Ú", "&Uacute;");
            map.Add("ú", "&uacute;");
            map.Add("↑", "&uarr;");
            map.Add("Û", "&Ucirc;");
            map.Add("û", "&ucirc;");
            map.Add("Ù", "&Ugrave;");
            map.Add("ù", "&ugrave;");
            map.Add("¨", "&uml;");
            map.Add("Υ", "&Upsilon;");
            map.Add("υ", "&upsilon;");
            map.Add("Ü", "&Uuml;");
            map.Add("ü", "&uuml;");
            map.Add("Ξ", "&Xi;");
            map.Add("ξ", "&xi;");
            map.Add("Ý", "&Yacute;");
            map.Add("ý", "&yacute;");
            map.Add("¥", "&yen;");
            map.Add("Ÿ", "&Yuml;");
            map.Add("ÿ", "&yuml;");
            map.Add("Ζ", "&Zeta;");
            map.Add("ζ", "&zeta;");
            map.Add("(<sup>)?©\\s*(</sup>)?", "<sup>&copy;</sup>");
            map.Add("(<sup>)?®\\s*(</sup>)?", "<sup>&reg;</sup>");
            map.Add("(<sup>)?™\\s*(</sup>)?", "<sup>TM</sup>");
            StringBuilder sb = new StringBuilder(value);
            foreach (KeyValuePair<string, string> kv in map)
            {
                // Each key is matched as literal text and every occurrence is replaced. Each
                // replacement is ASCII text starting with "&", so an entity produced by one entry
                // is not altered by a later single-character key.
                sb.Replace(kv.Key, kv.Value);
            }
            return sb.ToString();
        }

        #endregion Get Methods
    }
}
