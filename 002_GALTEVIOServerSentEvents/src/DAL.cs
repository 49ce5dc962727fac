/*
 * Runs stored procedures and text commands against SQL Server through one reused SqlCommand and
 * SqlConnection, and gives back row counts, scalars, datasets, readers or XML. Callers add
 * parameters with the AddParameter overloads and then call an Exec or Execute method. Each of
 * those goes through PrepareCommand, which opens the connection, attaches any open transaction and
 * sets the command text, type and timeout. The plain, dataset, scalar and XML paths then call
 * FinishCommand, which closes the connection while auto-close is on. Parameters stay on the
 * command between calls until RemoveParameters clears them, so output and return values can be
 * read after execution. BeginTransaction turns auto-close off so that several commands share one
 * open connection until CommitTransaction or RollbackTransaction.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Collections;
using System.Xml;

namespace GALTEVIO.ServerSentEvents
{
    public class DAL
    {
        #region "Private Members"

        /// <summary>
        /// The one command object used by every Exec call, so parameters added for one call remain
        /// for the next unless removed.
        /// </summary>
        private SqlCommand moCommand = new SqlCommand();
        private SqlConnection moConnection = new SqlConnection();
        private SqlTransaction moTransaction;
        /// <summary>
        /// Holds messages from rejected parameter values and from failed dataset fills;
        /// RemoveParameters(bool) clears it.
        /// </summary>
        private ArrayList mcolErrors = new ArrayList();
        /// <summary>
        /// Timeout in seconds. PrepareCommand converts it with Convert.ToInt32, so a value above
        /// int.MaxValue throws there.
        /// </summary>
        private long mlCommandTimeOut = 180;
        /// <summary>
        /// While true, FinishCommand closes the connection after each Exec call; BeginTransaction
        /// sets it to false and commit or rollback sets it back.
        /// </summary>
        private bool mbAutoCloseConnection = true;
        /// <summary>
        /// Decides whether ExecuteReader asks the reader to close the connection and whether
        /// SetTransaction has any effect; the parameterless constructor leaves it at the enum
        /// default, Internal.
        /// </summary>
        private SqlConnectionOwnership moConnectionOwnership;
        bool mbConnectionSet;
        /// <summary>
        /// Result of the last ExecNonQuery, i.e. the value ExecuteNonQuery returned.
        /// </summary>
        long mlReturnValue;
        /// <summary>
        /// Set by ExecuteDataset to whether the first result table had at least one row.
        /// </summary>
        bool mbPopulated;
        /// <summary>
        /// Keeps BeginTransaction from starting a second transaction and tells PrepareCommand to
        /// attach moTransaction to the command.
        /// </summary>
        bool mbTransactionStarted;

        private enum SqlConnectionOwnership
        {
            Internal = 0,
            External = 1
        }
       
        /// <summary>
        /// Supplies the connection string and the log writer for the parameterless constructor.
        /// </summary>
        private Utilities u = new Utilities();
        #endregion

        #region "Constructors"

        /// <summary>
        /// Takes the connection string from Utilities and logs that it was read; ownership stays
        /// Internal, so readers close the connection.
        /// </summary>
        public DAL()
        {
            mbConnectionSet = false;
            moConnection.ConnectionString = u.GetConnectionString();
            mbConnectionSet = true;
            mbPopulated = false;
            u.writeToLog(DateTime.Now.ToString() + " Got Connection String", "SSE", false, "none");
        }

        public DAL(string ConnectionString)
        {
            moConnection.ConnectionString = ConnectionString;
            moConnectionOwnership = SqlConnectionOwnership.Internal;
            mbConnectionSet = true;
            mbPopulated = false;


        }

        /// <summary>
        /// Uses a connection supplied by the caller; marking it External keeps ExecuteReader from
        /// closing it when the reader closes.
        /// </summary>
        public DAL(SqlConnection oConnection)
        {
            moConnection = oConnection;
            moConnectionOwnership = SqlConnectionOwnership.External;
            mbConnectionSet = true;
            mbPopulated = false;

        }

        #endregion

        #region "Private Methods"

        /// <summary>
        /// Adds an Int return-value parameter once per parameter set; the Contains check stops
        /// duplicates when several parameters are added. Only the three value-taking AddParameter
        /// overloads without a direction call it, so ReturnValue reads 0 if only other overloads
        /// were used.
        /// </summary>
        private void AddReturnValue()
        {
            if (moCommand.Parameters.Contains("RETURN_VALUE") == false)
            {
                SqlParameter o = new SqlParameter();
                o.ParameterName = "RETURN_VALUE";
                o.SqlDbType = SqlDbType.Int;
                o.Direction = ParameterDirection.ReturnValue;
                moCommand.Parameters.Add(o);
            }
        }

        /// <summary>
        /// Checks numeric and date types only, by turning the value into a string and parsing it;
        /// DBNull and every other type pass unchecked. For example, "12.5" passes for Int because
        /// it parses as a double, while "abc" records "not numeric" and returns false, so the
        /// caller leaves that parameter out.
        /// </summary>
        private bool ValidateValue(string ParamName, object Value, SqlDbType dbType)
        {

            if (System.DBNull.Value.Equals(Value)) { return true; }
            else
            {
                switch (dbType)
                {
                    case SqlDbType.BigInt:
                    case SqlDbType.Decimal:
                    case SqlDbType.Float:
                    case SqlDbType.Int:
                    case SqlDbType.Money:
                    case SqlDbType.Real:
                    case SqlDbType.SmallInt:
                    case SqlDbType.SmallMoney:
                    case SqlDbType.TinyInt:
                        double dvo;
                        if (double.TryParse(Convert.ToString(Value), out dvo) == false)
                        {
                            mcolErrors.Add("The parameter value " + ParamName + " is not numeric");
                            return false;
                        }
                        break;

                    case SqlDbType.DateTime:
                    case SqlDbType.SmallDateTime:
                        DateTime d;
                        if (DateTime.TryParse(Convert.ToString(Value), out d) == false)
                        {
                            mcolErrors.Add("The parameter value " + ParamName + " is not a valid date");
                            return false;
                        }
                        break;

                }
            }

            return true;
        }

        /// <summary>
        /// The order matters: the connection is opened and the transaction attached first, then
        /// Prepare is tried for text commands that have parameters, then timeout, connection, text
        /// and type are set. Any exception from Prepare is swallowed, so the command still runs.
        /// </summary>
        private void PrepareCommand(CommandType oCommandType, string sCommandText)
        {

            if (moConnection.State != ConnectionState.Open)
                moConnection.Open();

            // Checks both the flag and the object, so a committed or rolled-back transaction is
            // not attached again.
            if (mbTransactionStarted && moTransaction != null)
            {
                moCommand.Transaction = moTransaction;
            }

            try
            {
                //StoreProcedures with the RETURN_VALUE code will not run
                // the prepare command, so this is a test to see if com.Prepare
                // is needed.
                if (oCommandType == CommandType.Text)
                {
                    if (moCommand.Parameters.Count != 0)
                    {
                        moCommand.Prepare();
                    }
                }
            }
            catch (System.Exception)
            {
                //- Do nothing
            }

            moCommand.CommandTimeout = Convert.ToInt32(this.mlCommandTimeOut);
            moCommand.Connection = moConnection;
            moCommand.CommandText = sCommandText;
            moCommand.CommandType = oCommandType;
        }

        /// <summary>
        /// Runs after each Exec call; during a transaction auto-close is off, so the connection
        /// stays open for the next command.
        /// </summary>
        private void FinishCommand()
        {
            if (mbAutoCloseConnection == true)
            {
                CloseConnection();
            }
        }

        #endregion

        #region "Public Methods"

        /// <summary>
        /// Closes and disposes the command, any transaction and the connection, including one
        /// passed in from outside, and then nulls the fields. After this, any further call on the
        /// instance fails on a null field.
        /// </summary>
        public void Dispose()
        {
            if (moConnection.State != ConnectionState.Closed)
                moConnection.Close();

            this.moCommand.Dispose();
            if ((moTransaction != null))
            {
                moTransaction.Dispose();
            }
            this.moConnection.Dispose();

            this.moCommand = null;
            this.moTransaction = null;
            this.mcolErrors = null;
            this.moConnection = null;
        }

        public void SetConnection(string ConnectionString)
        {
            moConnection.ConnectionString = ConnectionString;
            moConnectionOwnership = SqlConnectionOwnership.Internal;
            mbConnectionSet = true;
        }

        /// <summary>
        /// An exception from Close is written to debug output and not rethrown.
        /// </summary>
        public void CloseConnection()
        {
            try
            {
                moConnection.Close();
            }
            catch (Exception e)
            {
                System.Diagnostics.Debug.Write(e.Message);
            }

        }

        public void SetConnection(SqlConnection oConnection)
        {
            moConnection = oConnection;
            moConnectionOwnership = SqlConnectionOwnership.External;
            mbConnectionSet = true;
        }

        /// <summary>
        /// Has an effect only when the connection came from the caller; for an internal connection
        /// the call does nothing.
        /// </summary>
        public void SetTransaction(SqlTransaction oTransaction)
        {
            if (moConnectionOwnership == SqlConnectionOwnership.External)
            {
                moCommand.Transaction = oTransaction;
            }
        }

        /// <summary>
        /// Opens the connection if needed and starts a ReadCommitted transaction. A second call
        /// while one is active only keeps auto-close off.
        /// </summary>
        public void BeginTransaction()
        {
            // Disable Conneciton auto close because it will abort us if 
            // we start a transaction we do in a following ExecXXXX

            mbAutoCloseConnection = false;
            if (!mbTransactionStarted)
            {
                if (moConnection.State != ConnectionState.Open)
                    moConnection.Open();

                moTransaction = moConnection.BeginTransaction(IsolationLevel.ReadCommitted);
                mbTransactionStarted = true;
            }
        }

        /// <summary>
        /// Does nothing when no transaction is active. Otherwise it rolls back, turns auto-close
        /// back on and closes the connection through FinishCommand.
        /// </summary>
        public void RollbackTransaction()
        {
            if ((mbTransactionStarted))
            {
                moTransaction.Rollback();
                mbTransactionStarted = false;
                mbAutoCloseConnection = true;
                FinishCommand();
            }
        }

        /// <summary>
        /// Same flow as RollbackTransaction, but it commits. The connection is closed afterwards
        /// because auto-close is on again.
        /// </summary>
        public void CommitTransaction()
        {
            if ((mbTransactionStarted))
            {
                moTransaction.Commit();
                mbTransactionStarted = false;
                mbAutoCloseConnection = true;
                FinishCommand();
            }
        }

        /// <summary>
        /// Returns the live collection, so callers can add, read or change parameters directly.
        /// </summary>
        public SqlParameterCollection Parameters
        {
            get { return this.moCommand.Parameters; }
        }

        /// <summary>
        /// The SQL type is inferred from the value. Precision and scale are set only when positive,
        /// and Convert.ToByte throws for values above 255.
        /// </summary>
        public void AddParameter(string Name, object Value, Int16 Precision = 0, Int16 Scale = 0)
        {
            AddReturnValue();
            SqlParameter o = new SqlParameter(Name, Value);

            o.Direction = ParameterDirection.Input;
            if ((Precision > 0))
            {
                o.Precision = Convert.ToByte(Precision);
            }
            if ((Scale > 0))
            {
                o.Scale = Convert.ToByte(Scale);
            }

            moCommand.Parameters.Add(o);
        }

        /// <summary>
        /// When ValidateValue rejects the value, the parameter is not added and an error is
        /// recorded. The command then runs without that parameter unless the caller checks Errors.
        /// </summary>
        public void AddParameter(string Name, SqlDbType Type, object Value)
        {
            AddReturnValue();

            if (true == ValidateValue(Name, Value, Type))
            {
                SqlParameter o = new SqlParameter(Name, Value);
                o.SqlDbType = Type;
                o.Direction = ParameterDirection.Input;
                moCommand.Parameters.Add(o);
            }
        }

        /// <summary>
        /// Like the typed overload, but it also sets Size, and it sets precision and scale only
        /// when they are positive.
        /// </summary>
        public void AddParameter(string Name, SqlDbType Type, int Size, object Value, Int16 Precision = 0, Int16 Scale = 0)
        {
            AddReturnValue();


            if (true == ValidateValue(Name, Value, Type))
            {
                var sqlParameter = new SqlParameter(Name, Value);
                sqlParameter.SqlDbType = Type;
                sqlParameter.Direction = ParameterDirection.Input;
                sqlParameter.Size = Size;
                if ((Precision > 0))
                {
                    sqlParameter.Precision = Convert.ToByte(Precision);
                }
                if ((Scale > 0))
                {
                    sqlParameter.Scale = Convert.ToByte(Scale);
                }
                moCommand.Parameters.Add(sqlParameter);
            }
        }

        /// <summary>
        /// Adds a parameter with no value, meant for output or input-output use. It does not add
        /// RETURN_VALUE.
        /// </summary>
        public void AddParameter(string Name, SqlDbType Type, ParameterDirection Direction)
        {
            SqlParameter o = new SqlParameter();
            o.ParameterName = Name;
            o.SqlDbType = Type;
            o.Direction = Direction;
            moCommand.Parameters.Add(o);
        }

        public void AddParameter(string Name, ParameterDirection Direction)
        {
            SqlParameter o = new SqlParameter();
            o.ParameterName = Name;
            o.Direction = Direction;
            moCommand.Parameters.Add(o);
        }

        public void AddParameter(string Name, SqlDbType Type, ParameterDirection Direction, int Size)
        {
            SqlParameter o = new SqlParameter();
            o.ParameterName = Name;
            o.SqlDbType = Type;
            o.Direction = Direction;
            o.Size = Size;

            moCommand.Parameters.Add(o);
        }

        /// <summary>
        /// Validated like the typed input overloads but with a caller-chosen direction, and it does
        /// not add RETURN_VALUE.
        /// </summary>
        public void AddParameter(string Name, SqlDbType Type, ParameterDirection Direction, int Size, object Value)
        {
            if (true == ValidateValue(Name, Value, Type))
            {
                SqlParameter o = new SqlParameter(Name, Value);
                o.SqlDbType = Type;
                o.Direction = Direction;
                o.Size = Size;
                moCommand.Parameters.Add(o);
            }
        }

        /// <summary>
        /// Unlike the optional-argument overloads, precision and scale are always applied here,
        /// including 0.
        /// </summary>
        public void AddParameter(string Name, SqlDbType Type, ParameterDirection Direction, int Size, object Value, int Precision, int Scale)
        {

            if (true == ValidateValue(Name, Value, Type))
            {
                SqlParameter o = new SqlParameter(Name, Value);
                o.SqlDbType = Type;
                o.Direction = Direction;
                o.Size = Size;
                o.Precision = Convert.ToByte(Precision);
                o.Scale = Convert.ToByte(Scale);
                moCommand.Parameters.Add(o);
            }
        }

        /// <summary>
        /// Sends a decimal with precision 24, scale 4 and size 16 through the validating overload.
        /// </summary>
        public void AddParameterDec(string Name, object Value)
        {

            AddParameter(Name, SqlDbType.Decimal, 16, Value, 24, 4);
        }

        public void AddParameterVC(string Name, object Value, int Size)
        {
            AddParameter(Name, SqlDbType.VarChar, Size, Value);
        }

        /// <summary>
        /// Adds an Int output parameter; after execution, read it back with GetIdentity using the
        /// same name.
        /// </summary>
        public void AddIdentity(string ParamName = "@oIdentity")
        {
            AddParameter(ParamName, SqlDbType.Int, ParameterDirection.Output);
        }

        /// <summary>
        /// Also clears the error list. Pass reset true to clear Populated as well.
        /// </summary>
        public void RemoveParameters(bool reset = false)
        {
            mcolErrors.Clear();
            moCommand.Parameters.Clear();
            if ((reset == true))
            {
                mbPopulated = false;
            }
        }

        /// <summary>
        /// The name must exist in the collection for RemoveAt to succeed.
        /// </summary>
        public void RemoveParameters(string ParamName)
        {
            moCommand.Parameters.RemoveAt(ParamName);
        }

        /// <summary>
        /// Gives DBNull when no parameter has this name. A parameter that exists may also hold
        /// DBNull or null if it was never set.
        /// </summary>
        public Object GetParameterValue(string sParamName)
        {
            Object o = DBNull.Value;

            if (moCommand.Parameters.Contains(sParamName))
            {
                o = moCommand.Parameters[sParamName].Value;
            }
            else
            {
                o = DBNull.Value;
            }

            return o;

        }

        /// <summary>
        /// Gives 0 when the parameter is missing, holds DBNull or holds an empty string; otherwise
        /// it converts with Convert.ToInt64, so an output of 42 returns 42 and non-numeric text
        /// throws.
        /// </summary>
        public long GetIdentity(string sParamName = "@oIdentity")
        {

            if (moCommand.Parameters.Contains(sParamName))
            {
                if ((System.DBNull.Value.Equals(moCommand.Parameters[sParamName].Value)))
                {
                    return 0;
                }
                else if ((moCommand.Parameters[sParamName].Value.ToString().Length == 0))
                {
                    return 0;
                }
                else
                {
                    return Convert.ToInt64(moCommand.Parameters[sParamName].Value);
                }
            }
            else
            {
                return 0;
            }
        }

        #endregion

        #region "Properties"

        public string CommandText
        {
            get
            {
                // moCommand is null only after Dispose, which makes this return an empty string.
                if (this.moCommand != null)
                {
                    return moCommand.CommandText;
                }
                else
                {
                    return "";
                }
            }
        }

        /// <summary>
        /// Gives 0 when no RETURN_VALUE parameter was added; otherwise it converts the value the
        /// procedure returned.
        /// </summary>
        public long ReturnValue
        {
            get
            {
                if ((moCommand.Parameters.Contains("RETURN_VALUE")))
                {
                    return Convert.ToInt64(moCommand.Parameters["RETURN_VALUE"].Value);
                }
                else
                {
                    return 0;
                }
            }
        }

        /// <summary>
        /// Reflects the last ExecuteDataset-based call. If the fill throws, the value from before
        /// is kept.
        /// </summary>
        public bool Populated
        {
            get { return mbPopulated; }
        }

        public long CommandTimeOut
        {
            get { return mlCommandTimeOut; }
            set { mlCommandTimeOut = value; }
        }


        /// <summary>
        /// Setting true closes the connection at once; setting false keeps it open across Exec
        /// calls until closed.
        /// </summary>
        public bool AutoCloseConnection
        {
            get { return mbAutoCloseConnection; }
            set
            {
                mbAutoCloseConnection = value;
                if (mbAutoCloseConnection == true) { CloseConnection(); }
            }
        }

        /// <summary>
        /// The setter swaps the connection but leaves ownership unchanged.
        /// </summary>
        public SqlConnection Connection //For connection pooling
        {
            get { return moConnection; }
            set { moConnection = value; }

        }

        public string DebugString
        {
            get
            {
                string s = string.Empty;
                bool isOutput = false;
                int outIdentd = 97;
                string declare = "";
                string exec = string.Empty;
                string lf = System.Environment.NewLine;
                string selAt = string.Empty;
                s = moCommand.CommandText.ToString() + " ";
                foreach (SqlParameter parm in this.moCommand.Parameters)
                {
                    // SqlParameter.ToString returns the parameter name, so this skips the
                    // return-value parameter.
                    if (parm.ToString() == "RETURN_VALUE") { continue; }
                    s = s + parm.ParameterName + " = ";
                    if (parm.Direction == ParameterDirection.Output)
                    {
                        isOutput = true;
                        declare = Convert.ToString((char)outIdentd);
                        // Both branches declare INT, whatever the parameter's type.
                        switch (parm.SqlDbType)
                        {
                            case SqlDbType.BigInt:
                                exec = exec + "DECLARE @" + declare + " INT " + lf;
                                s = s + "@" + declare + " output, ";
                                break;
                            default:
                                exec = exec + "DECLARE @" + declare + " INT " + lf;
                                s = s + "@" + declare + " output, ";
                                break;
                        }

                        selAt = selAt + "SELECT @" + declare + lf;
                        outIdentd = outIdentd + 1;
                    }
                    else
                    {
                        // Integer and bit values are written unquoted, and a null SqlValue becomes
                        // 0.
                        switch (parm.SqlDbType)
                        {
                            case SqlDbType.SmallInt:
                            case SqlDbType.TinyInt:
                            case SqlDbType.Int:
                            case SqlDbType.BigInt:
                            case SqlDbType.Bit:
                                if ((parm.SqlValue == null))
                                {
                                    s += "0, ";
                                }
                                else
                                {
                                    s = s + parm.SqlValue.ToString() + ", ";
                                }
                                break;
                            default:
                                if ((parm.SqlValue == null))
                                {
                                    s += "NULL, ";
                                }
                                else if ((parm.SqlValue.ToString() == "Null"))
                                {
                                    s = s + parm.SqlValue.ToString() + ", ";
                                }
                                else
                                {
                                    // Every other value is written as quoted text.
                                    s = s + "'" + parm.SqlValue.ToString() + "', ";
                                }
                                break;
                        }
                    }
                }
                if (isOutput == true)
                {
                    s = exec + "exec " + s;
                }

                // Removes the trailing ", " left by the last parameter, or the single trailing
                // space when there were none. For example, "p @x = 5, " becomes "p @x = 5" plus a
                // newline.
                if ((s.Substring(s.Length - 2, 2).Contains(",")))
                {
                    s = s.Substring(0, s.Length - 2) + lf;
                }
                else
                {
                    s = s.Substring(0, s.Length - 1) + lf;
                }
                if (isOutput == true)
                {
                    s = s + selAt;
                }
                return s;
            }
        }

        #endregion

        #region "Exec Methods"


        public long ExecNonQuery(string sCommandText)
        {
            // A bare command text is run as a stored procedure.
            mlReturnValue = this.ExecNonQuery(CommandType.StoredProcedure, sCommandText, true);
            return mlReturnValue;
        }

        /// <summary>
        /// Returns the count ExecuteNonQuery reports and stores it in mlReturnValue.
        /// </summary>
        public long ExecNonQuery(CommandType oCommandType, string sCommandText, bool SkipSQLInjectionTest = true)
        {
            this.PrepareCommand(oCommandType, sCommandText);
            mlReturnValue = moCommand.ExecuteNonQuery();
            this.FinishCommand();
            return mlReturnValue;
        }


        public DataSet ExecuteDataset(string sCommandText)
        {
            return ExecuteDataset(CommandType.StoredProcedure, sCommandText);
        }


        /// <summary>
        /// Fill exceptions are caught and added to the error list, so failure yields an empty
        /// DataSet instead of a throw. FinishCommand runs in finally, so the connection still
        /// closes when auto-close is on.
        /// </summary>
        public DataSet ExecuteDataset(CommandType oCommandType, string sCommandText)
        {
            DataSet oDataSet = new DataSet();
            SqlDataAdapter oDataAdapter = new SqlDataAdapter();

            try
            {
                this.PrepareCommand(oCommandType, sCommandText);

                oDataAdapter.SelectCommand = this.moCommand;
                oDataAdapter.Fill(oDataSet);
                if (oDataSet.Tables.Count > 0)
                {
                    if (oDataSet.Tables[0].Rows.Count > 0)
                    {
                        mbPopulated = true;
                    }
                    else
                    {
                        mbPopulated = false;
                    }
                }
                else
                {
                    mbPopulated = false;
                }

            }
            catch (Exception e)
            {
                this.AddError(e.Message);
            }

            finally
            {
                this.FinishCommand();
            }

            return oDataSet;
        }

        public DataView ExecuteDataView(string sCommandText)
        {
            return ExecuteDataView(CommandType.StoredProcedure, sCommandText);
        }

        /// <summary>
        /// Gives the default view of the first table, or null when the dataset has no tables, which
        /// includes a failed fill.
        /// </summary>
        public DataView ExecuteDataView(CommandType oCommandType, string sCommandText)
        {
            DataSet oDataSet = null;

            oDataSet = this.ExecuteDataset(oCommandType, sCommandText);
            if (oDataSet.Tables.Count > 0)
            {
                return oDataSet.Tables[0].DefaultView;
            }
            else
            {
                return null;
            }

        }

        public DataTable ExecuteDataTable(string sCommandText)
        {
            return ExecuteDataTable(CommandType.StoredProcedure, sCommandText);

        }


        /// <summary>
        /// Gives the first table, or null when there is none. Errors from the fill are only in
        /// Errors().
        /// </summary>
        public DataTable ExecuteDataTable(CommandType oCommandType, string sCommandText)
        {
            DataSet oDataSet = null;
            if(moConnection==null)u.GetConnectionString();
            oDataSet = this.ExecuteDataset(oCommandType, sCommandText);
            if (oDataSet.Tables.Count > 0)
            {
                return oDataSet.Tables[0];
            }
            else
            {
                return null;
            }

        }

        public DataRow ExecuteDataRow(string sCommandText)
        {
            return ExecuteDataRow(CommandType.StoredProcedure, sCommandText);

        }

        /// <summary>
        /// Gives the first row of the first table, or null when there are no tables or no rows.
        /// </summary>
        public DataRow ExecuteDataRow(CommandType oCommandType, string sCommandText)
        {
            DataSet oDataSet = null;

            oDataSet = this.ExecuteDataset(oCommandType, sCommandText);
            if (oDataSet.Tables.Count > 0)
            {
                if (oDataSet.Tables[0].Rows.Count > 0)
                {
                    return oDataSet.Tables[0].Rows[0];
                }
                else
                {
                    return null;
                }
            }
            else
            {
                return null;
            }

        }

        public SqlDataReader ExecuteReader(string sCommandText)
        {
            return ExecuteReader(CommandType.StoredProcedure, sCommandText);
        }

        /// <summary>
        /// FinishCommand is not called, so the connection stays open while the reader is used. With
        /// an internal connection, CommandBehavior.CloseConnection closes it when the caller closes
        /// the reader; an external connection is left open for its owner.
        /// </summary>
        public SqlDataReader ExecuteReader(CommandType oCommandType, string sCommandText)
        {
            SqlDataReader oDataReader = null;
            SqlDataAdapter oDataAdapter = new SqlDataAdapter();
            this.PrepareCommand(oCommandType, sCommandText);


            //True when databse is open and use the using connection statment,
            // i.e. add connection pooling
            if (moConnectionOwnership == SqlConnectionOwnership.External)
            {
                oDataReader = moCommand.ExecuteReader();
            }
            else
            {
                oDataReader = moCommand.ExecuteReader(CommandBehavior.CloseConnection);
            }

            return oDataReader;
        }

        public object ExecScalar(string sCommandText)
        {
            return ExecScalar(CommandType.StoredProcedure, sCommandText);
        }

        /// <summary>
        /// Returns the first column of the first row, as given by ExecuteScalar.
        /// </summary>
        public object ExecScalar(CommandType oCommandType, string sCommandText)
        {
            object o = null;

            this.PrepareCommand(oCommandType, sCommandText);
            o = moCommand.ExecuteScalar();
            this.FinishCommand();
            return o;

        }

        public XmlReader ExecXMLReader(string sCommandText)
        {
            return ExecXMLReader(CommandType.StoredProcedure, sCommandText);
        }

        /// <summary>
        /// Copies the whole XML result into a string so the server reader and connection can be
        /// closed before returning. The caller gets a new reader over that text, with fragment
        /// conformance so several top-level elements are allowed.
        /// </summary>
        public XmlReader ExecXMLReader(CommandType oCommandType, string sCommandText)
        {
            XmlReader X = null;

            this.PrepareCommand(oCommandType, sCommandText);
            X = moCommand.ExecuteXmlReader();
            System.Text.StringBuilder sbXml = new System.Text.StringBuilder();
            using (XmlWriter w = XmlWriter.Create(sbXml, new XmlWriterSettings { ConformanceLevel = ConformanceLevel.Fragment, OmitXmlDeclaration = true }))
            {
                X.Read();
                // WriteNode moves the reader past each node it copies, which is what lets this
                // loop reach EOF.
                while (!X.EOF)
                {
                    w.WriteNode(X, true);
                }
            }
            X.Close();
            X = XmlReader.Create(new System.IO.StringReader(sbXml.ToString()), new XmlReaderSettings { ConformanceLevel = ConformanceLevel.Fragment });
            this.FinishCommand();
            return X;
        }


        #endregion

        #region "Error Functions"

        /// <summary>
        /// Returns the live list, not a copy.
        /// </summary>
        public ArrayList Errors()
        {
            return mcolErrors;
        }

        /// <summary>
        /// Joins the messages with HTML line breaks, e.g. "A" and "B" give "A&lt;br /&gt;B"; the
        /// messages are inserted as they are.
        /// </summary>
        public string ErrorsHTML()
        {
            string HTML = "";
            string s = "";

            foreach (string s_loopVariable in mcolErrors)
            {
                s = s_loopVariable;
                if ((HTML.Length > 0))
                    HTML = HTML + "<br />";

                HTML = HTML + (s);
            }

            return HTML;
        }

        /// <summary>
        /// Gives the count of recorded errors as a string.
        /// </summary>
        public string ErrorCount
        {
            get { return Convert.ToString(mcolErrors.Count); }
        }

        private void AddError(string err)
        {
            mcolErrors.Add(err);
        }

        #endregion
    }
}
