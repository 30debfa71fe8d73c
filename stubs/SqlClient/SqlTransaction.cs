// Microsoft.Data.SqlClient stand-in (hands on to PostgreSQL through Npgsql): a transaction on a
// SqlConnection, carried out by an NpgsqlTransaction.

using System.Data;
using System.Data.Common;
using Npgsql;

namespace Microsoft.Data.SqlClient
{
    /// <summary>
    /// Wraps an NpgsqlTransaction: server or I/O failures in commit or rollback become
    /// SqlException, and Connection is null once it completes.
    /// </summary>
    public sealed class SqlTransaction : DbTransaction
    {
        private readonly SqlConnection _connection;

        internal SqlTransaction(SqlConnection connection, NpgsqlTransaction pg)
        {
            _connection = connection;
            Pg = pg;
        }

        internal NpgsqlTransaction Pg { get; }

        public new SqlConnection Connection => Pg.IsCompleted ? null : _connection;

        protected override DbConnection DbConnection => Connection;

        public override IsolationLevel IsolationLevel => Pg.IsolationLevel;

        public override void Commit() => PgTranslation.Call(() => Pg.Commit());

        public override void Rollback() => PgTranslation.Call(() => Pg.Rollback());

        protected override void Dispose(bool disposing)
        {
            if (disposing) Pg.Dispose();
            base.Dispose(disposing);
        }
    }
}
