/*
 * Stand-in for SQL Server's client, System.Data.SqlClient: no SQL Server runs on these machines.
 * It holds only what the code generators call, the adapter built from a select command and a
 * connection string, and hands on to PostgreSQL through Npgsql; FillSchema is DbDataAdapter's own.
 */
using System.Data.Common;
using Npgsql;

namespace System.Data.SqlClient
{
    public class SqlDataAdapter : DbDataAdapter
    {
        public SqlDataAdapter(string selectCommandText, string selectConnectionString)
        {
            SelectCommand = new NpgsqlCommand(selectCommandText, new NpgsqlConnection(selectConnectionString));
        }
    }
}
