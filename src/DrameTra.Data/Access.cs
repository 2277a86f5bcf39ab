/*
 * Wraps one lazily created ADO.NET connection, either SqlClient or OLE DB depending on
 * DataAccessInternalTechnique, and runs scalar queries, full-table reads, row reads, inserts,
 * deletes, stored procedures and BLOB downloads through it. Every public operation obtains the
 * shared connection from DatabaseConnection, which reopens it when closed; operations then either
 * close it through CloseGlobalDBConn or dispose it in a using block. A disposed connection is
 * still kept in the field and reopened by the next call. Identifiers are bracket-quoted by
 * QuoteIdentifier, and string inputs containing a single quote are rejected before SQL is built.
 * Failures are rethrown as the exception returned by DataAccessErrorHandler.FormatException with a
 * short description of the operation.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using System.Text;

namespace DrameTra.Data
{
    public class Access : IAccess, IDisposable
    {
        /// <summary>
        /// Selects the provider for both the connection and each command; set it before the first
        /// database call, because the connection's type is fixed when it is first created while
        /// later casts follow the current value.
        /// </summary>
        eDataAccessInternalTechnique _dataAccessInternalTechnique;
        public eDataAccessInternalTechnique DataAccessInternalTechnique
        {
            get { return _dataAccessInternalTechnique; }
            set { _dataAccessInternalTechnique = value; }
        }

        /// <summary>
        /// Shared by all methods; created on first use and, once created, never set back to null,
        /// so later calls reuse the same object.
        /// </summary>
        IDbConnection _dbConnection = null;
        string _connectionString = "";

        public Access(string ConnectionString)
        {
            this._connectionString = ConnectionString;
            // SqlClient is the default; OLE DB is used only when the property is changed
            // afterwards.
            DataAccessInternalTechnique = eDataAccessInternalTechnique.eUseSQLClient;
        }

        /// <summary>
        /// Returns the shared connection in the Open state, creating it of the provider type chosen
        /// at that moment if none exists yet.
        /// </summary>
        IDbConnection DatabaseConnection()
        {
            try
            {
                if (_dbConnection == null)
                {
                    if (DataAccessInternalTechnique == eDataAccessInternalTechnique.eUseOLEDB)
                        _dbConnection = new System.Data.OleDb.OleDbConnection();
                    else
                        _dbConnection = new SqlConnection();

                    _dbConnection.ConnectionString = this._connectionString;
                }
                //Put this to handle reopen connection after timeout
                if (_dbConnection.State != ConnectionState.Open)
                {
                    // Disposing a SqlConnection clears its ConnectionString, and methods below
                    // dispose the shared connection through using blocks, so the string is
                    // reassigned before every reopen.
                    _dbConnection.ConnectionString = this._connectionString; //This is done because if we do not set the ConnectionString again we get an Exception...
                    _dbConnection.Open();
                }

                return _dbConnection;
            }
            catch (Exception ex)
            {
                // Creation or open failures, such as a bad connection string or an unreachable
                // server, surface as the formatted exception rather than the provider's own.
                throw DataAccessErrorHandler.FormatException(ex, "connecting to the database.");
            }

        }

        /// <summary>
        /// Get a single value as a string
        /// </summary>
        /// <param name="SQL">An SQL that returns a single value</param>
        /// <returns>A string value</returns>
        public string GetScalarValue(string SQL)
        {
            // An empty parameter name means no parameter is validated or added, so the SQL runs as
            // given.
            return (GetScalarValue(SQL, "", null));
        }

        /// <summary>
        /// Runs the SQL and returns the first column of the first row as a string, or null when
        /// ExecuteScalar yields null (no rows). A database NULL arrives as DBNull, whose ToString
        /// gives an empty string. When parameterName is given, parameterValue must be non-null
        /// because ToString is called on it for the quote check.
        /// </summary>
        public string GetScalarValue(string SQL, string parameterName = "", object parameterValue = null)
        {
            if (parameterName != "")
            {
                AssertSQLInjectionNotPossible(parameterName);
                AssertSQLInjectionNotPossible(parameterValue.ToString());
            }

            IDbCommand cmd = null;
            try
            {
                if (DataAccessInternalTechnique == eDataAccessInternalTechnique.eUseOLEDB)
                    cmd = new System.Data.OleDb.OleDbCommand(SQL, (System.Data.OleDb.OleDbConnection)DatabaseConnection());
                else
                    cmd = new SqlCommand(SQL, (SqlConnection)DatabaseConnection());

                if (parameterName != "")
                {
                    AddParameter(cmd, parameterName, parameterValue);
                }

                object v = cmd.ExecuteScalar();
                if (v == null)
                    return (null);

                return (v.ToString());
            }
            catch (Exception ex)
            { throw DataAccessErrorHandler.FormatException(ex, "Retrieving a value"); }
            finally
            {
                cmd = null;
                // Closes but does not dispose the shared connection, so the next call can reopen
                // the same object.
                CloseGlobalDBConn();
            }
        }

        /// <summary>
        /// Reads every row of tableName ordered by its id column into a rows-by-columns array of
        /// strings; the table must have a column named id. Example: a table with 3 rows and 2
        /// columns yields object[3, 2] with ret[1, 0] holding the second row's first value.
        /// </summary>
        public object[,] GetDataObjectArray(string tableName)
        {
            AssertSQLInjectionNotPossible(tableName);

            //Get Data
            try
            {
                object[,] ret = null;

                // Both DatabaseConnection calls return the same shared instance, so the adapter
                // uses the connection that this using block disposes at the end.
                using (IDbConnection connection = DatabaseConnection())
                {
                    DataSet ds = new DataSet("EvdaviaCommunityDataSet");
                    DataTable dt = new DataTable("requesteddata");
                    ds.Tables.Add(dt);

                    // Fill the DataSet.
                    string query = string.Format("SELECT * FROM {0} Order By id", QuoteIdentifier(tableName));
                    IDataAdapter adapter = null;

                    if (DataAccessInternalTechnique == eDataAccessInternalTechnique.eUseOLEDB)
                    {
                        adapter = new System.Data.OleDb.OleDbDataAdapter(query, (System.Data.OleDb.OleDbConnection)DatabaseConnection());
                        ((System.Data.OleDb.OleDbDataAdapter)adapter).Fill(ds, "requesteddata");
                    }
                    else
                    {
                        adapter = new System.Data.SqlClient.SqlDataAdapter(query, (System.Data.SqlClient.SqlConnection)DatabaseConnection());

                        ((System.Data.SqlClient.SqlDataAdapter)adapter).Fill(ds, "requesteddata");

                    }

                    // Sized from the filled table, so an empty table gives a zero-row array rather
                    // than null.
                    ret = new object[dt.Rows.Count, dt.Columns.Count];

                    //Put Data in array
                    object[] itmArray = null;
                    int ai = 0;
                    int aj = 0;
                    foreach (DataRow dtRow in dt.Rows)
                    {
                        itmArray = dtRow.ItemArray;
                        ai = 0;
                        foreach (object itm in itmArray)
                        {
                            // Every value is stored as its string form; a database NULL becomes an
                            // empty string through DBNull.ToString.
                            ret[aj, ai] = itm.ToString();
                            ai++;
                        }
                        aj++;
                    }
                    connection.Dispose();
                }
                return (ret);
            }
            catch (Exception ex)
            {
                throw DataAccessErrorHandler.FormatException(ex, "retrieving array of data.");
            }
        }

        /// <summary>
        /// Returns one List&lt;object&gt; per row, each holding the row's field values in column
        /// order, wrapped in an outer List&lt;object&gt;; no rows gives an empty list. The same
        /// non-null requirement on parameterValue applies as in GetScalarValue.
        /// </summary>
        public List<object> RetrieveDataWithDataReader(string SQL, string parameterName = "", object parameterValue = null)
        {
            if (parameterName != "")
            {
                AssertSQLInjectionNotPossible(parameterName);
                AssertSQLInjectionNotPossible(parameterValue.ToString());
            }

            try
            {
                using (IDbConnection connection = DatabaseConnection())
                {
                    IDbCommand ic = null;

                    if (DataAccessInternalTechnique == eDataAccessInternalTechnique.eUseOLEDB)
                        ic = new System.Data.OleDb.OleDbCommand(SQL, (System.Data.OleDb.OleDbConnection)connection);
                    else
                        ic = new SqlCommand(SQL, (SqlConnection)connection);


                    if (parameterName != "")
                    {
                        AddParameter(ic, parameterName, parameterValue);
                    }

                    IDataReader rd = null;

                    // CloseConnection ties the connection's lifetime to the reader; the connection
                    // is also disposed explicitly after the rows are read.
                    rd = ic.ExecuteReader(CommandBehavior.CloseConnection);

                    var result = new List<object>();
                    List<object> resultRow = null;

                    while (rd.Read())
                    {
                        resultRow = new List<object>();

                        for (int i = 0; i < rd.FieldCount; i++)
                        {
                            if (DataAccessInternalTechnique == eDataAccessInternalTechnique.eUseOLEDB)
                                resultRow.Add(((System.Data.OleDb.OleDbDataReader)rd).GetFieldValue<object>(i));
                            else
                                resultRow.Add(((SqlDataReader)rd).GetFieldValue<object>(i));
                        }
                        result.Add(resultRow);
                    }
                    connection.Dispose();
                    return (result);
                }

            }
            catch (Exception ex)
            {
                throw DataAccessErrorHandler.FormatException(ex, "reading data.");
            }
        }

        /// <summary>
        /// Builds the statement by plain string formatting, so tableName, fieldNames and values
        /// must already be quoted and validated by the caller, as InsertRecord does.
        /// </summary>
        private void ExecuteInsert(string tableName, string fieldNames, string values)
        {

            try
            {
                string SQL = "INSERT INTO {0} ({1}) VALUES ({2})";

                SQL = string.Format(SQL, tableName, fieldNames, values);

                using (IDbConnection connection = DatabaseConnection())
                {
                    IDbCommand cmd = null;

                    if (DataAccessInternalTechnique == eDataAccessInternalTechnique.eUseOLEDB)
                        cmd = new System.Data.OleDb.OleDbCommand(SQL, (System.Data.OleDb.OleDbConnection)connection);
                    else
                        cmd = new SqlCommand(SQL, (SqlConnection)connection);

                    cmd.ExecuteNonQuery();
                    cmd = null;
                    connection.Dispose();
                }
            }
            catch (Exception ex)
            {
                throw DataAccessErrorHandler.FormatException(ex, "executing an insert.");
            }
        }

        /// <summary>
        /// Runs a fully built statement; callers are expected to have validated and quoted its
        /// parts, as DeleteRecord does.
        /// </summary>
        private void ExecuteDelete(string SQL)
        {
            try
            {
                using (IDbConnection connection = DatabaseConnection())
                {
                    IDbCommand cmd = null;

                    if (DataAccessInternalTechnique == eDataAccessInternalTechnique.eUseOLEDB)
                        cmd = new System.Data.OleDb.OleDbCommand(SQL, (System.Data.OleDb.OleDbConnection)connection);
                    else
                        cmd = new SqlCommand(SQL, (SqlConnection)connection);

                    cmd.ExecuteNonQuery();
                    cmd = null;
                    connection.Dispose();
                }
            }
            catch (Exception ex)
            {
                throw DataAccessErrorHandler.FormatException(ex, "executing a delete.");
            }
        }

        /// <summary>
        /// Every table name, field and value is checked for single quotes before any SQL is built.
        /// Field names are bracket-quoted and values become quoted string literals, so fields and
        /// values must match in count and order. Example: fields {"Name", "Age"} and values {"Ann",
        /// "30"} give INSERT INTO [Table] ([Name],[Age]) VALUES ('Ann','30').
        /// </summary>
        public void InsertRecord(string TableName, string[] fields, string[] values)
        {
            try
            {
                AssertSQLInjectionNotPossible(TableName);

                foreach (string field in fields)
                {
                    AssertSQLInjectionNotPossible(field);
                }

                foreach (string value in values)
                {
                    AssertSQLInjectionNotPossible(value);
                }

                string fieldNames = string.Join(",", fields.Select(QuoteIdentifier));
                // Joining with "','" and then wrapping in quotes turns {"a","b"} into 'a','b'; an
                // empty values array gives '' (one empty literal).
                string valueNames = string.Join("','", values);
                valueNames = "'" + valueNames + "'";

                ExecuteInsert(QuoteIdentifier(TableName), fieldNames, valueNames);
            }
            catch (Exception ex)
            {
                throw DataAccessErrorHandler.FormatException(ex, "insert data.");
            }

        }

        /// <summary>
        /// Runs procName as a stored procedure with one parameter per entry in fields, paired by
        /// index with values. Extra values are ignored, while fewer values than fields throws an
        /// index exception that is wrapped like any other failure. Names and values are not passed
        /// through the quote check here.
        /// </summary>
        public void ExecStoredProc(string procName, string[] fields, string[] values)
        {

            try
            {
                string SQL = procName;

                using (IDbConnection connection = DatabaseConnection())
                {
                    IDbCommand cmd = null;

                    if (DataAccessInternalTechnique == eDataAccessInternalTechnique.eUseOLEDB)
                        cmd = new System.Data.OleDb.OleDbCommand(SQL, (System.Data.OleDb.OleDbConnection)connection);
                    else
                        cmd = new SqlCommand(SQL, (SqlConnection)connection);

                    cmd.CommandType = CommandType.StoredProcedure;

                    int i = 0;
                    foreach (string f in fields)
                    {
                        AddParameter(cmd, f, values[i]);
                        i++;
                    }

                    cmd.ExecuteNonQuery();
                    cmd = null;
                    connection.Dispose();
                }
            }
            catch (Exception ex)
            {
                throw DataAccessErrorHandler.FormatException(ex, "executing an insert.");
            }

        }

        /// <summary>
        /// Always uses SqlClient, so the shared connection must be a SqlConnection. Reads column 0
        /// of the first row, copies it to a new file named with a fresh GUID and the .al_ extension
        /// in tempFileFolder, and returns a SelfDisposingFileStream over that file. Returns null
        /// when there is no row or the value is NULL.
        /// </summary>
        public Stream GetBlobStreamFromSQLDb(string SQLStatement, string tempFileFolder)
        {
            try
            {
                StringBuilder sbPath = new StringBuilder(@"");
                sbPath.Append(tempFileFolder);
                // The separator is a literal backslash, so tempFileFolder should be given without
                // a trailing one.
                sbPath.AppendFormat(@"\{0}.al_", Guid.NewGuid().ToString());

                string outputFile = sbPath.ToString();

                Stream stream = null;

                //SQL DB by default
                using (SqlConnection connection = (SqlConnection)this.DatabaseConnection())
                using (SqlCommand command = new SqlCommand(SQLStatement, connection))
                using (SqlDataReader reader =
                    command.ExecuteReader(CommandBehavior.SequentialAccess))
                {
                    if (reader.Read())
                    {
                        if (!reader.IsDBNull(0))
                        {
                            using (Stream fs = reader.GetStream(0))
                            {
                                FileStream outputFileStream = new FileStream(outputFile, FileMode.OpenOrCreate);

                                try
                                {
                                    fs.CopyTo(outputFileStream);
                                }
                                finally
                                {
                                    // Closing in finally releases the file handle before the file
                                    // is reopened as the returned stream, even if the copy fails.
                                    outputFileStream.Close();
                                }
                                outputFileStream = null;

                                stream = new SelfDisposingFileStream(outputFile);

                            }
                        }
                    }
                }

                return (stream);
            }
            catch (Exception ex)
            {
                throw DataAccessErrorHandler.FormatException(ex, "returning a file stream for a SI template.");
            }
            finally
            {
                // Runs even after the using block has disposed the connection; it then finds it
                // already closed and does nothing.
                CloseGlobalDBConn();
            }

        }

        /// <summary>
        /// Closes the shared connection only if it is not already closed, keeping the object for
        /// reuse. Any failure is written to the error log file and then rethrown.
        /// </summary>
        private void CloseGlobalDBConn()
        {
            try
            {
                //add this to make sure process always closes
                if (_dbConnection != null)
                {
                    if (_dbConnection.State != ConnectionState.Closed)
                    {
                        _dbConnection.Close();
                    }
                }
            }
            catch (Exception ex)
            {
                //Critical error should log it...
                LogError(ex);
                throw ex;
            }
        }

        public void Dispose()
        {
            Dispose(true);
        }

        /// <summary>
        /// Closes the shared connection if needed and then disposes it. Both Dispose() and the
        /// finalizer call it; the disposing flag is not consulted.
        /// </summary>
        public void Dispose(bool disposing)
        {
            try
            {
                if (_dbConnection != null)
                {
                    if (_dbConnection.State != ConnectionState.Closed)
                    {
                        _dbConnection.Close();
                    }
                    _dbConnection.Dispose();
                }
            }
            catch (Exception ex)
            {
                LogError(ex);
                throw ex;
            }
        }

        //We cannot log critical errors to database data base is the one generating the error so we log to a file.
        private void LogError(Exception ex)
        {
            // The timestamp uses the local clock in a 12-hour format with an AM/PM marker, for
            // example 05/03/2024 02:15:09 PM.
            string logtxt = string.Format("Time: {0}", DateTime.Now.ToString("dd/MM/yyyy hh:mm:ss tt"));
            logtxt += Environment.NewLine;
            logtxt += "-----------------------------------------------------------";
            logtxt += Environment.NewLine;
            logtxt += string.Format("Message: {0}", ex.Message);
            logtxt += Environment.NewLine;
            logtxt += string.Format("StackTrace: {0}", ex.StackTrace);
            logtxt += Environment.NewLine;
            logtxt += string.Format("Source: {0}", ex.Source);
            logtxt += Environment.NewLine;
            // TargetSite is non-null for exceptions that were thrown, which is the only case in
            // which this method is called here.
            logtxt += string.Format("TargetSite: {0}", ex.TargetSite.ToString());
            logtxt += Environment.NewLine;
            logtxt += "-----------------------------------------------------------";
            logtxt += Environment.NewLine;

            // The log lives under the current user's application data folder; CreateDirectory does
            // nothing if the folder already exists.
            string strLogFolder = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\\SILogs";
            string strLogFilePath = strLogFolder + "\\DataErrorLog.txt";
            Directory.CreateDirectory(strLogFolder);

            // Each error is appended, so the file grows with every logged entry and is created on
            // the first write.
            File.AppendAllText(strLogFilePath, logtxt);
        }

        //Finaliser
        ~Access()
        {
            Dispose(false);
        }

        /// <summary>
        /// Rejects any value containing a single quote by throwing; all other characters pass. A
        /// null value throws a NullReferenceException from Contains instead.
        /// </summary>
        private void AssertSQLInjectionNotPossible(string ParamValue)
        {
            if (ParamValue.Contains("'"))
            {
                throw new Exception("Value contains characters that could result in SQL injection. Call Rejected.");
            }

        }

        /// <summary>
        /// Adds a parameter of the command's own kind, SqlParameter or OleDbParameter.
        /// </summary>
        private static void AddParameter(IDbCommand cmd, string name, object value)
        {
            // CreateParameter returns the provider-specific parameter type for the command, so the
            // same code serves both SqlClient and OLE DB.
            IDbDataParameter parameter = cmd.CreateParameter();
            parameter.ParameterName = name;
            parameter.Value = value;
            cmd.Parameters.Add(parameter);
        }

        /// <summary>
        /// Brackets each dot-separated part of a name and doubles any ] inside it, leaving a part
        /// alone only if it already starts with [ and its first ] is its last character. Example:
        /// dbo.My]Table becomes [dbo].[My]]Table], while [dbo].Orders becomes [dbo].[Orders].
        /// </summary>
        private static string QuoteIdentifier(string name)
        {
            return string.Join(".", name.Split('.').Select(part =>
                part.Length > 1 && part.StartsWith("[") && part.IndexOf(']') == part.Length - 1
                    ? part
                    : "[" + part.Replace("]", "]]") + "]"));
        }

        /// <summary>
        /// Deletes the rows whose idFieldName column equals idValue, compared as a quoted string
        /// literal; each input is first checked for single quotes and the two names are
        /// bracket-quoted. Example: ("Users", "Id", "7") builds DELETE FROM [Users] WHERE [Id] =
        /// '7'.
        /// </summary>
        public void DeleteRecord(string TableName, string idFieldName, string idValue)
        {
            try
            {
                AssertSQLInjectionNotPossible(TableName);
                AssertSQLInjectionNotPossible(idFieldName);
                AssertSQLInjectionNotPossible(idValue);

                StringBuilder SQL = new System.Text.StringBuilder();
                SQL.AppendFormat("DELETE FROM {0} WHERE {1} = '{2}'", QuoteIdentifier(TableName), QuoteIdentifier(idFieldName), idValue);
                var SQLCommandText = SQL.ToString();

                ExecuteDelete(SQLCommandText);
            }
            catch (Exception ex)
            {
                throw DataAccessErrorHandler.FormatException(ex, "insert data.");
            }

        }


    }
}
