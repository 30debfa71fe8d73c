// Microsoft.Data.SqlClient stand-in: this assembly is NOT Microsoft's SQL Server client. It is a
// small stand-in of the same name whose types hand every call on to a PostgreSQL server through
// Npgsql 4.1.3.1; every result comes from that server.
//
// This file is the one place where SQL Server usage is mapped to PostgreSQL:
//   * settings (environment variables),
//   * SQL Server connection strings -> Npgsql connection strings,
//   * the T-SQL statements the framework issues -> PostgreSQL statements.

using System;
using System.Collections.Generic;
using System.Data.Common;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using Npgsql;

namespace Microsoft.Data.SqlClient
{
    /// <summary>Settings and SQL Server -> PostgreSQL mapping used by the stand-in.</summary>
    internal static class PgTranslation
    {
        // ---------------------------------------------------------------- settings
        // STRATAFRAME_PG_HOST      host that stands for the local SQL Server (default 127.0.0.1)
        // STRATAFRAME_PG_PORT      its port (default 5432)
        // STRATAFRAME_PG_USER      role used for Integrated Security=True/SSPI (default postgres)
        // STRATAFRAME_PG_PASSWORD  that role's password (default postgres)

        internal static string PgHost => Env("STRATAFRAME_PG_HOST", "127.0.0.1");
        internal static int PgPort => int.TryParse(Env("STRATAFRAME_PG_PORT", "5432"), out var p) ? p : 5432;
        internal static string PgUser => Env("STRATAFRAME_PG_USER", "postgres");
        internal static string PgPassword => Env("STRATAFRAME_PG_PASSWORD", "postgres");

        /// <summary>Database used when the connection string names none (SQL Server's master).</summary>
        internal const string DefaultDatabase = "postgres";

        private static string Env(string name, string fallback)
        {
            var v = Environment.GetEnvironmentVariable(name);
            return string.IsNullOrWhiteSpace(v) ? fallback : v.Trim();
        }

        // ---------------------------------------------------------------- connection strings
        // Data Source / Server  -> Host (+ Port)   "(local)", ".", "localhost", "127.0.0.1", this
        //                                          machine's name and "(localdb)\..." mean
        //                                          STRATAFRAME_PG_HOST:STRATAFRAME_PG_PORT; a
        //                                          "tcp:" prefix is dropped, "host,port" gives the
        //                                          port, and a "\INSTANCE" suffix is dropped
        //                                          (PostgreSQL has no named instances).
        // Initial Catalog       -> Database        folded to lower case, as bracketed identifiers
        //                                          are (see TranslateSql); empty -> "postgres".
        // User ID / Password    -> Username / Password
        // Integrated Security   -> Username/Password = STRATAFRAME_PG_USER / STRATAFRAME_PG_PASSWORD
        // Connect Timeout       -> Timeout         (Npgsql allows 0..1024 seconds)
        // Persist Security Info -> Persist Security Info
        // Pooling               -> Pooling
        // Other keywords are ignored.

        internal static string ToNpgsql(SqlConnectionStringBuilder sql)
        {
            var pg = new NpgsqlConnectionStringBuilder();

            MapDataSource(sql.DataSource, out var host, out var port);
            pg.Host = host;
            pg.Port = port;

            pg.Database = string.IsNullOrWhiteSpace(sql.InitialCatalog)
                ? DefaultDatabase
                : FoldIdentifier(sql.InitialCatalog.Trim());

            if (sql.IntegratedSecurity)
            {
                pg.Username = PgUser;
                pg.Password = PgPassword;
            }
            else
            {
                pg.Username = sql.UserID;
                pg.Password = sql.Password;
            }

            pg.Timeout = Math.Max(0, Math.Min(1024, sql.ConnectTimeout));
            pg.PersistSecurityInfo = sql.PersistSecurityInfo;
            pg.Pooling = sql.Pooling;
            return pg.ConnectionString;
        }

        internal static void MapDataSource(string dataSource, out string host, out int port)
        {
            host = PgHost;
            port = PgPort;
            var ds = (dataSource ?? "").Trim();
            if (ds.StartsWith("tcp:", StringComparison.OrdinalIgnoreCase)) ds = ds.Substring(4);

            var comma = ds.LastIndexOf(',');
            if (comma >= 0)
            {
                if (int.TryParse(ds.Substring(comma + 1).Trim(), out var p)) port = p;
                ds = ds.Substring(0, comma).Trim();
            }
            if (ds.StartsWith("(localdb)", StringComparison.OrdinalIgnoreCase)) return;
            var slash = ds.IndexOf('\\');
            if (slash >= 0) ds = ds.Substring(0, slash).Trim();

            if (!IsLocalName(ds)) host = ds;
        }

        internal static bool IsLocalName(string name)
        {
            if (string.IsNullOrEmpty(name)) return true;
            foreach (var local in new[] { "(local)", ".", "localhost", "127.0.0.1", Environment.MachineName })
                if (string.Equals(name, local, StringComparison.OrdinalIgnoreCase)) return true;
            try
            {
                if (string.Equals(name, Dns.GetHostName(), StringComparison.OrdinalIgnoreCase)) return true;
            }
            catch (Exception) { }
            return false;
        }

        /// <summary>
        /// SQL Server identifiers are case-insensitive; PostgreSQL folds unquoted ones to lower case.
        /// Bracketed identifiers and Initial Catalog are folded the same way so that [Customers],
        /// Customers and CUSTOMERS all name one object, as on SQL Server.
        /// </summary>
        internal static string FoldIdentifier(string name) => name.ToLowerInvariant();

        // ---------------------------------------------------------------- SQL text
        // The statements the framework sends (DBEngine/SQL/SQLStructure.vb):
        //   CREATE DATABASE [name]  -> CREATE DATABASE "name"
        //   DROP DATABASE [name]    -> DROP DATABASE "name"   (idle pooled connections of this
        //                              process are cleared first, since PostgreSQL refuses to drop
        //                              a database that any session still uses)
        // and, in general, a T-SQL bracketed identifier [a b] (with ]] for ]) becomes the quoted
        // identifier "a b", folded to lower case, outside string literals, quoted identifiers and
        // comments. Everything else, @name parameters included (Npgsql 4 binds them itself), is
        // passed on unchanged. Listing databases (SqlConnection.GetSchema("Databases")) is mapped in
        // SqlConnection.GetSchema to a pg_database query; checking a login is SqlConnection.Open.

        private static readonly Regex DropDatabase =
            new Regex(@"^\s*DROP\s+DATABASE\s", RegexOptions.IgnoreCase | RegexOptions.CultureInvariant);

        internal static bool IsDropDatabase(string sql) => sql != null && DropDatabase.IsMatch(sql);

        // SCOPE_IDENTITY(), which the business layer reads after inserting a row with an
        // auto-incremented key, becomes lastval(): the value that the insert's serial column took.
        private static readonly Regex ScopeIdentity =
            new Regex(@"\bSCOPE_IDENTITY\s*\(\s*\)", RegexOptions.IgnoreCase | RegexOptions.CultureInvariant);

        internal static string TranslateSql(string sql)
        {
            if (string.IsNullOrEmpty(sql)) return sql;
            sql = ScopeIdentity.Replace(sql, "lastval()");
            if (sql.IndexOf('[') < 0) return sql;

            var sb = new StringBuilder(sql.Length);
            int i = 0;
            while (i < sql.Length)
            {
                char c = sql[i];
                if (c == '\'' || c == '"')
                {
                    int end = SkipQuoted(sql, i, c);
                    sb.Append(sql, i, end - i);
                    i = end;
                }
                else if (c == '-' && i + 1 < sql.Length && sql[i + 1] == '-')
                {
                    int end = sql.IndexOf('\n', i);
                    if (end < 0) end = sql.Length;
                    sb.Append(sql, i, end - i);
                    i = end;
                }
                else if (c == '/' && i + 1 < sql.Length && sql[i + 1] == '*')
                {
                    int end = sql.IndexOf("*/", i + 2, StringComparison.Ordinal);
                    end = end < 0 ? sql.Length : end + 2;
                    sb.Append(sql, i, end - i);
                    i = end;
                }
                else if (c == '[' && TryReadBracketed(sql, i, out var name, out var next))
                {
                    sb.Append('"').Append(FoldIdentifier(name).Replace("\"", "\"\"")).Append('"');
                    i = next;
                }
                else
                {
                    sb.Append(c);
                    i++;
                }
            }
            return sb.ToString();
        }

        // Returns the index just after a '...' or "..." run (a doubled quote stays inside).
        private static int SkipQuoted(string sql, int start, char quote)
        {
            int i = start + 1;
            while (i < sql.Length)
            {
                if (sql[i] == quote)
                {
                    if (i + 1 < sql.Length && sql[i + 1] == quote) { i += 2; continue; }
                    return i + 1;
                }
                i++;
            }
            return sql.Length;
        }

        // [name] with ]] standing for ]; a name that starts with a digit is left alone.
        private static bool TryReadBracketed(string sql, int start, out string name, out int next)
        {
            name = null;
            next = start;
            var sb = new StringBuilder();
            int i = start + 1;
            while (i < sql.Length)
            {
                if (sql[i] == ']')
                {
                    if (i + 1 < sql.Length && sql[i + 1] == ']') { sb.Append(']'); i += 2; continue; }
                    if (sb.Length == 0 || char.IsDigit(sb[0])) return false;
                    name = sb.ToString();
                    next = i + 1;
                    return true;
                }
                sb.Append(sql[i]);
                i++;
            }
            return false;
        }

        // ---------------------------------------------------------------- errors
        /// <summary>Runs a call on Npgsql and turns its failures into SqlException.</summary>
        internal static T Call<T>(Func<T> call)
        {
            try { return call(); }
            catch (Exception ex) when (IsServerOrIoFailure(ex)) { throw SqlException.From(ex); }
        }

        internal static void Call(Action call)
        {
            try { call(); }
            catch (Exception ex) when (IsServerOrIoFailure(ex)) { throw SqlException.From(ex); }
        }

        private static bool IsServerOrIoFailure(Exception ex) =>
            ex is NpgsqlException || ex is System.Net.Sockets.SocketException || ex is System.IO.IOException
            || ex is TimeoutException;
    }
}
