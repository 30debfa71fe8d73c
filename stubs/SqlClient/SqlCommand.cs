// Microsoft.Data.SqlClient stand-in (hands on to PostgreSQL through Npgsql): a command whose text
// goes through PgTranslation.TranslateSql and then runs as an NpgsqlCommand on the connection's
// NpgsqlConnection. @name parameters are bound by Npgsql itself.

using System;
using System.Data;
using System.Data.Common;
using Npgsql;

namespace Microsoft.Data.SqlClient
{
    public sealed class SqlCommand : DbCommand
    {
        private readonly SqlParameterCollection _parameters = new SqlParameterCollection();
        private int _commandTimeout = 30;

        public SqlCommand() { }
        public SqlCommand(string cmdText) { CommandText = cmdText; }
        public SqlCommand(string cmdText, SqlConnection connection) { CommandText = cmdText; Connection = connection; }

        public override string CommandText { get; set; } = "";

        public override int CommandTimeout
        {
            get => _commandTimeout;
            set
            {
                if (value < 0) throw new ArgumentException("Invalid CommandTimeout value " + value + "; the value must be >= 0.");
                _commandTimeout = value;
            }
        }

        public override CommandType CommandType { get; set; } = CommandType.Text;
        public override bool DesignTimeVisible { get; set; } = true;
        public override UpdateRowSource UpdatedRowSource { get; set; } = UpdateRowSource.Both;

        public new SqlConnection Connection { get; set; }
        protected override DbConnection DbConnection
        {
            get => Connection;
            set => Connection = (SqlConnection)value;
        }

        public new SqlTransaction Transaction { get; set; }
        protected override DbTransaction DbTransaction
        {
            get => Transaction;
            set => Transaction = (SqlTransaction)value;
        }

        public new SqlParameterCollection Parameters => _parameters;
        protected override DbParameterCollection DbParameterCollection => _parameters;

        public new SqlParameter CreateParameter() => new SqlParameter();
        protected override DbParameter CreateDbParameter() => CreateParameter();

        private NpgsqlCommand _running;

        /// <summary>Builds the NpgsqlCommand that carries out this command.</summary>
        private NpgsqlCommand BuildPg()
        {
            // Both messages name ExecuteReader whichever method called BuildPg, while the real
            // SqlCommand names the calling method, such as ExecuteNonQuery or ExecuteScalar.
            if (Connection == null)
                throw new InvalidOperationException("ExecuteReader: Connection property has not been initialized.");
            if (Connection.State != ConnectionState.Open)
                throw new InvalidOperationException("ExecuteReader requires an open and available Connection. The connection's current state is " + Connection.State + ".");

            var text = CommandText ?? "";
            if (CommandType == CommandType.Text)
            {
                if (PgTranslation.IsDropDatabase(text)) NpgsqlConnection.ClearAllPools();
                text = PgTranslation.TranslateSql(text);
            }

            // The transaction is passed on unchecked. A command with no Transaction on a
            // connection that has a pending transaction, or a Transaction from another connection,
            // raises no error here, while the real SqlCommand rejects both with
            // InvalidOperationException.
            var pg = new NpgsqlCommand(text, Connection.Pg)
            {
                CommandType = CommandType,
                CommandTimeout = CommandTimeout,
                Transaction = Transaction?.Pg,
            };
            foreach (SqlParameter p in _parameters)
                pg.Parameters.Add(p.ToNpgsql());
            _running = pg;
            return pg;
        }

        public override int ExecuteNonQuery()
        {
            var pg = BuildPg();
            return PgTranslation.Call(() => pg.ExecuteNonQuery());
        }

        public override object ExecuteScalar()
        {
            var pg = BuildPg();
            return PgTranslation.Call(() => pg.ExecuteScalar());
        }

        public new SqlDataReader ExecuteReader() => ExecuteReader(CommandBehavior.Default);

        public new SqlDataReader ExecuteReader(CommandBehavior behavior)
        {
            var pg = BuildPg();
            var reader = PgTranslation.Call(() => pg.ExecuteReader(behavior));
            return new SqlDataReader(reader);
        }

        protected override DbDataReader ExecuteDbDataReader(CommandBehavior behavior) => ExecuteReader(behavior);

        /// <summary>
        /// Prepare has an empty body in this stub, so nothing is validated or prepared, while the
        /// real SqlCommand checks the connection and can prepare the statement on the server.
        /// </summary>
        public override void Prepare() { }

        public override void Cancel() => _running?.Cancel();
    }
}
