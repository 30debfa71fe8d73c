// Microsoft.Data.SqlClient stand-in (hands on to PostgreSQL through Npgsql): command parameters.
// Each SqlParameter becomes an NpgsqlParameter of the same name when its command runs; a type is
// passed on only when the caller set a DbType, otherwise Npgsql infers it from the value.

using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using Npgsql;

namespace Microsoft.Data.SqlClient
{
    /// <summary>
    /// Holds a parameter's settings as plain properties and copies them into an NpgsqlParameter in
    /// ToNpgsql when its command runs; it has no SqlDbType property, and DbType reads Object until
    /// a caller sets it, whereas Microsoft.Data.SqlClient infers DbType from Value and gives String
    /// when no value is set.
    /// </summary>
    public sealed class SqlParameter : DbParameter
    {
        private DbType? _dbType;
        private string _name = "";
        private string _sourceColumn = "";

        public SqlParameter() { }

        public SqlParameter(string parameterName, object value)
        {
            ParameterName = parameterName;
            Value = value;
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
            get => _dbType ?? DbType.Object;
            set => _dbType = value;
        }

        public override void ResetDbType() => _dbType = null;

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
            if (_dbType.HasValue) pg.DbType = _dbType.Value;
            return pg;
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
            // Only null is refused here; the real collection also throws ArgumentException when
            // the parameter already belongs to this or another SqlParameterCollection, while this
            // stub lets the same object be added more than once.
            if (value == null) throw new ArgumentNullException(nameof(value));
            _items.Add(value);
            return value;
        }

        public override int Add(object value)
        {
            Add(Cast(value));
            return _items.Count - 1;
        }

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
