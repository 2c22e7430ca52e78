/*
 * Calls Labelling.getString the way its callers do, inside a request whose HttpContext.Current
 * exists only for that one call, and checks the seeded text per language, key lookup regardless of
 * case, and an empty result for an unknown key or with no current request.
 */
using System;
using System.IO;
using System.Web;
using Xunit;

namespace Tests
{
    /// <summary>016 Labelling.getString as its callers make the call, inside a request, against the stand-in (CU_DSN).</summary>
    public class Part_016_Tests
    {
        private static string Label(int language, string key)
        {
            HttpContext.Current = new HttpContext(new HttpRequest("", "http://localhost/", ""), new HttpResponse(new StringWriter()));
            // The finally block resets HttpContext.Current to null even when getString throws, so
            // the next test, which calls getString with no request at all, is not affected.
            try { return new Renmenex.Labelling.Labelling(language).getString(key); }
            finally { HttpContext.Current = null; }
        }

        [Fact]
        public void GetStringGivesTheSeededTextOfTheLanguageWhateverTheKeysCase()
        {
            Assert.Equal("Abmelden", Label(0, "LogOutButton"));
            Assert.Equal("Log out", Label(3, "logoutbutton"));
        }

        [Fact]
        public void GetStringGivesEmptyForAnUnknownKeyAndOutsideARequest()
        {
            Assert.Equal("", Label(3, "NoSuchLabel016"));
            Assert.Equal("", new Renmenex.Labelling.Labelling(3).getString("LogOutButton"));
        }
    }
}
