// Stand-in for System.Data.OleDb with the Jet provider (the Access engine), which is Windows-only.
// Holds only the members the code calls and hands the SQL to Microsoft.Data.Sqlite: the
// connection string's Data Source is the database file, kept in SQLite's format. As Jet does,
// the adapter opens and closes the connection around Fill, "?" placeholders are bound by
// position, and text compares without regard to case.
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Text;
using Microsoft.Data.Sqlite;

namespace System.Data.OleDb
{
    public sealed class OleDbConnection : IDisposable
    {
        internal readonly SqliteConnection Sqlite;

        public OleDbConnection(string connectionString)
        {
            var given = new DbConnectionStringBuilder { ConnectionString = connectionString };
            // ReadWrite, not ReadWriteCreate: a missing database file is an error.
            var builder = new SqliteConnectionStringBuilder
            {
                DataSource = (string)given["Data Source"],
                Mode = SqliteOpenMode.ReadWrite
            };
            Sqlite = new SqliteConnection(builder.ToString());
            // Text columns compare with BINARY unless told otherwise; Jet compares without case.
            Sqlite.CreateCollation("BINARY", (a, b) => string.Compare(a, b, StringComparison.OrdinalIgnoreCase));
        }

        public void Close() => Sqlite.Close();

        public void Dispose() => Sqlite.Dispose();
    }

    public sealed class OleDbParameterCollection
    {
        internal readonly List<object> Values = new List<object>();

        // The name is ignored: OLE DB binds "?" placeholders by position.
        public void AddWithValue(string parameterName, object value) => Values.Add(value);
    }

    public sealed class OleDbCommand
    {
        private readonly string commandText;

        public OleDbCommand(string cmdText, OleDbConnection connection)
        {
            commandText = cmdText;
            Connection = connection;
        }

        internal OleDbConnection Connection { get; }

        public OleDbParameterCollection Parameters { get; } = new OleDbParameterCollection();

        // Microsoft.Data.Sqlite cannot bind a bare "?", so the n-th one outside quotes becomes "?n".
        internal SqliteCommand ToSqlite()
        {
            var sql = new StringBuilder();
            char quote = '\0';
            int n = 0;
            foreach (char c in commandText)
            {
                if (quote == '\0' && (c == '\'' || c == '"')) quote = c;
                else if (c == quote) quote = '\0';
                sql.Append(c);
                if (c == '?' && quote == '\0') sql.Append(++n);
            }
            var command = new SqliteCommand(sql.ToString(), Connection.Sqlite);
            for (int i = 0; i < Parameters.Values.Count; i++)
                command.Parameters.AddWithValue("?" + (i + 1), Parameters.Values[i] ?? DBNull.Value);
            return command;
        }
    }

    public sealed class OleDbDataAdapter
    {
        public OleDbDataAdapter()
        {
        }

        public OleDbDataAdapter(string selectCommandText, OleDbConnection selectConnection)
        {
            SelectCommand = new OleDbCommand(selectCommandText, selectConnection);
        }

        public OleDbCommand SelectCommand { get; set; }

        public int Fill(DataTable dataTable)
        {
            var connection = SelectCommand.Connection.Sqlite;
            bool wasClosed = connection.State != ConnectionState.Open;
            if (wasClosed) connection.Open();
            try
            {
                using (var command = SelectCommand.ToSqlite())
                using (var reader = command.ExecuteReader())
                {
                    dataTable.Load(reader);
                }
                return dataTable.Rows.Count;
            }
            finally
            {
                if (wasClosed) connection.Close();
            }
        }

        // A statement that returns no rows (DELETE, UPDATE) runs and adds no table.
        public int Fill(DataSet dataSet)
        {
            var table = new DataTable("Table");
            int rows = Fill(table);
            if (table.Columns.Count > 0) dataSet.Tables.Add(table);
            return rows;
        }
    }
}
