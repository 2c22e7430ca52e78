/*
 * Calls the contact-access SOAP service by posting hand-built envelopes and checks the effect by
 * counting rows in OBJ_CONTACT_ACCESS. Call wraps the method name, API key, a caller-supplied
 * identifying XML fragment and the object id in one envelope, so UpdateObjAccess and the
 * by-username call share it. Accesses counts the rows for one contact and object pair.
 */
using System;
using System.Net;
using System.Net.Http;
using System.Text;
using Xunit;

namespace Tests
{
    /// <summary>014's SOAP service /WebServices/ContactAccess.asmx: UpdateObjAccess(apiKey, contactId, objId) records
    /// the access in the customer database whose DBList id the apiKey is (seed: 1, this database).</summary>
    public class Part_014_Tests
    {
        static HttpStatusCode UpdateObjAccess(string apiKey, int contactId, int objId)
        {
            return Call("UpdateObjAccess", apiKey, "<contactId>" + contactId + "</contactId>", objId);
        }

        static HttpStatusCode Call(string method, string apiKey, string who, int objId)
        {
            // The values go into the XML unescaped, so apiKey and who must already be valid XML
            // text.
            string envelope = "<?xml version=\"1.0\" encoding=\"utf-8\"?><soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\"><soap:Body>"
                + "<" + method + " xmlns=\"http://www.webservices.example/\"><apiKey>" + apiKey + "</apiKey>" + who
                + "<objId>" + objId + "</objId></" + method + "></soap:Body></soap:Envelope>";
            using (var client = Site.Client())
            {
                var request = new HttpRequestMessage(HttpMethod.Post, "WebServices/ContactAccess.asmx")
                {
                    Content = new StringContent(envelope, Encoding.UTF8, "text/xml")
                };
                request.Headers.Add("SOAPAction", "\"http://www.webservices.example/" + method + "\"");
                return client.SendAsync(request).Result.StatusCode;
            }
        }

        static long Accesses(int contactId, int objId)
        {
            return Convert.ToInt64(Site.Scalar("SELECT COUNT(*) FROM OBJ_CONTACT_ACCESS WHERE fk_contact_id = @c AND fk_obj_id = @o", "@c", contactId, "@o", objId));
        }

        [Fact]
        public void UpdateObjAccessRecordsTheAccessOnlyForAKnownDatabaseId()
        {
            // A random contact id between 100000 and 899999 keeps rows from earlier runs for
            // object 3 out of the count in most runs.
            int contactId = new Random().Next(100000, 900000);
            Assert.Equal(HttpStatusCode.OK, UpdateObjAccess("1", contactId, 3));
            Assert.Equal(1L, Accesses(contactId, 3));

            // An unknown database id and a non-numeric key both still answer 200, so only the zero
            // count below shows that nothing was recorded.
            Assert.Equal(HttpStatusCode.OK, UpdateObjAccess("77", contactId, 4414));
            Assert.Equal(HttpStatusCode.OK, UpdateObjAccess("key", contactId, 4414));
            Assert.Equal(0L, Accesses(contactId, 4414));
        }

        [Fact]
        public void UpdateObjAccessByUsernameRecordsTheAccessOfThatUser()
        {
            int objId = new Random().Next(100000, 900000);
            Assert.Equal(HttpStatusCode.OK, Call("UpdateObjAccessByUsername", "1", "<username>admin</username>", objId));
            Assert.Equal(1L, Accesses(1, objId));
        }
    }
}
