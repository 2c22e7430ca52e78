using Xunit;
using static Tests.Site;

namespace Tests
{
    /// <summary>019's profile (nlpro.aspx) of the seeded extranet contact Erich (db/seed.sql, block 047): his country is
    /// stored by its id, as 036's Contact keeps it.</summary>
    public class Part_019_ExtranetContact_Tests
    {
        [Fact]
        public void TheExtranetContactsProfileSelectsHisCountry()
        {
            string ci = System.Convert.ToString(Scalar("SELECT contact_id FROM NL_CONTACT WHERE username = 'extranet'"));
            using (var client = Client())
                Assert.Contains("<option selected=\"selected\" value=\"1\">Schweiz</option>", Html(client.GetAsync("nlpro.aspx?ci=" + ci + "&co=e4x7t2r9n1&fi=2").Result));
        }
    }
}
