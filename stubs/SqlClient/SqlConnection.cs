// Microsoft.Data.SqlClient stand-in (hands on to PostgreSQL through Npgsql): a connection that
// takes a SQL Server connection string and opens an NpgsqlConnection with the translated one.

using System;
using System.Data;
using System.Data.Common;
using Npgsql;

namespace Microsoft.Data.SqlClient
{
    public sealed class SqlConnection : DbConnection
    {
        private string _connectionString = "";
        private SqlConnectionStringBuilder _parsed = new SqlConnectionStringBuilder();
        private readonly NpgsqlConnection _pg = new NpgsqlConnection();

        public SqlConnection() { }

        public SqlConnection(string connectionString)
        {
            ConnectionString = connectionString;
        }

        internal NpgsqlConnection Pg => _pg;

        public override string ConnectionString
        {
            get => _connectionString;
            set
            {
                if (_pg.State != ConnectionState.Closed)
                    throw new InvalidOperationException("The ConnectionString property cannot be changed while the connection is open.");
                var parsed = new SqlConnectionStringBuilder(value ?? "");
                _connectionString = value ?? "";
                _parsed = parsed;
            }
        }

        public override int ConnectionTimeout => _parsed.ConnectTimeout;

        /// <summary>The current database: the server's while open, else Initial Catalog.</summary>
        public override string Database =>
            _pg.State == ConnectionState.Open ? _pg.Database : _parsed.InitialCatalog;

        /// <summary>The Data Source as the caller gave it (SQL Server style).</summary>
        public override string DataSource => _parsed.DataSource;

        public override string ServerVersion => PgTranslation.Call(() => _pg.ServerVersion);

        public override ConnectionState State => _pg.State;

        public override void Open()
        {
            if (_pg.State != ConnectionState.Closed)
                throw new InvalidOperationException("The connection was not closed. The connection's current state is open.");
            // With no connection string set, this builds one from the settings and defaults and
            // tries the PostgreSQL server, while the real SqlConnection throws
            // InvalidOperationException because ConnectionString has not been initialized.
            _pg.ConnectionString = PgTranslation.ToNpgsql(_parsed);
            PgTranslation.Call(() => _pg.Open());
            OnStateChange(new StateChangeEventArgs(ConnectionState.Closed, ConnectionState.Open));
        }

        public override void Close()
        {
            if (_pg.State == ConnectionState.Closed) return;
            _pg.Close();
            OnStateChange(new StateChangeEventArgs(ConnectionState.Open, ConnectionState.Closed));
        }

        public override void ChangeDatabase(string databaseName)
        {
            if (string.IsNullOrWhiteSpace(databaseName))
                throw new ArgumentException("Database name is not valid.", nameof(databaseName));
            PgTranslation.Call(() => _pg.ChangeDatabase(PgTranslation.FoldIdentifier(databaseName.Trim())));
        }

        public new SqlTransaction BeginTransaction() => BeginTransaction(IsolationLevel.Unspecified);

        public new SqlTransaction BeginTransaction(IsolationLevel iso) =>
            new SqlTransaction(this, PgTranslation.Call(() =>
                iso == IsolationLevel.Unspecified ? _pg.BeginTransaction() : _pg.BeginTransaction(iso)));

        protected override DbTransaction BeginDbTransaction(IsolationLevel isolationLevel) => BeginTransaction(isolationLevel);

        public new SqlCommand CreateCommand() => new SqlCommand { Connection = this };

        protected override DbCommand CreateDbCommand() => CreateCommand();

        /// <summary>
        /// "Databases" is answered like SQL Server's collection (columns database_name, dbid,
        /// create_date; create_date is NULL, PostgreSQL keeps no creation date), from pg_database
        /// without its templates; restriction 0 is a database name. Other names go to Npgsql's
        /// GetSchema, whose collections and columns are PostgreSQL's.
        /// </summary>
        public override DataTable GetSchema(string collectionName) => GetSchema(collectionName, null);

        public override DataTable GetSchema(string collectionName, string[] restrictionValues)
        {
            if (string.Equals(collectionName, "Databases", StringComparison.OrdinalIgnoreCase))
                return GetDatabases(restrictionValues != null && restrictionValues.Length > 0 ? restrictionValues[0] : null);
            return PgTranslation.Call(() => _pg.GetSchema(collectionName, restrictionValues));
        }

        private DataTable GetDatabases(string name)
        {
            var sql = "SELECT datname::text AS database_name, oid::int4 AS dbid, NULL::timestamp AS create_date " +
                      "FROM pg_catalog.pg_database WHERE NOT datistemplate" +
                      (name == null ? "" : " AND datname = @name") + " ORDER BY datname";
            return PgTranslation.Call(() =>
            {
                using (var cmd = new NpgsqlCommand(sql, _pg))
                using (var da = new NpgsqlDataAdapter(cmd))
                {
                    if (name != null) cmd.Parameters.AddWithValue("name", PgTranslation.FoldIdentifier(name));
                    var table = new DataTable("Databases");
                    da.Fill(table);
                    return table;
                }
            });
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                Close();
                _pg.Dispose();
            }
            base.Dispose(disposing);
        }
    }
}
