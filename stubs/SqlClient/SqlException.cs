// Microsoft.Data.SqlClient stand-in (hands on to PostgreSQL through Npgsql): the exception thrown
// when the PostgreSQL server (or the connection to it) fails. Message is the server's own message
// text; InnerException is the Npgsql exception.

using System;
using System.Data.Common;
using Npgsql;

namespace Microsoft.Data.SqlClient
{
    [Serializable]
    public sealed class SqlException : DbException
    {
        private SqlException(string message, Exception inner) : base(message, inner) { }

        internal static SqlException From(Exception ex)
        {
            if (ex is SqlException sql) return sql;
            if (ex is PostgresException pg) return new SqlException(pg.MessageText, pg);
            // Npgsql wraps socket and timeout failures; give the cause's text too.
            var msg = ex.Message;
            if (ex.InnerException != null && !string.IsNullOrEmpty(ex.InnerException.Message))
                msg = msg.TrimEnd('.', ' ') + ": " + ex.InnerException.Message;
            return new SqlException(msg, ex);
        }
    }
}
