// Microsoft.Data.SqlClient stand-in (hands on to PostgreSQL through Npgsql): DbDataAdapter over the
// stand-in's SqlCommand, so Fill(DataTable) / Fill(DataSet) read from the PostgreSQL server.

using System.Data;
using System.Data.Common;

namespace Microsoft.Data.SqlClient
{
    public sealed class SqlDataAdapter : DbDataAdapter
    {
        public SqlDataAdapter() { }

        public SqlDataAdapter(SqlCommand selectCommand)
        {
            SelectCommand = selectCommand;
        }

        public new SqlCommand SelectCommand
        {
            get => (SqlCommand)base.SelectCommand;
            set => base.SelectCommand = value;
        }
    }
}
