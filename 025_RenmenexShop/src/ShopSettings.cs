/*
 * Exposes shop configuration values as static string properties. The values are stored as
 * key/value rows in the SHOP_SETTINGS table, and each property has a private static field that
 * caches the first value read. Every getter follows the same path: if its field is null, it runs a
 * scalar SELECT for one fixed shop_setting_key through SqlHelper.ExecuteScalar on the DBTools.DSN
 * connection, passes the result through DBTools.ToString, stores it and returns it. The cache is
 * shared by all callers in the process and nothing here clears it, so a row edited after the first
 * read is not seen by that property. A separate helper, Shop_EncodeParameterValues, rewrites a
 * fixed set of accented letters into plain ASCII letters.
 */
#region

using System.Data;
using Microsoft.ApplicationBlocks.Data;

#endregion

namespace Renmenex.Shop
{
    /// <summary>
    /// Has only static members, so there is one cache per application domain and no instance ever
    /// needs to be created or passed around.
    /// </summary>
    public class ShopSettings
    {
        /// <summary>
        /// Cache slot for postfinance_pspid. Null means the value has not been loaded yet, and any
        /// non-null value stops further database reads for this key. Every other private field in
        /// this class follows the same rule for its own property.
        /// </summary>
        private static string _postfinance_pspid;

        /// <summary>
        /// Read-only: only the getter assigns the backing field, so callers cannot override the
        /// loaded value from code.
        /// </summary>
        public static string postfinance_pspid
        {
            get
            {
                // Checks the cache before touching the database, so the first read costs one round
                // trip and later reads cost none. If DBTools.ToString hands back null, the field
                // stays null and the next read queries again.
                if (_postfinance_pspid == null)
                {
                    // ExecuteScalar returns the first column of the first row. If several rows
                    // share this key, only one is used, and with no ORDER BY the database decides
                    // which. Whatever DBTools.ToString makes of a missing row or a NULL column is
                    // what gets cached.
                    _postfinance_pspid = DBTools.ToString(
                            SqlHelper.ExecuteScalar(DBTools.DSN, CommandType.Text,
                                                        "select shop_setting_value from SHOP_SETTINGS where shop_setting_key= 'postfinance_pspid' "));
                }
                // Returns the cached string as loaded; nothing here trims, parses or validates it.
                return _postfinance_pspid;
            }
        }

        /// <summary>
        /// Cache slot for postfinance_sha_in, with the same null-means-unloaded rule.
        /// </summary>
        private static string _postfinance_sha_in;

        /// <summary>
        /// The literal inside the query is the only link between this property and its row, so
        /// renaming the property leaves the key it reads unchanged, and changing the key means
        /// editing the SQL text.
        /// </summary>
        public static string postfinance_sha_in
        {
            get
            {
                // Same lazy check as postfinance_pspid; each property keeps its own flag-by-null,
                // so loading one key never loads another.
                if (_postfinance_sha_in == null)
                {
                    _postfinance_sha_in = DBTools.ToString(
                            SqlHelper.ExecuteScalar(DBTools.DSN, CommandType.Text,
                                                        "select shop_setting_value from SHOP_SETTINGS where shop_setting_key= 'postfinance_sha_in' "));
                }
                return _postfinance_sha_in;
            }
        }

        /// <summary>
        /// Cache slot for postfinance_sha_out.
        /// </summary>
        private static string _postfinance_sha_out;

        /// <summary>
        /// Loaded on its own, independent of postfinance_sha_in, even though the two names pair up;
        /// reading one does not fill the other.
        /// </summary>
        public static string postfinance_sha_out
        {
            get
            {
                if (_postfinance_sha_out == null)
                {
                    _postfinance_sha_out = DBTools.ToString(
                            SqlHelper.ExecuteScalar(DBTools.DSN, CommandType.Text,
                                                        "select shop_setting_value from SHOP_SETTINGS where shop_setting_key= 'postfinance_sha_out' "));
                }
                return _postfinance_sha_out;
            }
        }

        /// <summary>
        /// Cache slot for postfinance_sha_method.
        /// </summary>
        private static string _postfinance_sha_method;

        /// <summary>
        /// Returned as raw text; the class does not restrict it to a set of allowed values, so any
        /// check on what it contains is left to the caller.
        /// </summary>
        public static string postfinance_sha_method
        {
            get
            {
                if (_postfinance_sha_method == null)
                {
                    _postfinance_sha_method = DBTools.ToString(
                            SqlHelper.ExecuteScalar(DBTools.DSN, CommandType.Text,
                                                        "select shop_setting_value from SHOP_SETTINGS where shop_setting_key= 'postfinance_sha_method' "));
                }
                return _postfinance_sha_method;
            }
        }

        /// <summary>
        /// Cache slot for postfinance_accept_url, the first of five URL settings (accept, decline,
        /// cancel, exception, action).
        /// </summary>
        private static string _postfinance_accept_url;

        /// <summary>
        /// The five URL properties are loaded separately with no batch read, so reading all five
        /// for the first time runs five queries, one per key.
        /// </summary>
        public static string postfinance_accept_url
        {
            get
            {
                if (_postfinance_accept_url == null)
                {
                    // The stored URL is returned exactly as kept in the table; nothing here checks
                    // that it is well formed or absolute.
                    _postfinance_accept_url = DBTools.ToString(
                            SqlHelper.ExecuteScalar(DBTools.DSN, CommandType.Text,
                                                        "select shop_setting_value from SHOP_SETTINGS where shop_setting_key= 'postfinance_accept_url' "));
                }
                return _postfinance_accept_url;
            }
        }

        /// <summary>
        /// Cache slot for postfinance_decline_url.
        /// </summary>
        private static string _postfinance_decline_url;

        public static string postfinance_decline_url
        {
            get
            {
                if (_postfinance_decline_url == null)
                {
                    _postfinance_decline_url = DBTools.ToString(
                            SqlHelper.ExecuteScalar(DBTools.DSN, CommandType.Text,
                                                        "select shop_setting_value from SHOP_SETTINGS where shop_setting_key= 'postfinance_decline_url' "));
                }
                return _postfinance_decline_url;
            }
        }

        /// <summary>
        /// Cache slot for postfinance_cancel_url.
        /// </summary>
        private static string _postfinance_cancel_url;

        public static string postfinance_cancel_url
        {
            get
            {
                if (_postfinance_cancel_url == null)
                {
                    _postfinance_cancel_url = DBTools.ToString(
                            SqlHelper.ExecuteScalar(DBTools.DSN, CommandType.Text,
                                                        "select shop_setting_value from SHOP_SETTINGS where shop_setting_key= 'postfinance_cancel_url' "));
                }
                return _postfinance_cancel_url;
            }
        }

        /// <summary>
        /// Cache slot for postfinance_exception_url.
        /// </summary>
        private static string _postfinance_exception_url;

        public static string postfinance_exception_url
        {
            get
            {
                if (_postfinance_exception_url == null)
                {
                    _postfinance_exception_url = DBTools.ToString(
                            SqlHelper.ExecuteScalar(DBTools.DSN, CommandType.Text,
                                                        "select shop_setting_value from SHOP_SETTINGS where shop_setting_key= 'postfinance_exception_url' "));
                }
                return _postfinance_exception_url;
            }
        }

        /// <summary>
        /// Cache slot for postfinance_action_url; its _test counterpart at the end of the class has
        /// a separate field and key.
        /// </summary>
        private static string _postfinance_action_url;

        public static string postfinance_action_url
        {
            get
            {
                if (_postfinance_action_url == null)
                {
                    _postfinance_action_url = DBTools.ToString(
                            SqlHelper.ExecuteScalar(DBTools.DSN, CommandType.Text,
                                                        "select shop_setting_value from SHOP_SETTINGS where shop_setting_key= 'postfinance_action_url' "));
                }
                return _postfinance_action_url;
            }
        }

        /// <summary>
        /// Cache slot for pdf_additionaltext_obj, read from the key of the same name.
        /// </summary>
        private static string _pdf_additionaltext_obj;

        /// <summary>
        /// Gets the pdf_additionaltext_obj.
        /// </summary>
        public static string pdf_additionaltext_obj
        {
            get
            {
                // Same null-check-then-query step as the other properties; the XML summary above
                // is the only documented member in the class.
                if (_pdf_additionaltext_obj == null)
                {
                    _pdf_additionaltext_obj = DBTools.ToString(
                            SqlHelper.ExecuteScalar(DBTools.DSN, CommandType.Text,
                                                        "select shop_setting_value from SHOP_SETTINGS where shop_setting_key= 'pdf_additionaltext_obj' "));
                }
                return _pdf_additionaltext_obj;
            }
        }

        /// <summary>
        /// Cache slot for Shop_PDF_LowQuantitySavedWithoutTax.
        /// </summary>
        private static string _Shop_PDF_LowQuantitySavedWithoutTax;

        /// <summary>
        /// Stored and returned as text. Any yes/no or numeric meaning comes only from how the
        /// caller parses it, so a caller comparing it must match the exact stored spelling.
        /// </summary>
        public static string Shop_PDF_LowQuantitySavedWithoutTax
        {
            get
            {
                if (_Shop_PDF_LowQuantitySavedWithoutTax == null)
                {
                    _Shop_PDF_LowQuantitySavedWithoutTax = DBTools.ToString(
                            SqlHelper.ExecuteScalar(DBTools.DSN, CommandType.Text,
                                                        "select shop_setting_value from SHOP_SETTINGS where shop_setting_key= 'Shop_PDF_LowQuantitySavedWithoutTax' "));
                }
                return _Shop_PDF_LowQuantitySavedWithoutTax;
            }
        }

        /// <summary>
        /// Cache slot for Shop_PDF_ShippingCostsSavedWithoutTax.
        /// </summary>
        private static string _Shop_PDF_ShippingCostsSavedWithoutTax;

        /// <summary>
        /// Loaded independently of Shop_PDF_LowQuantitySavedWithoutTax; the two may hold different
        /// values, and reading one does not fill the other's cache.
        /// </summary>
        public static string Shop_PDF_ShippingCostsSavedWithoutTax
        {
            get
            {
                if (_Shop_PDF_ShippingCostsSavedWithoutTax == null)
                {
                    _Shop_PDF_ShippingCostsSavedWithoutTax = DBTools.ToString(
                            SqlHelper.ExecuteScalar(DBTools.DSN, CommandType.Text,
                                                        "select shop_setting_value from SHOP_SETTINGS where shop_setting_key= 'Shop_PDF_ShippingCostsSavedWithoutTax' "));
                }
                return _Shop_PDF_ShippingCostsSavedWithoutTax;
            }
        }

        /// <summary>
        /// Cache slot for postfinance_currency.
        /// </summary>
        private static string _postfinance_currency;

        /// <summary>
        /// Returned verbatim from the table; the class does no case change or lookup, so the stored
        /// text is what callers receive.
        /// </summary>
        public static string postfinance_currency
        {
            get
            {
                if (_postfinance_currency == null)
                {
                    _postfinance_currency = DBTools.ToString(
                            SqlHelper.ExecuteScalar(DBTools.DSN, CommandType.Text,
                                                        "select shop_setting_value from SHOP_SETTINGS where shop_setting_key= 'postfinance_currency' "));
                }
                return _postfinance_currency;
            }
        }

        /// <summary>
        /// Cache slot for postfinance_language.
        /// </summary>
        private static string _postfinance_language;

        public static string postfinance_language
        {
            get
            {
                if (_postfinance_language == null)
                {
                    _postfinance_language = DBTools.ToString(
                            SqlHelper.ExecuteScalar(DBTools.DSN, CommandType.Text,
                                                        "select shop_setting_value from SHOP_SETTINGS where shop_setting_key= 'postfinance_language' "));
                }
                return _postfinance_language;
            }
        }

        /// <summary>
        /// Cache slot for postfinance_title.
        /// </summary>
        private static string _postfinance_title;

        public static string postfinance_title
        {
            get
            {
                if (_postfinance_title == null)
                {
                    _postfinance_title = DBTools.ToString(
                            SqlHelper.ExecuteScalar(DBTools.DSN, CommandType.Text,
                                                        "select shop_setting_value from SHOP_SETTINGS where shop_setting_key= 'postfinance_title' "));
                }
                return _postfinance_title;
            }
        }

        /// <summary>
        /// Cache slot for postfinance_bgcolor, the first of the color, font and logo settings.
        /// </summary>
        private static string _postfinance_bgcolor;

        /// <summary>
        /// Each styling property caches independently, so a property that is never read never
        /// queries; an unused setting costs nothing at run time.
        /// </summary>
        public static string postfinance_bgcolor
        {
            get
            {
                if (_postfinance_bgcolor == null)
                {
                    _postfinance_bgcolor = DBTools.ToString(
                            SqlHelper.ExecuteScalar(DBTools.DSN, CommandType.Text,
                                                        "select shop_setting_value from SHOP_SETTINGS where shop_setting_key= 'postfinance_bgcolor' "));
                }
                return _postfinance_bgcolor;
            }
        }

        /// <summary>
        /// Cache slot for postfinance_txtcolor.
        /// </summary>
        private static string _postfinance_txtcolor;

        public static string postfinance_txtcolor
        {
            get
            {
                if (_postfinance_txtcolor == null)
                {
                    _postfinance_txtcolor = DBTools.ToString(
                            SqlHelper.ExecuteScalar(DBTools.DSN, CommandType.Text,
                                                        "select shop_setting_value from SHOP_SETTINGS where shop_setting_key= 'postfinance_txtcolor' "));
                }
                return _postfinance_txtcolor;
            }
        }

        /// <summary>
        /// Cache slot for postfinance_tblbgcolor.
        /// </summary>
        private static string _postfinance_tblbgcolor;

        public static string postfinance_tblbgcolor
        {
            get
            {
                if (_postfinance_tblbgcolor == null)
                {
                    _postfinance_tblbgcolor = DBTools.ToString(
                            SqlHelper.ExecuteScalar(DBTools.DSN, CommandType.Text,
                                                        "select shop_setting_value from SHOP_SETTINGS where shop_setting_key= 'postfinance_tblbgcolor' "));
                }
                return _postfinance_tblbgcolor;
            }
        }

        /// <summary>
        /// Cache slot for postfinance_tbltxtcolor.
        /// </summary>
        private static string _postfinance_tbltxtcolor;

        public static string postfinance_tbltxtcolor
        {
            get
            {
                if (_postfinance_tbltxtcolor == null)
                {
                    _postfinance_tbltxtcolor = DBTools.ToString(
                            SqlHelper.ExecuteScalar(DBTools.DSN, CommandType.Text,
                                                        "select shop_setting_value from SHOP_SETTINGS where shop_setting_key= 'postfinance_tbltxtcolor' "));
                }
                return _postfinance_tbltxtcolor;
            }
        }

        /// <summary>
        /// Cache slot for postfinance_buttonbgcolor.
        /// </summary>
        private static string _postfinance_buttonbgcolor;

        public static string postfinance_buttonbgcolor
        {
            get
            {
                if (_postfinance_buttonbgcolor == null)
                {
                    _postfinance_buttonbgcolor = DBTools.ToString(
                            SqlHelper.ExecuteScalar(DBTools.DSN, CommandType.Text,
                                                        "select shop_setting_value from SHOP_SETTINGS where shop_setting_key= 'postfinance_buttonbgcolor' "));
                }
                return _postfinance_buttonbgcolor;
            }
        }

        /// <summary>
        /// Cache slot for postfinance_buttontxtcolor.
        /// </summary>
        private static string _postfinance_buttontxtcolor;

        public static string postfinance_buttontxtcolor
        {
            get
            {
                if (_postfinance_buttontxtcolor == null)
                {
                    _postfinance_buttontxtcolor = DBTools.ToString(
                            SqlHelper.ExecuteScalar(DBTools.DSN, CommandType.Text,
                                                        "select shop_setting_value from SHOP_SETTINGS where shop_setting_key= 'postfinance_buttontxtcolor' "));
                }
                return _postfinance_buttontxtcolor;
            }
        }

        /// <summary>
        /// Cache slot for postfinance_fonttype.
        /// </summary>
        private static string _postfinance_fonttype;

        public static string postfinance_fonttype
        {
            get
            {
                if (_postfinance_fonttype == null)
                {
                    _postfinance_fonttype = DBTools.ToString(
                            SqlHelper.ExecuteScalar(DBTools.DSN, CommandType.Text,
                                                        "select shop_setting_value from SHOP_SETTINGS where shop_setting_key= 'postfinance_fonttype' "));
                }
                return _postfinance_fonttype;
            }
        }

        /// <summary>
        /// Cache slot for postfinance_logo.
        /// </summary>
        private static string _postfinance_logo;

        /// <summary>
        /// Returned as the stored string, with no path or URL handling applied here.
        /// </summary>
        public static string postfinance_logo
        {
            get
            {
                if (_postfinance_logo == null)
                {
                    _postfinance_logo = DBTools.ToString(
                            SqlHelper.ExecuteScalar(DBTools.DSN, CommandType.Text,
                                                        "select shop_setting_value from SHOP_SETTINGS where shop_setting_key= 'postfinance_logo' "));
                }
                return _postfinance_logo;
            }
        }

        /// <summary>
        /// Cache slot for Shop_LowQuantitySurchargeExcl, the first of the surcharge and shipping
        /// settings.
        /// </summary>
        private static string _Shop_LowQuantitySurchargeExcl;

        /// <summary>
        /// Returned as a string, not a number. Arithmetic needs a conversion by the caller, and its
        /// result depends on the stored format and the culture used for parsing: for example,
        /// "12.50" parses differently under a culture whose decimal separator is a comma.
        /// </summary>
        public static string Shop_LowQuantitySurchargeExcl
        {
            get
            {
                if (_Shop_LowQuantitySurchargeExcl == null)
                {
                    _Shop_LowQuantitySurchargeExcl = DBTools.ToString(
                            SqlHelper.ExecuteScalar(DBTools.DSN, CommandType.Text,
                                                        "select shop_setting_value from SHOP_SETTINGS where shop_setting_key= 'Shop_LowQuantitySurchargeExcl' "));
                }
                return _Shop_LowQuantitySurchargeExcl;
            }
        }

        /// <summary>
        /// Cache slot for Shop_LowQuantitySurchargeVatRate.
        /// </summary>
        private static string _Shop_LowQuantitySurchargeVatRate;

        /// <summary>
        /// Same string-typed contract as the amount above. Nothing here fixes whether the stored
        /// rate is written as a fraction or a percentage, so the caller's parsing decides how it is
        /// used.
        /// </summary>
        public static string Shop_LowQuantitySurchargeVatRate
        {
            get
            {
                if (_Shop_LowQuantitySurchargeVatRate == null)
                {
                    _Shop_LowQuantitySurchargeVatRate = DBTools.ToString(
                            SqlHelper.ExecuteScalar(DBTools.DSN, CommandType.Text,
                                                        "select shop_setting_value from SHOP_SETTINGS where shop_setting_key= 'Shop_LowQuantitySurchargeVatRate' "));
                }
                return _Shop_LowQuantitySurchargeVatRate;
            }
        }

        /// <summary>
        /// Cache slot for Shop_LowQuantitySurchargeThresholdExcl.
        /// </summary>
        private static string _Shop_LowQuantitySurchargeThresholdExcl;

        /// <summary>
        /// Also a string. Any comparison of an order total against this threshold happens outside
        /// this class, after conversion.
        /// </summary>
        public static string Shop_LowQuantitySurchargeThresholdExcl
        {
            get
            {
                if (_Shop_LowQuantitySurchargeThresholdExcl == null)
                {
                    _Shop_LowQuantitySurchargeThresholdExcl = DBTools.ToString(
                            SqlHelper.ExecuteScalar(DBTools.DSN, CommandType.Text,
                                                        "select shop_setting_value from SHOP_SETTINGS where shop_setting_key= 'Shop_LowQuantitySurchargeThresholdExcl' "));
                }
                return _Shop_LowQuantitySurchargeThresholdExcl;
            }
        }

        /// <summary>
        /// Cache slot for Shop_ShippingCostsDomesticExcl.
        /// </summary>
        private static string _Shop_ShippingCostsDomesticExcl;

        public static string Shop_ShippingCostsDomesticExcl
        {
            get
            {
                if (_Shop_ShippingCostsDomesticExcl == null)
                {
                    _Shop_ShippingCostsDomesticExcl = DBTools.ToString(
                            SqlHelper.ExecuteScalar(DBTools.DSN, CommandType.Text,
                                                        "select shop_setting_value from SHOP_SETTINGS where shop_setting_key= 'Shop_ShippingCostsDomesticExcl' "));
                }
                return _Shop_ShippingCostsDomesticExcl;
            }
        }

        /// <summary>
        /// Cache slot for Shop_ShippingCostsDomesticVatRate.
        /// </summary>
        private static string _Shop_ShippingCostsDomesticVatRate;

        public static string Shop_ShippingCostsDomesticVatRate
        {
            get
            {
                if (_Shop_ShippingCostsDomesticVatRate == null)
                {
                    _Shop_ShippingCostsDomesticVatRate = DBTools.ToString(
                            SqlHelper.ExecuteScalar(DBTools.DSN, CommandType.Text,
                                                        "select shop_setting_value from SHOP_SETTINGS where shop_setting_key= 'Shop_ShippingCostsDomesticVatRate' "));
                }
                return _Shop_ShippingCostsDomesticVatRate;
            }
        }

        /// <summary>
        /// Cache slot for Shop_ShippingCostsInternationalExcl.
        /// </summary>
        private static string _Shop_ShippingCostsInternationalExcl;

        public static string Shop_ShippingCostsInternationalExcl
        {
            get
            {
                if (_Shop_ShippingCostsInternationalExcl == null)
                {
                    _Shop_ShippingCostsInternationalExcl = DBTools.ToString(
                            SqlHelper.ExecuteScalar(DBTools.DSN, CommandType.Text,
                                                        "select shop_setting_value from SHOP_SETTINGS where shop_setting_key= 'Shop_ShippingCostsInternationalExcl' "));
                }
                return _Shop_ShippingCostsInternationalExcl;
            }
        }

        /// <summary>
        /// Cache slot for Shop_ShippingCostsInternationalVatRate.
        /// </summary>
        private static string _Shop_ShippingCostsInternationalVatRate;

        public static string Shop_ShippingCostsInternationalVatRate
        {
            get
            {
                if (_Shop_ShippingCostsInternationalVatRate == null)
                {
                    _Shop_ShippingCostsInternationalVatRate = DBTools.ToString(
                            SqlHelper.ExecuteScalar(DBTools.DSN, CommandType.Text,
                                                        "select shop_setting_value from SHOP_SETTINGS where shop_setting_key= 'Shop_ShippingCostsInternationalVatRate' "));
                }
                return _Shop_ShippingCostsInternationalVatRate;
            }
        }

        /// <summary>
        /// Cache slot for Shop_ShippingCostsDomesticCountryID.
        /// </summary>
        private static string _Shop_ShippingCostsDomesticCountryID;

        /// <summary>
        /// The ID comes back as text. Comparing it with a numeric ID means converting one side
        /// first, and a stored value with stray spaces would not equal the number as a plain
        /// string.
        /// </summary>
        public static string Shop_ShippingCostsDomesticCountryID
        {
            get
            {
                if (_Shop_ShippingCostsDomesticCountryID == null)
                {
                    _Shop_ShippingCostsDomesticCountryID = DBTools.ToString(
                            SqlHelper.ExecuteScalar(DBTools.DSN, CommandType.Text,
                                                        "select shop_setting_value from SHOP_SETTINGS where shop_setting_key= 'Shop_ShippingCostsDomesticCountryID' "));
                }
                return _Shop_ShippingCostsDomesticCountryID;
            }
        }

        /// <summary>
        /// Returns a copy of the input with a fixed set of accented letters replaced. Umlauts
        /// become two letters, the accented vowels listed become their base letter, and ß becomes
        /// ss. For example, "Müller Straße" becomes "Mueller Strasse" and "Éric" becomes "Eric". A
        /// null argument throws at the first Contains call. Letters not listed, such as à, ç, ñ or
        /// Ã, pass through unchanged.
        /// </summary>
        public static string Shop_EncodeParameterValues(string parameter)
        {
            // Each Contains check only skips a Replace that would find nothing. Replace and
            // Contains with string arguments compare ordinally, so upper and lower case are
            // handled by separate lines.
            if (parameter.Contains("ü")) parameter = parameter.Replace("ü", "ue");
            if (parameter.Contains("Ü")) parameter = parameter.Replace("Ü", "Ue");
            if (parameter.Contains("ö")) parameter = parameter.Replace("ö", "oe");
            if (parameter.Contains("Ö")) parameter = parameter.Replace("Ö", "Oe");
            // Order does not matter: every replacement yields plain ASCII letters, so no step can
            // create a character that a later step would match again.
            if (parameter.Contains("ä")) parameter = parameter.Replace("ä", "ae");
            if (parameter.Contains("Ä")) parameter = parameter.Replace("Ä", "Ae");
            if (parameter.Contains("è")) parameter = parameter.Replace("è", "e");
            if (parameter.Contains("È")) parameter = parameter.Replace("È", "E");
            if (parameter.Contains("é")) parameter = parameter.Replace("é", "e");
            if (parameter.Contains("É")) parameter = parameter.Replace("É", "E");
            if (parameter.Contains("á")) parameter = parameter.Replace("á", "a");
            if (parameter.Contains("Á")) parameter = parameter.Replace("Á", "A");
            // Only the lower-case ã is listed; an upper-case Ã is left as it is.
            if (parameter.Contains("ã")) parameter = parameter.Replace("ã", "a");
            // ß is the one case that lengthens a single letter to two without a case pair, so
            // "Fuß" becomes "Fuss".
            if (parameter.Contains("ß")) parameter = parameter.Replace("ß", "ss");
            // Returns the rewritten string; strings are immutable, so the caller's original value
            // is untouched.
            return parameter;
        }

        /// <summary>
        /// Cache slot for OrderNr_Format.
        /// </summary>
        private static string _orderNr_Format;

        /// <summary>
        /// Returned as stored; how this text is applied to build an order number is decided by the
        /// caller.
        /// </summary>
        public static string OrderNr_Format
        {
            get
            {
                if (_orderNr_Format == null)
                {
                    _orderNr_Format = DBTools.ToString(
                            SqlHelper.ExecuteScalar(DBTools.DSN, CommandType.Text,
                                                        "select shop_setting_value from SHOP_SETTINGS where shop_setting_key= 'OrderNr_Format' "));
                }
                return _orderNr_Format;
            }
        }



        /// <summary>
        /// Cache slot for postfinance_pspid_test, the first of the _test settings.
        /// </summary>
        private static string _postfinance_pspid_test;

        /// <summary>
        /// The _test properties read their own keys ending in _test, with the same caching. Nothing
        /// in this class chooses between a _test value and its counterpart without the suffix.
        /// </summary>
        public static string postfinance_pspid_test
        {
            get
            {
                if (_postfinance_pspid_test == null)
                {
                    _postfinance_pspid_test = DBTools.ToString(
                            SqlHelper.ExecuteScalar(DBTools.DSN, CommandType.Text,
                                                        "select shop_setting_value from SHOP_SETTINGS where shop_setting_key= 'postfinance_pspid_test' "));
                }
                return _postfinance_pspid_test;
            }
        }

        /// <summary>
        /// Cache slot for postfinance_accept_url_test.
        /// </summary>
        private static string _postfinance_accept_url_test;

        /// <summary>
        /// Separate from postfinance_accept_url, so the two can point to different addresses, and
        /// each is cached on its own first read.
        /// </summary>
        public static string postfinance_accept_url_test
        {
            get
            {
                if (_postfinance_accept_url_test == null)
                {
                    _postfinance_accept_url_test = DBTools.ToString(
                            SqlHelper.ExecuteScalar(DBTools.DSN, CommandType.Text,
                                                        "select shop_setting_value from SHOP_SETTINGS where shop_setting_key= 'postfinance_accept_url_test' "));
                }
                return _postfinance_accept_url_test;
            }
        }

        /// <summary>
        /// Cache slot for postfinance_decline_url_test.
        /// </summary>
        private static string _postfinance_decline_url_test;

        public static string postfinance_decline_url_test
        {
            get
            {
                if (_postfinance_decline_url_test == null)
                {
                    _postfinance_decline_url_test = DBTools.ToString(
                            SqlHelper.ExecuteScalar(DBTools.DSN, CommandType.Text,
                                                        "select shop_setting_value from SHOP_SETTINGS where shop_setting_key= 'postfinance_decline_url_test' "));
                }
                return _postfinance_decline_url_test;
            }
        }

        /// <summary>
        /// Cache slot for postfinance_cancel_url_test.
        /// </summary>
        private static string _postfinance_cancel_url_test;

        public static string postfinance_cancel_url_test
        {
            get
            {
                if (_postfinance_cancel_url_test == null)
                {
                    _postfinance_cancel_url_test = DBTools.ToString(
                            SqlHelper.ExecuteScalar(DBTools.DSN, CommandType.Text,
                                                        "select shop_setting_value from SHOP_SETTINGS where shop_setting_key= 'postfinance_cancel_url_test' "));
                }
                return _postfinance_cancel_url_test;
            }
        }

        /// <summary>
        /// Cache slot for postfinance_exception_url_test.
        /// </summary>
        private static string _postfinance_exception_url_test;

        public static string postfinance_exception_url_test
        {
            get
            {
                if (_postfinance_exception_url_test == null)
                {
                    _postfinance_exception_url_test = DBTools.ToString(
                            SqlHelper.ExecuteScalar(DBTools.DSN, CommandType.Text,
                                                        "select shop_setting_value from SHOP_SETTINGS where shop_setting_key= 'postfinance_exception_url_test' "));
                }
                return _postfinance_exception_url_test;
            }
        }

        /// <summary>
        /// Cache slot for postfinance_action_url_test.
        /// </summary>
        private static string _postfinance_action_url_test;

        /// <summary>
        /// Like every property here, it is loaded once per application domain; a change to its row
        /// takes effect only in a process that has not yet read it.
        /// </summary>
        public static string postfinance_action_url_test
        {
            get
            {
                if (_postfinance_action_url_test == null)
                {
                    _postfinance_action_url_test = DBTools.ToString(
                            SqlHelper.ExecuteScalar(DBTools.DSN, CommandType.Text,
                                                        "select shop_setting_value from SHOP_SETTINGS where shop_setting_key= 'postfinance_action_url_test' "));
                }
                return _postfinance_action_url_test;
            }
        }

    }
}
