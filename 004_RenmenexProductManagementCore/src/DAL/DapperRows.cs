using System.Collections.Generic;
using System.Data;
using System.Linq;
using Dapper;

namespace Renmenex.ProductManagement.Core.DAL
{
    /// <summary>
    /// The data pools read Dapper's untyped rows by column name (row["col"]). Dapper's row answers that only through
    /// its IDictionary interface, not to a dynamic index, so this Query (found before Dapper's, being in the data
    /// pools' own namespace) hands on to Dapper's and gives each row as that dictionary (null for a column the row
    /// lacks).
    /// </summary>
    internal static class DapperRows
    {
        public static IEnumerable<IDictionary<string, object>> Query(this IDbConnection connection, string sql, object param = null,
            CommandType? commandType = null)
        {
            return SqlMapper.Query(connection, sql, param, commandType: commandType).Cast<IDictionary<string, object>>();
        }
    }
}
