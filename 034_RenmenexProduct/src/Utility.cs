/*
 * Static helpers shared by the model and page code. Converters turn DBNull from data readers into
 * fixed defaults, and AddParam builds SqlCommand parameters, sending int.MinValue and null as
 * NULL. GetSettingValue reads key/value pairs from cu_Settings, caching all of them in application
 * state when a request context exists, and the image-size and editor-height helpers build on it.
 * The remaining helpers join and split paths, insert size tails into filenames, select dropdown
 * items, rebuild query strings for redirects, resize and re-encode images, and strip tags to
 * truncate text.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.Data.SqlClient;
using Microsoft.ApplicationBlocks.Data;
using System.Collections.Generic;
using System.IO;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using ImageManipulation;

namespace Renmenex.Product
{
    public class Utility
    {
        /// <summary>
        /// Each To* converter maps DBNull to a fixed value and passes anything else to Convert,
        /// which throws on text it cannot parse.
        /// </summary>
        public static short ToShort(object source)
        {
            return source is DBNull ? (short)0 : Convert.ToInt16(source);
        }

        public static int ToInt32(object source)
        {
            return source is DBNull ? 0 : Convert.ToInt32(source);
        }

        public static int ToInt32(DropDownList drp, int defaultValue)
        {
            int val = defaultValue;
            // TryParse writes 0 into val when parsing fails, so the default has to be restored.
            // For example, an empty selection with default 5 returns 5, not 0.
            if (!int.TryParse(drp.SelectedValue, out val))
                val = defaultValue;

            return val;
            
            
        }

        public static long ToInt64(object source)
        {
            return source is DBNull ? 0 : Convert.ToInt64(source);
        }

        public static byte ToByte(object source)
        {
            return source is DBNull ? (byte)0 : Convert.ToByte(source);
        }

        /// <summary>
        /// DBNull gives double.MinValue rather than 0, so a missing value stays distinguishable
        /// from a stored zero.
        /// </summary>
        public static double ToDouble(object source)
        {
            return source is DBNull ? double.MinValue : Convert.ToDouble(source);
        }

        /// <summary>
        /// Unlike the other converters, this one also maps null to an empty string.
        /// </summary>
        public static string ToString(object source)
        {
            return source == null || source is DBNull ? "" : source.ToString();
        }

        public static bool ToBoolean(object source)
        {
            return source is DBNull ? false : Convert.ToBoolean(source);
        }

        public static decimal ToDecimal(object source)
        {
            return source is DBNull ? (decimal)0 : Convert.ToDecimal(source);
        }

        /// <summary>
        /// DBNull gives the current time, not a fixed value.
        /// </summary>
        public static DateTime ToDateTime(object source)
        {
            return source is DBNull ? DateTime.Now : Convert.ToDateTime(source);
        }

        /// <summary>
        /// Adds a parameter with an explicit direction. An int equal to int.MinValue and a null
        /// value are both sent as DBNull; 0 and empty strings are sent as they are.
        /// </summary>
        public static void AddParam(SqlCommand cmd, string paramName, SqlDbType type, ParameterDirection direction, object value)
        {
            cmd.Parameters.Add(paramName, type);
            cmd.Parameters[paramName].Direction = direction;

            if (value is int)
            {
                if ((int)value == int.MinValue)
                    cmd.Parameters[paramName].Value = DBNull.Value;
                else
                    cmd.Parameters[paramName].Value = value;

                return;
            }

            if (value == null)
            {
                cmd.Parameters[paramName].Value = DBNull.Value;
                return;
            }

            cmd.Parameters[paramName].Value = value;
        }

        /// <summary>
        /// Same NULL mapping as the directional overload, with the direction left at its Input
        /// default.
        /// </summary>
        public static void AddParam(SqlCommand cmd, string paramName, SqlDbType type,  object value)
        {
            cmd.Parameters.Add(paramName, type);

            if (value is int)
            {
                if ((int)value == int.MinValue)
                    cmd.Parameters[paramName].Value = DBNull.Value;
                else
                    cmd.Parameters[paramName].Value = value;

                return;
            }

            if (value == null)
            {
                cmd.Parameters[paramName].Value = DBNull.Value;
                return;
            }

            cmd.Parameters[paramName].Value = value;
        }

        /// <summary>
        /// Sets the size and assigns the value without any NULL mapping.
        /// </summary>
        public static void AddParam(SqlCommand cmd, string paramName, SqlDbType type,int size, object value)
        {
            cmd.Parameters.Add(paramName, type, size);
            cmd.Parameters[paramName].Value = value;
        }

        #region setting
        /// <summary>
        /// Keys are matched without regard to case, and a missing key returns an empty string.
        /// Inside a web request, the first call loads every cu_Settings row into a dictionary keyed
        /// by the lower-cased key and stores it in application state. Later table changes are
        /// therefore not seen while that entry exists. Outside a request, each call queries just
        /// the one key, and the last matching row wins.
        /// </summary>
        public static string GetSettingValue(string key)
        {
            string val="";

            if (HttpContext.Current != null)
            {
                if (HttpContext.Current.Application["CUSettings"] == null)
                {
                    SqlDataReader rdr = SqlHelper.ExecuteReader(DBManager.GetConnection(), CommandType.Text, @"Select cu_value, cu_key From cu_Settings ");

                    Dictionary<string, string> tmp_setting = new Dictionary<string, string>();

                    while (rdr.Read())
                    {
                        tmp_setting.Add(rdr["cu_key"].ToString().ToLower(), rdr["cu_value"].ToString() ?? "");
                    }

                    rdr.Close();

                    HttpContext.Current.Application.Lock();
                    HttpContext.Current.Application.Add("CUSettings", tmp_setting);
                    HttpContext.Current.Application.UnLock();
                }

                Dictionary<string, string> dict = (Dictionary<string, string>)HttpContext.Current.Application["CUSettings"];
                if (dict.ContainsKey(key.ToLower()))
                {
                    val = dict[key.ToLower()];
                }
            }
            else
            {
                SqlDataReader rdr = SqlHelper.ExecuteReader(DBManager.GetConnection(), CommandType.Text, @"Select cu_value From cu_Settings where cu_key = @cu_key", new SqlParameter("@cu_key", key ?? ""));

                while (rdr.Read())
                {
                    val = rdr["cu_value"].ToString();
                }

                rdr.Close();

            }

            return val;
        }

        /// <summary>
        /// Returns the contact id from the ContentUpdate Identity.
        /// </summary>
        public static int GetLoginUserID(HttpRequest request)
        {
            int userID = int.MinValue;

            userID = Renmenex.ContentUpdate.Identity.ContactId;

            return userID;


        }

        /// <summary>
        /// Raises anything below 160 to 160, including a missing or unparsable setting that
        /// TryParse leaves at 0, then subtracts 25. A setting of 300 gives 'min-height: 275px;',
        /// and a missing one gives 'min-height: 135px;'.
        /// </summary>
        public static string GetWysiwygHeight()
        {
            int height=0;
            int.TryParse(GetSettingValue("PROD_wysiwyg_height"), out height);

            if (height < 160)
                height = 160;
            

            return string.Format("min-height: {0}px;",height - 25);
        }

        /// <summary>
        /// Returns the name2 column of the matching LANGUAGE row: the last one if several match, or
        /// an empty string if none does.
        /// </summary>
        public static string GetLanguageKey(int lang_id)
        {
            string key="";

            SqlDataReader rdr = SqlHelper.ExecuteReader(DBManager.GetConnection(), CommandType.Text, @"Select name2 From LANGUAGE where language_id = '" + lang_id.ToString() + "'");

            while (rdr.Read())
            {
                key = rdr["name2"].ToString();

            }

            rdr.Close();

            return key;
        }
        #endregion

        #region path&&filename
        /// <summary>
        /// Trims both parts and removes at most one separator from the end of part1 and from the
        /// start of part2, then joins them with '/'. For example, ' img/ ' and '\a.jpg' give
        /// 'img/a.jpg'. Because only one separator is removed, 'img//' and 'a' give 'img//a'.
        /// </summary>
        public static string ConCatPath(string part1, string part2)
        {
            string fullpath = "";

            part1 = part1.Trim();
            part2 = part2.Trim();

            if (part1.EndsWith("/") || part1.EndsWith("\\"))
                part1 = part1.Substring(0,part1.Length-1);

            if (part2.StartsWith("/") || part2.StartsWith("\\"))
                part2 = part2.Substring(1);

            // "/" serves virtual paths (MapPath, which on Mono takes no "\"), URLs and file paths alike.
            fullpath = part1 + "/" + part2;

            return fullpath;
        }

        /// <summary>
        /// Returns everything before the last '/' or backslash, so 'a/b/c.jpg' gives 'a/b'. A path
        /// with no separator makes LastIndexOfAny return -1, and Substring then throws
        /// ArgumentOutOfRangeException.
        /// </summary>
        public static string GetDirectoryPath(string fullfilepath)
        {
            string path = "";

            path = fullfilepath.Substring(0, fullfilepath.LastIndexOfAny(new char[] { '/', '\\' }));

            return path;
        }

        /// <summary>
        /// Returns everything after the last '/' or backslash. With no separator the index is -1,
        /// so the whole string comes back.
        /// </summary>
        public static string GeFilename(string fullfilepath)
        {
            string path = "";

            path = fullfilepath.Substring(fullfilepath.LastIndexOfAny(new char[] { '/', '\\' }) + 1);

            return path;
        }
        #endregion

        #region image
        /// <summary>
        /// Parses a setting stored as WIDTHxHEIGHT, width first: '200x150' gives width 200 and
        /// height 150. A missing setting, or any part that does not parse, leaves that side at 0.
        /// Only a lower-case 'x' separates the parts.
        /// </summary>
        public static void GetHeightWidth(string setting_key, ref int height, ref int width)
        {
            string heightwidth = GetSettingValue(setting_key);

            height = 0;
            width = 0;

            string[] spt = heightwidth.Trim().Split('x');

            if (spt.Length > 0)
                int.TryParse(spt[0], out width);

            if (spt.Length > 1)
                int.TryParse(spt[1], out height);

        }

        /// <summary>
        /// Inserts width first, then height: 'a.jpg' with height 150 and width 200 becomes
        /// 'a200x150.jpg'.
        /// </summary>
        public static string AddHeightWidthToFileName(string filename, int height, int width)
        {
            return Utility.AddTailToFileName(filename, width.ToString() + "x" + height.ToString());
        }

        /// <summary>
        /// Inserts the tail before the last dot, so 'a.b.png' with tail '_s' becomes 'a.b_s.png'. A
        /// name with no dot, or whose first dot is at index 0 (such as '.a.png'), is returned
        /// unchanged.
        /// </summary>
        public static string AddTailToFileName(string filename, string tail)
        {
            if (filename.IndexOf('.') > 0)
            {
                string head = filename;
                int i = filename.LastIndexOf('.');
                filename = head.Substring(0, i) + tail + head.Substring(i);

            }
            return filename;
        }
        #endregion

        #region dropdown
        /// <summary>
        /// Clears the selection first, then selects the first item whose value matches exactly.
        /// With no match, nothing stays selected.
        /// </summary>
        public static void SelectByValue(DropDownList ddl, string value)
        {
            ddl.SelectedIndex = -1;

            foreach (ListItem li in ddl.Items)
            {
                if (li.Value == value)
                {
                    li.Selected = true;
                    return;
                }
            }
        }

        /// <summary>
        /// Sets SelectedValue only when a matching item exists. A missing value leaves the current
        /// selection untouched.
        /// </summary>
        public static void SetValueToDropDown(DropDownList ddl, string value)
        {
            foreach (ListItem li in ddl.Items)
            {
                if (li.Value == value)
                {
                    ddl.SelectedValue = li.Value;
                    return;
                }
            }
        }
        #endregion

        #region bool
        /// <summary>
        /// Trims and lower-cases the input, so ' TRUE ' and '1' give true and every other string,
        /// including 'yes', gives false. A null argument throws.
        /// </summary>
        public static bool ConvertStringToBoolean(string val)
        {
            string tmp = val.ToLower().Trim();

            if (tmp == "1" || tmp == "true")
                return true;

            return false;
        }
        #endregion

        #region query string
        /// <summary>
        /// Rebuilds a URL from pagename. It keeps every current query key not named in paramlist,
        /// then adds each paramlist entry that has a non-empty value, so an empty value removes
        /// that key. Example: a current query '?a=1&amp;msg=x' with msg='ok' and detaid='' gives
        /// 'page?a=1&amp;msg=ok'.
        /// </summary>
        public static string ProcessQueryString(HttpRequest request, string pagename, Dictionary<string, string> paramlist)
        {
            string qrystring = pagename + "?";

            foreach (string str in request.QueryString.AllKeys)
            {
                if (!String.IsNullOrEmpty(str))
                {
                    if (!paramlist.ContainsKey(str))
                    {
                        qrystring += str + "=" + request.QueryString[str] + "&";
                    }
                }
            }

            foreach (KeyValuePair<string,string> d in paramlist)
            {
                if (d.Value != "")
                    qrystring += d.Key + "=" + d.Value + "&";
            }

            // Drops the trailing '&'. If nothing was appended, the result ends in '?'.
            if (qrystring.EndsWith("&"))
                qrystring = qrystring.Substring(0, qrystring.Length - 1);



            return qrystring;
        
        }

        /// <summary>
        /// Single-parameter form that replaces or removes paramname. With an empty value, the last
        /// kept key still leaves a trailing '&amp;', as in 'page?a=1&amp;'.
        /// </summary>
        public static string ProcessQueryString(HttpRequest request, string pagename, string paramname, string value)
        {
            string qrystring = pagename + "?";

            foreach (string str in request.QueryString.AllKeys)
            {
                if (!String.IsNullOrEmpty(str))
                {
                    if (str != paramname)
                    {
                        qrystring += str + "=" + request.QueryString[str] + "&";
                    }
                }
            }

            if (value != "")
                qrystring += paramname + "=" + value;

            return qrystring;

        }
        #endregion

        #region image
        /// <summary>
        /// Writes sourceImage to targetImage in the given format, scaled down to fit within width
        /// by height, and does nothing if the source file is missing. Zero for both sides re-saves
        /// the image at its original size. Zero for one side bounds that side at 3840 wide or 2400
        /// high. Images already inside the box are redrawn at their own size and never enlarged.
        /// </summary>
        public static void CreateImage(string sourceImage, string targetImage, ImageFormat format, int width, int height, bool keepRatio)
        {
            if (System.IO.File.Exists(sourceImage))
            {
                System.IO.FileStream sourceFile = new System.IO.FileStream(sourceImage, System.IO.FileMode.Open, System.IO.FileAccess.Read);
                System.Drawing.Image image = System.Drawing.Image.FromStream(sourceFile);

                int newHeight = image.Height;
                int newWidth = image.Width;
                int origWidth = width, origHeight = height;

                
                //we don't set the width and height, so just use the source image
                if (width == 0 && height == 0)
                {
                    image.Save(targetImage, format);
                    image.Dispose();
                }
                else
                {
                    //only one side is set, the other one gets a large upper bound
                    if (width == 0)
                        width = 3840;
                    else if (height==0)
                        height = 2400;

                    // Only images larger than the box on either side are resized.
                    if (width < newWidth || height < newHeight)
                    {
                        // Without keepRatio and with only a width given, the height scales with
                        // it: 1000x500 with width 200 gives 200x100.
                        if (!keepRatio && origWidth > 0 & origHeight == 0)
                        {
                            //use width as main index, calculate other parameters
                            newHeight = newHeight * width / image.Width;
                            newWidth = width;
                        }
                        else if (!keepRatio && origHeight > 0 && origWidth == 0)
                        {
                            //use height as main index, calculate other parameters
                            newWidth = newWidth * height / image.Height;
                            newHeight = height;
                        }
                        //user set the width and height and don't keep ratio
                        else if (height > 0 && width > 0 && !keepRatio)
                        {
                            // Both sides given and keepRatio off, so the image is stretched to
                            // exactly width by height.
                            newWidth = width;
                            newHeight = height;
                        }
                        else if (height > 0 && width > 0)
                        {
                            if (keepRatio)
                            {
                                // Divides both sides by the larger of the two shrink factors so
                                // the result fits the box. For example, 1000x500 into 200x2400
                                // gives factors 5 and about 0.21, so the ratio is 5 and the result
                                // is 200x100.
                                double ratio = 0;
                                newWidth = width;
                                newHeight = height;
                                double r1 = (double)image.Height / (double)height;
                                double r2 = (double)image.Width / (double)width;

                                ratio = r2 > r1 ? r2 : r1;
                                newHeight = System.Convert.ToInt32(image.Height / ratio);
                                newWidth = System.Convert.ToInt32(image.Width / ratio);

                            }
                        }

                    }


                    System.Drawing.Image NewImage = new Bitmap(newWidth, newHeight);
                    Graphics g = Graphics.FromImage(NewImage);
                    g.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic;
                    g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighQuality;
                    g.PixelOffsetMode = System.Drawing.Drawing2D.PixelOffsetMode.HighQuality;
                    g.CompositingQuality = System.Drawing.Drawing2D.CompositingQuality.HighQuality;
                    // The white fill shows under any transparent parts of the source.
                    g.Clear(Color.White);

                    Rectangle DestRect = new Rectangle(0, 0, newWidth, newHeight);

                    g.DrawImage(image, DestRect);

                    // GIF output goes through OctreeQuantizer before it is saved.
                    if (format.Equals(ImageFormat.Gif))
                    {
                        OctreeQuantizer quantizer = new OctreeQuantizer(255, 8);
                        Bitmap bmp = quantizer.Quantize(NewImage);
                        bmp.Save(targetImage, ImageFormat.Gif);
                        bmp.Dispose();
                        bmp.Dispose();
                    }

                    else if (format.Equals(ImageFormat.Jpeg))
                    {
                        // JPEG output is saved at quality 90 with the encoder at index 1 of the
                        // installed encoder list.
                        System.Drawing.Imaging.ImageCodecInfo[] CodecInfo = null;
                        CodecInfo = ImageCodecInfo.GetImageEncoders();

                        EncoderParameters eps = null;
                        eps = new EncoderParameters(1);
                        eps.Param[0] = new EncoderParameter(System.Drawing.Imaging.Encoder.Quality, 90L);
                        NewImage.Save(targetImage, CodecInfo[1], eps);
                    }
                    else
                    {
                        NewImage.Save(targetImage, format);
                    }

                    
                    g.Dispose();
                    image.Dispose();
                    NewImage.Dispose();
                    
                }
                // The source stream stays open until here because Image.FromStream needs it for as
                // long as the image is in use.
                sourceFile.Close();
            }
        }
        #endregion

        /// <summary>
        /// Redirects to the current path, keeping the other query keys and setting detaid and msg;
        /// an empty id or msg removes that key. Response.Redirect with true ends the current
        /// response.
        /// </summary>
        public static void Redirect(System.Web.UI.Page p, string id, string msg)
        {
            Dictionary<string, string> d = new Dictionary<string, string>();

            d.Add("detaid", id);
            d.Add("msg", msg);
            string url = p.Request.Path;

            url = Utility.ProcessQueryString(p.Request, url, d);
            p.Response.Redirect(url, true);
        }

        public static string TruncateText(string str, int length)
        {
            return TruncateText(str, length, true);
        }

        /// <summary>
        /// Optionally strips, case-insensitively, open and close tags whose name starts with a
        /// letter, then cuts the text to length characters and appends '..'. For example, 'Hello
        /// world' with length 5 gives 'Hello..'. Null becomes an empty string, and text already
        /// within length is returned whole.
        /// </summary>
        public static string TruncateText(string str, int length, bool isRemoveHtmlTags)
        {           
            string new_str = str ?? "";
            
            if (isRemoveHtmlTags)
            {
                string pattern = @"</?([A-Z][A-Z0-9]*)\b[^>]*>(.*?)";

                System.Text.RegularExpressions.RegexOptions ro = new System.Text.RegularExpressions.RegexOptions();

                //ignore case
                ro = System.Text.RegularExpressions.RegexOptions.IgnoreCase | System.Text.RegularExpressions.RegexOptions.Multiline | System.Text.RegularExpressions.RegexOptions.IgnorePatternWhitespace;

                System.Text.RegularExpressions.Regex r = new System.Text.RegularExpressions.Regex(pattern, ro);

                new_str = r.Replace(new_str,"");
            }

            if (new_str.Length > length)
            {
                new_str = new_str.Substring(0, length);
                new_str += "..";
            }

            return new_str;
        }



    }
}
