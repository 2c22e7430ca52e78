using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Net.Http;
using System.Web.Script.Serialization;
using Xunit;

namespace Tests
{
    /// <summary>029 Renmenex.ContentProperty.Web (with its library 002) over HTTP at /ContentProperty: a new base content
    /// (Content/InsertBaseContent), the user access exchange with the intranet (Data/ImportObjUserAccess and
    /// Data/GetUserAccess) and the searching helper (SearchingHelper/GetUrlContent), on the database at CU_DSN.</summary>
    public class Part_029_Tests
    {
        static object Scalar(string sql, params object[] nameValues)
        {
            using (var conn = new SqlConnection(Site.Dsn))
            using (var cmd = new SqlCommand(sql, conn))
            {
                for (int i = 0; i < nameValues.Length; i += 2) cmd.Parameters.AddWithValue((string)nameValues[i], nameValues[i + 1] ?? DBNull.Value);
                conn.Open();
                return cmd.ExecuteScalar();
            }
        }

        static string Get(string path)
        {
            using (var client = Site.Client())
                return client.GetStringAsync("ContentProperty/" + path).Result;
        }

        static Dictionary<string, object> Post(string path, params string[] nameValues)
        {
            var form = new List<KeyValuePair<string, string>>();
            for (int i = 0; i < nameValues.Length; i += 2) form.Add(new KeyValuePair<string, string>(nameValues[i], nameValues[i + 1]));
            using (var client = Site.Client())
            {
                var response = client.PostAsync("ContentProperty/" + path, new FormUrlEncodedContent(form)).Result;
                return new JavaScriptSerializer().Deserialize<Dictionary<string, object>>(response.Content.ReadAsStringAsync().Result);
            }
        }

        [Fact]
        public void InsertBaseContent_AddsAnOriginWithItsNameAndHistory()
        {
            string name = "Origin " + Guid.NewGuid().ToString("N").Substring(0, 8);
            var result = Post("Content/InsertBaseContent", "FieldKey", "CoFi_ContentOrigin", "ClientId", "0", "ObjWebId", "2",
                "ObjPageId", "3", "Name", name, "LanguageId", "3");

            Assert.Equal(true, result["IsSuccess"]);
            object id = Scalar("SELECT fk_UNDA_Base_ContentOrigin_id FROM UNDA_Base_ContentOrigin_Lang WHERE GroupName = @n AND fk_CORE_Code_Language_id = 3", "@n", name);
            Assert.NotNull(id);
            // the value a property field stores: the id and the kind of content
            Assert.Equal(id + ":0", result["SingleValue"]);
            Assert.Equal(2L, Convert.ToInt64(Scalar("SELECT fk_UNDA_Data_Obj_id_Web FROM UNDA_Base_ContentOrigin WHERE UNDA_Base_ContentOrigin_id = @id", "@id", id)));
            Assert.True(Convert.ToInt32(Scalar("SELECT COUNT(*) FROM UNDA_Data_HistoryLog WHERE fk_UNDA_Data_Obj_id_Page = 3")) > 0);
        }

        [Fact]
        public void InsertBaseContent_OfAFieldWithoutBaseContent_Fails()
        {
            var result = Post("Content/InsertBaseContent", "FieldKey", "CoFi_ContentName", "ClientId", "0", "Name", "no list");

            Assert.Equal(false, result["IsSuccess"]);
            Assert.Contains("failure", (string)result["Message"]);
        }

        [Fact]
        public void UserAccess_ImportedFromTheIntranet_IsExportedAgain_OneRowPerContactAndObject()
        {
            int obj = 700000 + new Random().Next(100000);
            string row = "{\"fk_CORE_Base_Client_id\":0,\"fk_CONT_Data_Contact_id\":5,\"fk_UNDA_Data_Obj_id\":" + obj + ",\"View\":true,\"Confirmed\":";
            Assert.Equal(true, Post("Data/ImportObjUserAccess", "data", "{\"ObjUserAccess\":[" + row + "false}]}")["IsSuccess"]);
            Assert.Equal(true, Post("Data/ImportObjUserAccess", "data", "{\"ObjUserAccess\":[" + row + "true}]}")["IsSuccess"]);

            var exported = new JavaScriptSerializer().Deserialize<Dictionary<string, List<Dictionary<string, object>>>>(
                Get("Data/GetUserAccess?clientId=0&objIds=" + obj + ",x"))["ObjUserAccess"];
            Assert.Single(exported);
            Assert.Equal(5, exported[0]["fk_CONT_Data_Contact_id"]);
            Assert.Equal(true, exported[0]["View"]);
            Assert.Equal(true, exported[0]["Confirmed"]);
        }

        [Fact]
        public void UserAccess_ImportWithoutData_Fails()
        {
            var result = Post("Data/ImportObjUserAccess");

            Assert.Equal(false, result["IsSuccess"]);
            Assert.Equal("Empty data", result["Message"]);
        }

        [Fact]
        public void SearchingHelper_GivesTitleAndTextOfAPage_AndNothingForAnUnreachableOne()
        {
            string page = Get("SearchingHelper/GetUrlContent?removeHtmlTag=true&url=" + Uri.EscapeDataString(Site.BaseUrl + "/templates/start.aspx?Page_id=3"));
            Assert.StartsWith("<title>Start</title>", page);
            Assert.DoesNotContain("__VIEWSTATE", page);

            Assert.Equal("", Get("SearchingHelper/GetUrlContent?removeHtmlTag=false&url=" + Uri.EscapeDataString("http://127.0.0.1:1/none")));
        }
    }
}
