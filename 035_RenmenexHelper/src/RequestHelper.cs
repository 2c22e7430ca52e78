/*
 * Maps a browser user-agent string to a readable operating system name. The no-argument overload
 * takes the user agent of the current HTTP request and passes it to the string overload. That
 * overload searches the user agent for each known marker in a fixed table and returns the label of
 * the first marker found. It returns an empty string when there is no request or no user agent,
 * and "Unknown" when no marker matches.
 */
using System;
using System.Collections.Generic;
using System.Web;

namespace Renmenex.Helper
{
    public class RequestHelper
    {
        /// <summary>
        /// Lấy thông tin hệ điều hành của máy người dùng sử dụng
        /// </summary>
        public static string GetOperatingSystem()
        {
            // Outside an ASP.NET request there is no user agent to read, so the method falls
            // through to an empty string instead of throwing.
            if (HttpContext.Current != null)
            {
                // A request may carry no User-Agent header; the string overload turns a null or
                // empty value into "".
                return GetOperatingSystem(HttpContext.Current.Request.UserAgent);
            }
            return string.Empty;
        }

        /// <summary>
        /// Lay thong tin hệ điều hành của người dùng
        /// </summary>
        public static string GetOperatingSystem(string userAgent)
        {
            // Null and empty input return "" rather than "Unknown", so callers can tell a missing
            // header from an unrecognised one.
            if (string.IsNullOrEmpty(userAgent))
            {
                return "";
            }

            // Keys are substrings searched for in the user agent and values are the labels
            // returned. The table is rebuilt on every call. Several keys overlap, for example
            // "Android;" and "Android 4.4", or "Windows NT 6.2" and "Windows NT 6.2; ARM;", so the
            // entry reached first in enumeration decides the result.
            Dictionary<string, string> OperatingSystems = new Dictionary<string, string>
            {
                {"AIX ", "AIX"},
                {"Amiga", "Amiga OS"},
                {"Android;", "Android"},
                {"Android 1.0", "Android 1.0"},
                {"Android 1.5", "Android 1.5 Cupcake"},
                {"Android 1.6", "Android 1.6 Donut"},
                {"Android 2.0", "Android 2.0/1 Eclair"},
                {"Android 2.2", "Android 2.2.x Froyo"},
                {"Android 2.3", "Android 2.3.x Gingerbread"},
                {"Android 3", "Android 3.x Honeycomb"},
                {"Android 4.0", "Android 4.0.x Ice Cream Sandwich"},
                {"Android 4.1", "Android 4.1.x Jelly Bean"},
                {"Android 4.2", "Android 4.2 Jelly Bean"},
                {"Android 4.3", "Android 4.3 Jelly Bean"},
                {"Android 4.4", "Android 4.4 KitKat"},
                {"Android 5.0", "Android 5.0 lollipop"},
                {"AROS", "AROS"},
                {"Bada", "Bada"},
                {"BeOS", "BeOS"},
                {"BB10", "BlackBerry OS"},
                {"RIM Tablet OS 1", "BlackBerry Tablet OS 1"},
                {"RIM Tablet OS 2", "BlackBerry Tablet OS 2"},
                {"Brew", "Brew"},
                {"CrOS", "Chrome OS"},
                {"Danger hiptop", "Danger Hiptop"},
                {"DragonFly", "DragonFly BSD"},
                {"fireos", "Fire OS"},
                {"FreeBSD", "FreeBSD"},
                {"GNU; rv:", "GNU OS"},
                {"Haiku", "Haiku OS"},
                {"HP-UX", "HP-UX"},
                {"Charon; Inferno", "Inferno OS"},
                {"OS 2_", "iOS"},
                {"OS 3_", "iOS 3"},
                {"OS 4_", "iOS 4"},
                {"OS 5_", "iOS 5"},
                {"OS 6_", "iOS 6"},
                {"OS 7_", "iOS 7"},
                {"OS 8_", "iOS 8"},
                {"OS 9_", "iOS 9"},
                {"IRIX", "IRIX"},
                {"Joli", "Joli OS"},
                {"Arch Linux", "Linux (Arch Linux)"},
                {"CentOS", "Linux (CentOS)"},
                {"Debian", "Linux (Debian)"},
                {"Fedora", "Linux (Fedora)"},
                {"Gentoo", "Linux (Gentoo)"},
                {"Kanotix", "Linux (Kanotix)"},
                {"Knoppix", "Linux (Knoppix)"},
                {"Linspire", "Linux (Linspire)"},
                {"Maemo", "Linux (Maemo)"},
                {"Mageia", "Linux (Mageia)"},
                {"Mandriva", "Linux (Mandriva)"},
                {"Mint", "Linux (Mint)"},
                {"RedHat", "Linux (RedHat)"},
                {"Slackware", "Linux (Slackware)"},
                {"SUSE", "Linux (SUSE)"},
                {"Ubuntu", "Linux (Ubuntu)"},
                {"VectorLinux", "Linux (VectorLinux)"},
                {"Playstation Vita", "LiveArea"},
                {"(MacOS)", "Mac OS"},
                {"MeeGo", "MeeGo"},
                {"Minix 3", "MINIX 3"},
                {"MorphOS", "MorphOS"},
                {"WebTV", "MSN TV (WebTV)"},
                {"NetBSD", "NetBSD"},
                {"OpenBSD", "OpenBSD"},
                {"OpenVMS", "OpenVMS"},
                {"PlayStation 4", "Orbis OS"},
                {"PPC Mac OS X", "OS X"},
                {"Intel Mac OS X 10_10", "OS X 10.10 Yosemite"},
                {"Miro/2.0.4", "OS X 10.3 Panther"},
                {"Intel Mac OS X 10.4", "OS X 10.4 Tiger"},
                {"Intel Mac OS X 10_5", "OS X 10.5 Leopard"},
                {"Intel Mac OS X 10_6", "OS X 10.6 Snow Leopard"},
                {"Intel Mac OS X 10_7", "OS X 10.7 Lion"},
                {"Intel Mac OS X 10_8", "OS X 10.8 Mountain Lion"},
                {"Intel Mac OS X 10_9", "OS X 10.9 Mavericks"},
                {"OS/2", "OS/2"},
                {"Warp 4.5;", "OS/2 Warp"},
                {"Palm OS", "Palm OS"},
                {"PClinuxOS", "PClinuxOS"},
                {"QNX x86pc", "QNX x86pc"},
                {"RISK OS", "RISK OS"},
                {"Sailfish", "Sailfish"},
                {"SunOS", "Solaris"},
                {"Syllable", "Syllable"},
                {"SymbOS", "Symbian OS"},
                {"Tizen/1", "Tizen 1"},
                {"Tizen 2", "Tizen 2"},
                {"webOS/", "webOS"},
                {"Nintendo Wii;", "Wii OS"},
                {"Nintendo WiiU", "Wii U OS"},
                {"Windows NT 6.4", "Windows 10"},
                {"Windows NT 5.0", "Windows 2000"},
                {"Windows NT 5.2", "Windows 2003 Server"},
                {"Windows NT 6.1", "Windows 7"},
                {"Windows NT 6.2", "Windows 8"},
                {"Windows NT 6.3", "Windows 8.1"},
                {"Windows Mobile", "Windows Mobile"},
                {"Windows Phone 7", "Windows Phone 7"},
                {"Windows Phone 8.0", "Windows Phone 8"},
                {"Windows Phone 8.1", "Windows Phone 8.1"},
                {"Windows NT 6.2; ARM;", "Windows RT"},
                {"Windows NT 6.0", "Windows Vista"},
                {"Windows NT 5.1", "Windows XP"},
                {"PLAYSTATION 3;", "XrossMediaBar (XMB)"}
            };

            // Returns on the first hit, so only one label is ever produced even when a user agent
            // contains several markers.
            foreach (KeyValuePair<string, string> pair in OperatingSystems)
            {
                // The match ignores case, so the lowercase key "fireos" also matches "FireOS". For
                // "Mozilla/5.0 (Windows NT 6.1; WOW64)" the key "Windows NT 6.1" is found at index
                // 13, which is greater than 0, and "Windows 7" is returned. A marker found only at
                // index 0 does not count as a match.
                if (userAgent.IndexOf(pair.Key, StringComparison.OrdinalIgnoreCase) > 0)
                {
                    return pair.Value;
                }
            }
            // Reached when the user agent is non-empty but none of the keys was found after its
            // first character.
            return "Unknown";
        }
    }
}
