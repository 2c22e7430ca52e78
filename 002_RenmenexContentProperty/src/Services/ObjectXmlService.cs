/*
 * Builds an XML document for an object by calling SQL Server stored procedures that return XML and
 * joining their fragments under one OBJ_DATA_POOL root. GenerateXml combines the page meta info
 * with four object fragments, while GenerateXmlPageLib asks only for the type 0 fragment with
 * PageOnly set. Both helpers share the injected connection, open it on first use and leave it
 * open, and return exception text instead of throwing.
 */
using System.Data;
using System.Data.SqlClient;
using System.Text;
using System.Xml;

namespace Renmenex.ContentProperty.Services {
    public class ObjectXmlService : IObjectXmlService {

        private IDbConnection _conn;

        public ObjectXmlService(IDbConnection conn) {
            _conn = conn;
        }

        public string GenerateXml(int id, bool includeRoot, bool withPages = false) {
            StringBuilder sb = new StringBuilder();
            // The declaration and root are written as plain strings, and fragments are appended
            // unescaped, so each fragment must already be well-formed XML.
            sb.Append("<?xml version=\"1.0\" encoding=\"UTF-8\"?>");
            sb.Append("<OBJ_DATA_POOL>");
            sb.Append(GetPageMetaInfo(id));
            // Fragments go in type order 0, 2, 1, 3, not numeric order, and that is the order in
            // which they appear under the root.
            sb.Append(GetObjXml(id, 0, false, withPages));
            sb.Append(GetObjXml(id, 2, false, withPages));
            sb.Append(GetObjXml(id, 1, false, withPages));
            sb.Append(GetObjXml(id, 3, false, withPages));
            sb.Append("</OBJ_DATA_POOL>");
            return sb.ToString();
        }

        public string GenerateXmlPageLib(int id) {
            StringBuilder sb = new StringBuilder();
            sb.Append("<?xml version=\"1.0\" encoding=\"UTF-8\"?>");
            sb.Append("<OBJ_DATA_POOL>");
            sb.Append(GetObjXml(id, 0, true, false));
            sb.Append("</OBJ_DATA_POOL>");
            return sb.ToString();
        }

        private string GetPageMetaInfo(int objId) {
            string xmlStr = "";
            try {
                if (_conn.State != ConnectionState.Open) _conn.Open();
                // The cast needs the injected connection to be a SqlConnection; any other type
                // throws InvalidCastException, which the catch turns into returned text.
                SqlCommand command = new SqlCommand("udsp_CU_Get_PageObj_MetaInfo", (SqlConnection)_conn);
                command.CommandType = CommandType.StoredProcedure;
                command.Parameters.Add(new SqlParameter("ObjId", SqlDbType.Int) { Value = objId });

                using (XmlReader xr = command.ExecuteXmlReader()) {
                StringBuilder stb = new StringBuilder();
                XmlDocument xd = new XmlDocument();
                // Only the first node is taken; if it is not an element, e.g. leading whitespace,
                // or if the result is empty, the fragment is an empty string.
                if (xr.Read()) {
                    if (xr.NodeType == XmlNodeType.Element) {
                        var dataNode = xd.ReadNode(xr);
                        stb.Append(dataNode != null ? dataNode.OuterXml : "");
                    }
                }
                xmlStr = stb.ToString();
                return xmlStr;
                }
            } catch (System.Exception ex) {
                // On any failure the exception message replaces the fragment, so it ends up as
                // text inside OBJ_DATA_POOL instead of propagating.
                return xmlStr + ex.Message;
            }
        }

        private string GetObjXml(int objId, int type, bool pageOnly = false, bool withSubPage = false) {
            string xmlStr = "";
            try {
                if (_conn.State != ConnectionState.Open) _conn.Open();
                SqlCommand command = new SqlCommand("udsp_CU_GetObjDataXML", (SqlConnection)_conn);
                command.CommandType = CommandType.StoredProcedure;
                command.Parameters.Add(new SqlParameter("ObjId", SqlDbType.Int) { Value = objId });
                command.Parameters.Add(new SqlParameter("Type", SqlDbType.Int) { Value = type });
                // GenerateXmlPageLib sets PageOnly, while GenerateXml passes its withPages flag as
                // WithSubPage.
                command.Parameters.Add(new SqlParameter("PageOnly", SqlDbType.Bit) { Value = pageOnly });
                command.Parameters.Add(new SqlParameter("WithSubPage", SqlDbType.Bit) { Value = withSubPage });

                using (XmlReader xr = command.ExecuteXmlReader()) {
                StringBuilder stb = new StringBuilder();
                XmlDocument xd = new XmlDocument();
                if (xr.Read()) {
                    if (xr.NodeType == XmlNodeType.Element) {
                        var dataNode = xd.ReadNode(xr);
                        stb.Append(dataNode != null ? dataNode.OuterXml : "");
                    }
                }
                xmlStr = stb.ToString();
                return xmlStr;
                }
            } catch (System.Exception ex) {
                return xmlStr + ex.Message;
            }
        }
    }
}
