// Microsoft.Data.SqlClient stand-in (hands on to PostgreSQL through Npgsql): SQL Server style
// connection strings. Keywords and their synonyms are kept in SQL Server form; PgTranslation turns
// them into an Npgsql connection string when a connection opens.

using System;
using System.Collections.Generic;
using System.Data.Common;

namespace Microsoft.Data.SqlClient
{
    public sealed class SqlConnectionStringBuilder : DbConnectionStringBuilder
    {
        private const string KDataSource = "Data Source";
        private const string KInitialCatalog = "Initial Catalog";
        private const string KUserID = "User ID";
        private const string KPassword = "Password";
        private const string KIntegratedSecurity = "Integrated Security";
        private const string KConnectTimeout = "Connect Timeout";
        private const string KPersistSecurityInfo = "Persist Security Info";
        private const string KPooling = "Pooling";

        // SQL Server's synonyms -> the canonical keyword.
        private static readonly Dictionary<string, string> Synonyms =
            new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase)
            {
                { "data source", KDataSource }, { "server", KDataSource }, { "address", KDataSource },
                { "addr", KDataSource }, { "network address", KDataSource },
                { "initial catalog", KInitialCatalog }, { "database", KInitialCatalog },
                { "user id", KUserID }, { "uid", KUserID }, { "user", KUserID },
                { "password", KPassword }, { "pwd", KPassword },
                { "integrated security", KIntegratedSecurity }, { "trusted_connection", KIntegratedSecurity },
                { "connect timeout", KConnectTimeout }, { "connection timeout", KConnectTimeout },
                { "timeout", KConnectTimeout },
                { "persist security info", KPersistSecurityInfo }, { "persistsecurityinfo", KPersistSecurityInfo },
                { "pooling", KPooling },
            };

        public SqlConnectionStringBuilder() { }

        public SqlConnectionStringBuilder(string connectionString)
        {
            ConnectionString = connectionString ?? "";
        }

        private static string Canonical(string keyword) =>
            Synonyms.TryGetValue(keyword?.Trim() ?? "", out var k) ? k : keyword;

        public override object this[string keyword]
        {
            get => base[Canonical(keyword)];
            // Keywords that are neither canonical nor a listed synonym are stored as given here,
            // while the real builder throws ArgumentException for an unsupported keyword.
            set => base[Canonical(keyword)] = value;
        }

        public override bool ContainsKey(string keyword) => base.ContainsKey(Canonical(keyword));
        public override bool Remove(string keyword) => base.Remove(Canonical(keyword));
        public override bool TryGetValue(string keyword, out object value) => base.TryGetValue(Canonical(keyword), out value);

        private string GetString(string key) => TryGetValue(key, out var v) && v != null ? Convert.ToString(v) : "";

        private bool GetBool(string key, bool fallback)
        {
            if (!TryGetValue(key, out var v) || v == null) return fallback;
            if (v is bool b) return b;
            var s = Convert.ToString(v).Trim();
            // "sspi" counts as true for every boolean key here, Pooling and Persist Security Info
            // included, while the real builder accepts it only for Integrated Security.
            if (s.Equals("true", StringComparison.OrdinalIgnoreCase) || s.Equals("yes", StringComparison.OrdinalIgnoreCase)
                || s.Equals("sspi", StringComparison.OrdinalIgnoreCase)) return true;
            if (s.Equals("false", StringComparison.OrdinalIgnoreCase) || s.Equals("no", StringComparison.OrdinalIgnoreCase)) return false;
            throw new ArgumentException("Invalid value for key '" + key + "'.");
        }

        private int GetInt(string key, int fallback)
        {
            if (!TryGetValue(key, out var v) || v == null) return fallback;
            return Convert.ToInt32(v, System.Globalization.CultureInfo.InvariantCulture);
        }

        public string DataSource { get => GetString(KDataSource); set => this[KDataSource] = value; }
        public string InitialCatalog { get => GetString(KInitialCatalog); set => this[KInitialCatalog] = value; }
        public string UserID { get => GetString(KUserID); set => this[KUserID] = value; }
        public string Password { get => GetString(KPassword); set => this[KPassword] = value; }
        public bool IntegratedSecurity { get => GetBool(KIntegratedSecurity, false); set => this[KIntegratedSecurity] = value; }
        /// <summary>
        /// A negative timeout is stored without a check, while the real builder rejects it with
        /// ArgumentException. ToNpgsql later clamps the value to 0..1024.
        /// </summary>
        public int ConnectTimeout { get => GetInt(KConnectTimeout, 15); set => this[KConnectTimeout] = value; }
        public bool PersistSecurityInfo { get => GetBool(KPersistSecurityInfo, false); set => this[KPersistSecurityInfo] = value; }
        public bool Pooling { get => GetBool(KPooling, true); set => this[KPooling] = value; }
    }
}
