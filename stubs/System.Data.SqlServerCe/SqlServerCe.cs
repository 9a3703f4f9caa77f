// Stands in for SQL Server Compact (System.Data.SqlServerCe), which is native and Windows-only: the
// connection, command, parameters, data reader and engine that the code calls, handing on to
// Mono.Data.Sqlite. The SQL CE dialect the code gives is rewritten as far as SQLite needs it
// (WITH(NOLOCK), GetDate(), 0x hex literals, INFORMATION_SCHEMA.TABLES). The database password is
// not applied: SQLite here has no encryption.
using System.Collections;
using System.Collections.Generic;
using System.Data.Common;
using System.IO;
using System.Text.RegularExpressions;
using Mono.Data.Sqlite;

namespace System.Data.SqlServerCe
{
    /// <summary>
    /// Imitates SQL Server Compact's connection, engine, command, parameter and reader classes over
    /// a SQLite file. Each Execute call builds a new SQLite command from the current text and
    /// parameters, and a reader keeps that command until it is closed.
    /// </summary>
    public sealed class SqlCeConnection : IDisposable
    {
        internal readonly SqliteConnection Inner;
        private readonly string _file;

        public SqlCeConnection(string connectionString)
        {
            ConnectionString = connectionString;
            _file = DataSourceOf(connectionString);
            Inner = new SqliteConnection("Data Source=" + _file + ";Version=3");
        }

        public string ConnectionString { get; }
        public ConnectionState State => Inner.State;

        /// <summary>Like SQL CE, a database file that does not exist is not created by Open.</summary>
        public void Open()
        {
            if (!File.Exists(_file))
                throw new SqlCeException("The database file cannot be found. [ Data Source = " + _file + " ]");
            Inner.Open();
        }

        public void Close() => Inner.Close();
        public void Dispose() => Inner.Dispose();

        internal static string DataSourceOf(string connectionString)
        {
            var builder = new DbConnectionStringBuilder { ConnectionString = connectionString };
            var path = ((string)builder["Data Source"]).Trim();
            // The code joins paths with backslashes; Mono's file calls map them (MONO_IOMAP), SQLite's do not.
            return Path.DirectorySeparatorChar == '/' ? path.Replace('\\', '/') : path;
        }
    }

    public sealed class SqlCeEngine : IDisposable
    {
        private readonly string _file;

        public SqlCeEngine(string connectionString)
        {
            _file = SqlCeConnection.DataSourceOf(connectionString);
        }

        public void CreateDatabase()
        {
            if (File.Exists(_file))
                throw new SqlCeException("File already exists. [ " + _file + " ]");
            SqliteConnection.CreateFile(_file);
        }

        public void Dispose() { }
    }

    public class SqlCeException : DbException
    {
        public SqlCeException(string message) : base(message) { }
    }

    public sealed class SqlCeParameter
    {
        public SqlCeParameter(string name, object value) { ParameterName = name; Value = value; }
        public string ParameterName { get; }
        public object Value { get; set; }
    }

    public sealed class SqlCeParameterCollection : IEnumerable<SqlCeParameter>
    {
        private readonly List<SqlCeParameter> _items = new List<SqlCeParameter>();

        public SqlCeParameter AddWithValue(string name, object value)
        {
            var p = new SqlCeParameter(name, value);
            _items.Add(p);
            return p;
        }

        /// <summary>
        /// The SqlDbType argument is ignored in this stub and the value starts as DBNull, whereas
        /// SQL CE sets the parameter's type from it.
        /// </summary>
        public SqlCeParameter Add(string name, SqlDbType type) => AddWithValue(name, DBNull.Value);
        public void Clear() => _items.Clear();
        public int Count => _items.Count;
        public IEnumerator<SqlCeParameter> GetEnumerator() => _items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public sealed class SqlCeCommand : IDisposable
    {
        public SqlCeCommand() { }
        public SqlCeCommand(string commandText) { CommandText = commandText; }
        public SqlCeCommand(string commandText, SqlCeConnection connection) { CommandText = commandText; Connection = connection; }

        public string CommandText { get; set; }
        public SqlCeConnection Connection { get; set; }
        public SqlCeParameterCollection Parameters { get; } = new SqlCeParameterCollection();

        public int ExecuteNonQuery() { using (var c = Build()) return c.ExecuteNonQuery(); }
        public object ExecuteScalar() { using (var c = Build()) return c.ExecuteScalar(); }

        /// <summary>The SQLite command stays alive with its reader and goes with it.</summary>
        public SqlCeDataReader ExecuteReader()
        {
            var c = Build();
            return new SqlCeDataReader(c.ExecuteReader(CommandBehavior.Default), c);
        }

        /// <summary>
        /// Disposing does nothing in this stub, unlike SQL CE; each SQLite command is disposed by
        /// its Execute call or, for a reader, when the reader closes.
        /// </summary>
        public void Dispose() { }

        private SqliteCommand Build()
        {
            if (Connection == null) throw new InvalidOperationException("ExecuteReader: Connection property has not been initialized.");
            var c = new SqliteCommand(ToSqlite(CommandText), Connection.Inner);
            foreach (var p in Parameters)
                c.Parameters.AddWithValue(p.ParameterName, p.Value is Guid g ? g.ToString() : p.Value ?? DBNull.Value);
            return c;
        }

        private static readonly Regex Literal = new Regex("('(?:[^']|'')*')");

        /// <summary>Rewrites the SQL CE dialect outside quoted string literals.</summary>
        internal static string ToSqlite(string sql)
        {
            var parts = Literal.Split(sql);
            for (int i = 0; i < parts.Length; i += 2)
            {
                var s = Regex.Replace(parts[i], @"\bWITH\s*\(\s*NOLOCK\s*\)", "", RegexOptions.IgnoreCase);
                s = Regex.Replace(s, @"\bGetDate\s*\(\s*\)", "CURRENT_TIMESTAMP", RegexOptions.IgnoreCase);
                s = Regex.Replace(s, @"\b0x([0-9A-Fa-f]*)", "X'$1'");
                s = Regex.Replace(s, @"\bINFORMATION_SCHEMA\.TABLES\b",
                    "(SELECT name COLLATE NOCASE AS TABLE_NAME FROM sqlite_master WHERE type = 'table')", RegexOptions.IgnoreCase);
                parts[i] = s;
            }
            return string.Concat(parts);
        }
    }

    /// <summary>
    /// Reads through a SQLite reader. SQL CE gives 32-bit integers for int/integer columns and
    /// integer literals, so SQLite's 64-bit integers come back as Int32 unless declared bigint.
    /// </summary>
    public sealed class SqlCeDataReader : DbDataReader
    {
        private readonly SqliteDataReader _r;
        private readonly SqliteCommand _cmd;

        internal SqlCeDataReader(SqliteDataReader reader, SqliteCommand cmd) { _r = reader; _cmd = cmd; }

        public override object GetValue(int i)
        {
            var v = _r.GetValue(i);
            if (v is long l && l >= int.MinValue && l <= int.MaxValue
                && !string.Equals(_r.GetDataTypeName(i), "bigint", StringComparison.OrdinalIgnoreCase))
                return (int)l;
            return v;
        }

        public override object this[int i] => GetValue(i);
        public override object this[string name] => GetValue(GetOrdinal(name));
        public override bool Read() => _r.Read();
        public override bool NextResult() => _r.NextResult();
        public override void Close() { _r.Close(); _cmd.Dispose(); }
        protected override void Dispose(bool disposing) { if (disposing) Close(); base.Dispose(disposing); }
        public override int Depth => _r.Depth;
        public override int FieldCount => _r.FieldCount;
        public override bool HasRows => _r.HasRows;
        public override bool IsClosed => _r.IsClosed;
        public override int RecordsAffected => _r.RecordsAffected;
        public override bool GetBoolean(int i) => _r.GetBoolean(i);
        public override byte GetByte(int i) => _r.GetByte(i);
        public override long GetBytes(int i, long fieldOffset, byte[] buffer, int bufferOffset, int length) => _r.GetBytes(i, fieldOffset, buffer, bufferOffset, length);
        public override char GetChar(int i) => _r.GetChar(i);
        public override long GetChars(int i, long fieldOffset, char[] buffer, int bufferOffset, int length) => _r.GetChars(i, fieldOffset, buffer, bufferOffset, length);
        public override string GetDataTypeName(int i) => _r.GetDataTypeName(i);
        public override DateTime GetDateTime(int i) => _r.GetDateTime(i);
        public override decimal GetDecimal(int i) => _r.GetDecimal(i);
        public override double GetDouble(int i) => _r.GetDouble(i);
        public override Type GetFieldType(int i) => _r.GetFieldType(i);
        public override float GetFloat(int i) => _r.GetFloat(i);
        public override Guid GetGuid(int i) => _r.GetGuid(i);
        public override short GetInt16(int i) => _r.GetInt16(i);
        public override int GetInt32(int i) => _r.GetInt32(i);
        public override long GetInt64(int i) => _r.GetInt64(i);
        public override string GetName(int i) => _r.GetName(i);
        public override int GetOrdinal(string name) => _r.GetOrdinal(name);
        public override string GetString(int i) => _r.GetString(i);
        public override bool IsDBNull(int i) => _r.IsDBNull(i);
        public override int GetValues(object[] values)
        {
            int n = Math.Min(values.Length, FieldCount);
            for (int i = 0; i < n; i++) values[i] = GetValue(i);
            return n;
        }
        public override IEnumerator GetEnumerator() => new DbEnumerator(this);
    }
}
