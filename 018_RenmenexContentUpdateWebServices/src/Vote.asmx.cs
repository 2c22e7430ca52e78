/*
 * Exposes script-callable web methods that read voting pages, permissions and existing votes, and
 * save a contact's answers. Each method first checks the request's Referer host against the VOTE
 * AllowHost setting and returns without a body if that check fails. Read methods pass VoteData's
 * pre-built text to RenderJson, which may wrap it in a callback and then ends the response.
 * SaveVotes instead parses the posted Questions field into answers and turns them into one batch
 * of stored procedure calls.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Text;
using System.Text.RegularExpressions;
using System.Web;
using System.Web.Script.Serialization;
using System.Web.Services;
using System.Web.Script.Services;

using Renmenex.ContentUpdate.WebServices.Voting;

namespace Renmenex.ContentUpdate.WebServices.Voting {
    [System.Web.Script.Services.ScriptService]
    public class Vote : System.Web.Services.WebService {
        [WebMethod]
        public void LoadVotingPages(int contactId, int pageId)
        {
            if (!IsValidRequest()) return;

            RenderJson(VoteData.GetVotingPages(contactId, pageId));
        }

        [WebMethod]
        public void CheckVotingPagePermission(int contactId, int pageId) {
            if (!IsValidRequest()) return;

            RenderJson(VoteData.CheckVotingPermission(contactId, pageId));
        }

        [WebMethod]
        public void LoadExistingVotes(int contactId, int pageId){
            if (!IsValidRequest()) return;

            RenderJson(VoteData.LoadExistingVotes(contactId, pageId));
        }

        [WebMethod(EnableSession = false)]
        public void SaveVotes()
        {
            HttpContext.Current.Response.ContentType = "application/json";
            HttpContext.Current.Response.ContentEncoding = System.Text.Encoding.UTF8;
            if (!IsValidRequest()) return;

            int contactId;
            int pageId;
            // A missing or non-numeric value leaves the id at 0, and that 0 is still passed to the
            // stored procedure.
            int.TryParse(HttpContext.Current.Request.Params["contactId"], out contactId);
            int.TryParse(HttpContext.Current.Request.Params["pageId"], out pageId);

            Dictionary<int, VoteAnswer> answers = ParseStringData(HttpContext.Current.Request.Params);

            if(answers.Count < 1) return;
 
            string sql = "";
            foreach (KeyValuePair<int, VoteAnswer> pair in answers)
            {
                // One EXEC per answer, with single quotes in the free-text value doubled: pageId
                // 7, contactId 3 and answer 22 → (5, "it's") give EXEC udsp_VOTE_Save_Vote 7, 3,
                // 22, 5, 'it''s';. AnswerId comes from an int in ParseStringData, so it is numeric
                // here.
                sql += string.Format("EXEC udsp_VOTE_Save_Vote {0}, {1}, {2}, {3}, '{4}';\r\n", pageId, contactId, pair.Key, pair.Value.AnswerId, (pair.Value.Value ?? "").Replace("'", "''"));
            }
            
            VoteData.SaveVotes(sql);
            this.RenderJson("{result: true}");
        }

        #region HELPER METHODS
        /// <summary>
        /// Writes jsonData as the response body and ends the request, so nothing the caller does
        /// afterwards reaches the client.
        /// </summary>
        public void RenderJson(string jsonData){
            HttpContext.Current.Response.ContentType = "application/json";
            HttpContext.Current.Response.ContentEncoding = System.Text.Encoding.UTF8;

            string callback = HttpContext.Current.Request.QueryString["callback"];
            // A callback that is not a dotted JavaScript identifier, such as app.onVotes, is
            // blanked, leaving the payload wrapped only in parentheses.
            if (!string.IsNullOrEmpty(callback) && !Regex.IsMatch(callback, @"^[A-Za-z_$][A-Za-z0-9_$]*(\.[A-Za-z_$][A-Za-z0-9_$]*)*$"))
            {
                callback = string.Empty;
            }
            string json = string.Format("{0}({1})", callback, jsonData);

            HttpContext.Current.Response.Write(json);
            HttpContext.Current.Response.End();
        }

        public class VoteAnswer
        {
            public string AnswerId;
            public string Value;
        }

        /// <summary>
        /// Parser for form keys shaped like Questions[n][objId][id] and Questions[n][objId][val];
        /// every posted key and value is also collected in sql so it can be logged.
        /// </summary>
        public Dictionary<int, VoteAnswer> ParseData(NameValueCollection paramsData)
        {
            StringBuilder sql = new StringBuilder();

            Dictionary<int, VoteAnswer> answer = new Dictionary<int, VoteAnswer>();
           
            try
            {
                //Regex find: Questions[XX][
                Regex r = new Regex(@"Questions\[\d+\]\[");

                foreach (string key in paramsData.AllKeys)
                {
                    sql.AppendFormat("{0}: {1} || ", key, paramsData[key]);
                    // The regex removes the Questions[n][ prefix and the suffix replaces leave the
                    // object id, so Questions[0][22][id] becomes 22; keys that leave non-numeric
                    // text parse to 0 and are ignored.
                    string tmp = r.Replace(key, "").Replace("][id]", "").Replace("][val]", "");
                    int objId = 0;
                    int.TryParse(tmp, out objId);

                    //QUESTIONS: eg. Questions[22][id] - value: answer[objid][IdOrValue]
                    if (objId != 0)
                    {
                        if (!answer.ContainsKey(objId))
                        {
                            answer.Add(objId, new VoteAnswer());
                        }

                        //[id] value
                        if (key.IndexOf("[id]", StringComparison.Ordinal) > 0)
                        {
                            if (answer.ContainsKey(objId))
                                answer[objId].AnswerId = paramsData[key];
                        }

                        //[val] value
                        if (key.IndexOf("[val]", StringComparison.Ordinal) > 0)
                        {
                            if (answer.ContainsKey(objId))
                                answer[objId].Value = paramsData[key];
                        }
                    }
                }

            }
            catch (Exception ex)
            {
                DevlogWs.Write("Error: " + ex.Message + "\r\n" + sql.ToString());
            }

            if (answer.Count < 1)
            {
                DevlogWs.Write("Post data error: " + sql.ToString());
            }

            return answer;
        }

        /// <summary>
        /// Parses the Questions field as objId,answerId,value items joined by |, so 22,5,yes|23,7,
        /// gives 22 → (5, "yes") and 23 → (7, "").
        /// </summary>
        public Dictionary<int, VoteAnswer> ParseStringData(NameValueCollection paramsData)
        {
            StringBuilder sql = new StringBuilder();
            Dictionary<int, VoteAnswer> answer = new Dictionary<int, VoteAnswer>();
            // If the field is absent rawdata is null, so the Split call throws; the catch logs it
            // and an empty dictionary is returned.
            string rawdata = paramsData["Questions"];

            try
            {
                foreach (string item in rawdata.Split("|".ToCharArray(), StringSplitOptions.RemoveEmptyEntries))
                {
                    int objId = 0;
                    int answerId = 0;
                    string val = "";
                    string[] parts = item.Split(",".ToCharArray());
                    // An item must split into exactly three parts, so an item whose value contains
                    // a comma is skipped.
                    if (parts.Length == 3)
                    {
                        int.TryParse(parts[0], out objId);
                        int.TryParse(parts[1], out answerId);
                        val = parts[2];
                        
                        // Object id 0, from a zero or non-numeric field, is skipped, and for a
                        // repeated object id the first item wins; a non-numeric answer id is
                        // stored as "0".
                        if (objId != 0 && !answer.ContainsKey(objId))
                            answer.Add(objId, new VoteAnswer() { AnswerId = answerId.ToString(), Value = val });
                    }
                }
            }
            catch (Exception ex)
            {
                DevlogWs.Write("Error: " + ex.Message + "\r\n" + sql.ToString());
            }

            if (answer.Count < 1)
            {
                DevlogWs.Write("Post data error: " + sql.ToString());
            }

            return answer;
        }

        public bool IsValidRequest()
        {
            //Access policy
            string allowHosts = SettingHelper.GetSetting("VOTE", "AllowHost");
            var request = HttpContext.Current.Request;
            // Any run of characters other than letters, digits, dots and hyphens separates hosts,
            // so commas, spaces or semicolons all work as list separators.
            string[] allowedHosts = Regex.Split(allowHosts, @"[^A-Za-z0-9.\-]+");
            // Requests without a Referer header are refused; the host match is exact apart from
            // case, so each subdomain must be listed on its own.
            if (request.UrlReferrer == null || !Array.Exists(allowedHosts, h => string.Equals(h, request.UrlReferrer.Host, StringComparison.OrdinalIgnoreCase)))return false;
            
            return true;
        }
        #endregion
    }
}
