// Microsoft.Data.SqlClient stand-in (hands on to PostgreSQL through Npgsql): the server enumerator.
// Instead of broadcasting for SQL Servers it tries the one PostgreSQL server named by
// STRATAFRAME_PG_HOST / STRATAFRAME_PG_PORT and lists it when a connection there succeeds.

using System;
using System.Data;
using System.Data.Common;
using System.Net.Sockets;
using Microsoft.Data.SqlClient;
using Npgsql;

namespace Microsoft.Data.Sql
{
    public sealed class SqlDataSourceEnumerator : DbDataSourceEnumerator
    {
        public static SqlDataSourceEnumerator Instance { get; } = new SqlDataSourceEnumerator();

        private SqlDataSourceEnumerator() { }

        /// <summary>
        /// Columns ServerName, InstanceName, IsClustered, Version (all strings, as SQL Server's).
        /// One row when the PostgreSQL server answers: ServerName is this machine's name when the
        /// setting names a local host (the stand-in maps that name back to the setting), else the
        /// host; InstanceName is NULL (the default instance); IsClustered "No"; Version is the
        /// server's own version, or NULL when the Integrated Security login is refused. No row
        /// when nothing listens there.
        /// </summary>
        public override DataTable GetDataSources()
        {
            var table = new DataTable("SqlDataSources") { Locale = System.Globalization.CultureInfo.InvariantCulture };
            table.Columns.Add("ServerName", typeof(string));
            table.Columns.Add("InstanceName", typeof(string));
            table.Columns.Add("IsClustered", typeof(string));
            table.Columns.Add("Version", typeof(string));

            var host = PgTranslation.PgHost;
            var port = PgTranslation.PgPort;
            if (!Listens(host, port)) return table;

            object version = DBNull.Value;
            try
            {
                var csb = new SqlConnectionStringBuilder { IntegratedSecurity = true, ConnectTimeout = 5, Pooling = false };
                using (var conn = new NpgsqlConnection(PgTranslation.ToNpgsql(csb)))
                {
                    conn.Open();
                    version = conn.ServerVersion;
                }
            }
            catch (Exception ex) when (ex is NpgsqlException || ex is SocketException || ex is TimeoutException) { }

            var name = PgTranslation.IsLocalName(host) ? Environment.MachineName : port != 5432 ? host + "," + port : host;
            table.Rows.Add(name, DBNull.Value, "No", version);
            return table;
        }

        private static bool Listens(string host, int port)
        {
            try
            {
                using (var client = new TcpClient())
                {
                    // A plain connect: on this machine's loopback it answers or is refused at once
                    // (Mono's asynchronous connect did not always signal its wait handle).
                    client.Connect(host, port);
                    return client.Connected;
                }
            }
            catch (SocketException) { return false; }
            catch (ArgumentException) { return false; }
        }
    }
}
