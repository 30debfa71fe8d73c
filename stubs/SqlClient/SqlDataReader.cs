// Microsoft.Data.SqlClient stand-in (hands on to PostgreSQL through Npgsql): a forward-only reader
// over an NpgsqlDataReader; server failures while reading come out as SqlException.

using System;
using System.Collections;
using System.Data;
using System.Data.Common;
using Npgsql;

namespace Microsoft.Data.SqlClient
{
    public sealed class SqlDataReader : DbDataReader
    {
        private readonly NpgsqlDataReader _pg;

        internal SqlDataReader(NpgsqlDataReader pg)
        {
            _pg = pg;
        }

        public override bool Read() => PgTranslation.Call(() => _pg.Read());
        public override bool NextResult() => PgTranslation.Call(() => _pg.NextResult());

        public override void Close()
        {
            if (_pg.IsClosed) return;
            PgTranslation.Call(() => _pg.Close());
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing) Close();
            base.Dispose(disposing);
        }

        public override DataTable GetSchemaTable() => PgTranslation.Call(() => _pg.GetSchemaTable());

        /// <summary>
        /// Only Read, NextResult, Close and GetSchemaTable go through PgTranslation.Call. Failures
        /// raised by these properties and the Get methods below reach callers as Npgsql's own
        /// exceptions, not as SqlException.
        /// </summary>
        public override int Depth => _pg.Depth;
        public override int FieldCount => _pg.FieldCount;
        public override bool HasRows => _pg.HasRows;
        public override bool IsClosed => _pg.IsClosed;
        public override int RecordsAffected => _pg.RecordsAffected;
        public override int VisibleFieldCount => _pg.VisibleFieldCount;

        public override object this[int ordinal] => GetValue(ordinal);
        public override object this[string name] => GetValue(GetOrdinal(name));

        public override string GetName(int ordinal) => _pg.GetName(ordinal);
        public override int GetOrdinal(string name) => _pg.GetOrdinal(name);
        public override string GetDataTypeName(int ordinal) => _pg.GetDataTypeName(ordinal);
        public override Type GetFieldType(int ordinal) => _pg.GetFieldType(ordinal);
        public override bool IsDBNull(int ordinal) => _pg.IsDBNull(ordinal);
        public override object GetValue(int ordinal) => _pg.GetValue(ordinal);
        public override int GetValues(object[] values) => _pg.GetValues(values);

        public override bool GetBoolean(int ordinal) => _pg.GetBoolean(ordinal);
        public override byte GetByte(int ordinal) => _pg.GetByte(ordinal);
        public override long GetBytes(int ordinal, long dataOffset, byte[] buffer, int bufferOffset, int length) =>
            _pg.GetBytes(ordinal, dataOffset, buffer, bufferOffset, length);
        public override char GetChar(int ordinal) => _pg.GetChar(ordinal);
        public override long GetChars(int ordinal, long dataOffset, char[] buffer, int bufferOffset, int length) =>
            _pg.GetChars(ordinal, dataOffset, buffer, bufferOffset, length);
        public override DateTime GetDateTime(int ordinal) => _pg.GetDateTime(ordinal);
        public override decimal GetDecimal(int ordinal) => _pg.GetDecimal(ordinal);
        public override double GetDouble(int ordinal) => _pg.GetDouble(ordinal);
        public override float GetFloat(int ordinal) => _pg.GetFloat(ordinal);
        public override Guid GetGuid(int ordinal) => _pg.GetGuid(ordinal);
        public override short GetInt16(int ordinal) => _pg.GetInt16(ordinal);
        public override int GetInt32(int ordinal) => _pg.GetInt32(ordinal);
        public override long GetInt64(int ordinal) => _pg.GetInt64(ordinal);
        public override string GetString(int ordinal) => _pg.GetString(ordinal);

        public override IEnumerator GetEnumerator() => new DbEnumerator(this, closeReader: false);
    }
}
