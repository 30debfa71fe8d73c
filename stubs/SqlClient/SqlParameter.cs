// Microsoft.Data.SqlClient stand-in (hands on to PostgreSQL through Npgsql): command parameters.
// Each SqlParameter becomes an NpgsqlParameter of the same name when its command runs; a type is
// passed on only when the caller set one (SqlDbType or DbType), otherwise Npgsql infers it from
// the value.

using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using Npgsql;

namespace Microsoft.Data.SqlClient
{
    public sealed class SqlParameter : DbParameter, ICloneable
    {
        private DbType? _dbType;
        private SqlDbType? _sqlDbType;
        private string _name = "";
        private string _sourceColumn = "";

        public SqlParameter() { }

        public SqlParameter(string parameterName, object value)
        {
            ParameterName = parameterName;
            Value = value;
        }

        public SqlParameter(string parameterName, SqlDbType dbType)
        {
            ParameterName = parameterName;
            SqlDbType = dbType;
        }

        public SqlParameter(string parameterName, SqlDbType dbType, int size) : this(parameterName, dbType)
        {
            Size = size;
        }

        public SqlParameter(string parameterName, SqlDbType dbType, int size, string sourceColumn) : this(parameterName, dbType, size)
        {
            SourceColumn = sourceColumn;
        }

        public override string ParameterName { get => _name; set => _name = value ?? ""; }
        public override object Value { get; set; }
        public override ParameterDirection Direction { get; set; } = ParameterDirection.Input;
        public override bool IsNullable { get; set; }
        public override int Size { get; set; }
        public override string SourceColumn { get => _sourceColumn; set => _sourceColumn = value ?? ""; }
        public override bool SourceColumnNullMapping { get; set; }
        public override DataRowVersion SourceVersion { get; set; } = DataRowVersion.Current;
        public override byte Precision { get; set; }
        public override byte Scale { get; set; }

        public override DbType DbType
        {
            get => _dbType ?? (_sqlDbType.HasValue ? ToDbType(_sqlDbType.Value) : InferDbType(Value));
            set { _dbType = value; _sqlDbType = null; }
        }

        public SqlDbType SqlDbType
        {
            get => _sqlDbType ?? ToSqlDbType(DbType);
            set { _sqlDbType = value; _dbType = null; }
        }

        public override void ResetDbType()
        {
            _dbType = null;
            _sqlDbType = null;
        }

        public object Clone()
        {
            var p = (SqlParameter)MemberwiseClone();
            if (Value is ICloneable c && !(Value is string)) p.Value = c.Clone();
            return p;
        }

        public override string ToString() => ParameterName;

        internal NpgsqlParameter ToNpgsql()
        {
            var pg = new NpgsqlParameter
            {
                ParameterName = ParameterName,
                Value = Value ?? DBNull.Value,
                Direction = Direction,
                IsNullable = IsNullable,
                Size = Size,
                Precision = Precision,
                Scale = Scale,
                SourceColumn = SourceColumn,
                SourceVersion = SourceVersion,
            };
            // SqlDbType.Variant means "any": let Npgsql infer it.
            if (_dbType.HasValue) pg.DbType = _dbType.Value;
            else if (_sqlDbType.HasValue && _sqlDbType.Value != SqlDbType.Variant) pg.DbType = ToDbType(_sqlDbType.Value);
            return pg;
        }

        // SqlDbType <-> DbType, as SQL Server's client pairs them.
        private static DbType ToDbType(SqlDbType t)
        {
            switch (t)
            {
                case SqlDbType.BigInt: return DbType.Int64;
                case SqlDbType.Binary:
                case SqlDbType.VarBinary:
                case SqlDbType.Image:
                case SqlDbType.Timestamp: return DbType.Binary;
                case SqlDbType.Bit: return DbType.Boolean;
                case SqlDbType.Char: return DbType.AnsiStringFixedLength;
                case SqlDbType.VarChar:
                case SqlDbType.Text: return DbType.AnsiString;
                case SqlDbType.NChar: return DbType.StringFixedLength;
                case SqlDbType.Date: return DbType.Date;
                case SqlDbType.DateTime:
                case SqlDbType.SmallDateTime: return DbType.DateTime;
                case SqlDbType.DateTime2: return DbType.DateTime2;
                case SqlDbType.DateTimeOffset: return DbType.DateTimeOffset;
                case SqlDbType.Decimal: return DbType.Decimal;
                case SqlDbType.Money:
                case SqlDbType.SmallMoney: return DbType.Currency;
                case SqlDbType.Float: return DbType.Double;
                case SqlDbType.Int: return DbType.Int32;
                case SqlDbType.Real: return DbType.Single;
                case SqlDbType.SmallInt: return DbType.Int16;
                case SqlDbType.TinyInt: return DbType.Byte;
                case SqlDbType.UniqueIdentifier: return DbType.Guid;
                case SqlDbType.Time: return DbType.Time;
                case SqlDbType.Xml: return DbType.Xml;
                case SqlDbType.Variant: return DbType.Object;
                default: return DbType.String; // NVarChar, NText and the rest
            }
        }

        private static SqlDbType ToSqlDbType(DbType t)
        {
            switch (t)
            {
                case DbType.Int64: return SqlDbType.BigInt;
                case DbType.Binary: return SqlDbType.VarBinary;
                case DbType.Boolean: return SqlDbType.Bit;
                case DbType.AnsiStringFixedLength: return SqlDbType.Char;
                case DbType.AnsiString: return SqlDbType.VarChar;
                case DbType.StringFixedLength: return SqlDbType.NChar;
                case DbType.Date: return SqlDbType.Date;
                case DbType.DateTime: return SqlDbType.DateTime;
                case DbType.DateTime2: return SqlDbType.DateTime2;
                case DbType.DateTimeOffset: return SqlDbType.DateTimeOffset;
                case DbType.Decimal: case DbType.VarNumeric: return SqlDbType.Decimal;
                case DbType.Currency: return SqlDbType.Money;
                case DbType.Double: return SqlDbType.Float;
                case DbType.Int32: return SqlDbType.Int;
                case DbType.Single: return SqlDbType.Real;
                case DbType.Int16: return SqlDbType.SmallInt;
                case DbType.Byte: return SqlDbType.TinyInt;
                case DbType.Guid: return SqlDbType.UniqueIdentifier;
                case DbType.Time: return SqlDbType.Time;
                case DbType.Xml: return SqlDbType.Xml;
                case DbType.Object: return SqlDbType.Variant;
                default: return SqlDbType.NVarChar;
            }
        }

        private static DbType InferDbType(object value)
        {
            switch (value)
            {
                case null: return DbType.String;
                case DBNull _: return DbType.String;
                case long _: return DbType.Int64;
                case int _: return DbType.Int32;
                case short _: return DbType.Int16;
                case byte _: return DbType.Byte;
                case bool _: return DbType.Boolean;
                case decimal _: return DbType.Decimal;
                case double _: return DbType.Double;
                case float _: return DbType.Single;
                case DateTime _: return DbType.DateTime;
                case DateTimeOffset _: return DbType.DateTimeOffset;
                case TimeSpan _: return DbType.Time;
                case Guid _: return DbType.Guid;
                case byte[] _: return DbType.Binary;
                case string _: return DbType.String;
                default: return DbType.Object;
            }
        }
    }

    public sealed class SqlParameterCollection : DbParameterCollection
    {
        private readonly List<SqlParameter> _items = new List<SqlParameter>();

        internal SqlParameterCollection() { }

        public new SqlParameter this[int index]
        {
            get => _items[index];
            set => _items[index] = value;
        }

        public new SqlParameter this[string parameterName]
        {
            get => _items[CheckedIndexOf(parameterName)];
            set => _items[CheckedIndexOf(parameterName)] = value;
        }

        public SqlParameter Add(SqlParameter value)
        {
            if (value == null) throw new ArgumentNullException(nameof(value));
            _items.Add(value);
            return value;
        }

        public override int Add(object value)
        {
            Add(Cast(value));
            return _items.Count - 1;
        }

        public SqlParameter Add(string parameterName, SqlDbType sqlDbType) => Add(new SqlParameter(parameterName, sqlDbType));

        public SqlParameter Add(string parameterName, SqlDbType sqlDbType, int size) => Add(new SqlParameter(parameterName, sqlDbType, size));

        public SqlParameter Add(string parameterName, SqlDbType sqlDbType, int size, string sourceColumn) =>
            Add(new SqlParameter(parameterName, sqlDbType, size, sourceColumn));

        public SqlParameter AddWithValue(string parameterName, object value) => Add(new SqlParameter(parameterName, value));

        public override void AddRange(Array values)
        {
            foreach (var v in values) Add(Cast(v));
        }

        public override void Clear() => _items.Clear();
        public override bool Contains(object value) => value is SqlParameter p && _items.Contains(p);
        public override bool Contains(string value) => IndexOf(value) >= 0;
        public override void CopyTo(Array array, int index) => ((ICollection)_items).CopyTo(array, index);
        public override int Count => _items.Count;
        public override IEnumerator GetEnumerator() => _items.GetEnumerator();
        public override int IndexOf(object value) => value is SqlParameter p ? _items.IndexOf(p) : -1;

        /// <summary>Matches names case-insensitively, with or without the leading '@'.</summary>
        public override int IndexOf(string parameterName)
        {
            var wanted = Bare(parameterName);
            for (int i = 0; i < _items.Count; i++)
                if (string.Equals(Bare(_items[i].ParameterName), wanted, StringComparison.OrdinalIgnoreCase)) return i;
            return -1;
        }

        public override void Insert(int index, object value) => _items.Insert(index, Cast(value));
        public override void Remove(object value) => _items.Remove(Cast(value));
        public override void RemoveAt(int index) => _items.RemoveAt(index);
        public override void RemoveAt(string parameterName) => _items.RemoveAt(CheckedIndexOf(parameterName));
        public override object SyncRoot => ((ICollection)_items).SyncRoot;
        public override bool IsFixedSize => false;
        public override bool IsReadOnly => false;
        public override bool IsSynchronized => false;

        protected override DbParameter GetParameter(int index) => _items[index];
        protected override DbParameter GetParameter(string parameterName) => _items[CheckedIndexOf(parameterName)];
        protected override void SetParameter(int index, DbParameter value) => _items[index] = Cast(value);
        protected override void SetParameter(string parameterName, DbParameter value) => _items[CheckedIndexOf(parameterName)] = Cast(value);

        private static string Bare(string name) => (name ?? "").TrimStart('@');

        private int CheckedIndexOf(string parameterName)
        {
            var i = IndexOf(parameterName);
            if (i < 0) throw new IndexOutOfRangeException("An SqlParameter with ParameterName '" + parameterName + "' is not contained by this SqlParameterCollection.");
            return i;
        }

        private static SqlParameter Cast(object value) =>
            value as SqlParameter ?? throw new InvalidCastException("The SqlParameterCollection only accepts non-null SqlParameter type objects.");
    }
}
