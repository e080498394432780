/*
 * Runs SQL against a database either directly through SqlClient or OleDb, or, when the global
 * g_InternetServer flag is 1, through a remote RDAccess object held by RemotingClientRoutines.
 * GetCollection, GetDataSet and ExecNoReturn check that flag first, register the remoting channel
 * and create the proxy when they are still missing, then forward the call with g_DbType. Locally,
 * g_DbType 0 picks SqlClient and any other value picks OleDb. Each query or command builds its own
 * connection from the passed connection string and closes it before returning, except GetConn and
 * GetOledbConn, which hand an open connection to the caller. UpdateDataSet, CreateCmdsAndUpdate,
 * ExecNoTransaction and ExecCommandTimeOut use SqlClient regardless of either flag.
 */
using System;
using System.Data;
using System.Data.OleDb;
using System.Data.SqlClient;
using Microsoft.VisualBasic;

namespace Pelbenor.PingTai.DatabaseAccess
{
    /// <summary>
    /// 通用数据库访问程序，所有dns，sql都扔了过来
    /// </summary>
    public class DBAcess
    {
        /// <summary>
        /// 不符合业务功能的代码，包括查询条件的判断，业务表的接触，均不得出现。
        /// </summary>
        public DBAcess()
        {
        }

        /// <summary>
        /// Returns an already opened connection, so the caller owns it and has to close it, because
        /// nothing here keeps a reference to it.
        /// </summary>
        public System.Data.SqlClient.SqlConnection GetConn(string sDns)
        {
            System.Data.SqlClient.SqlConnection oConn = new System.Data.SqlClient.SqlConnection(sDns);
            oConn.Open();
            return oConn;
        }

        /// <summary>
        /// Same as GetConn, but it takes an OleDb provider connection string.
        /// </summary>
        public System.Data.OleDb.OleDbConnection GetOledbConn(string sDns)
        {
            System.Data.OleDb.OleDbConnection oConn = new System.Data.OleDb.OleDbConnection(sDns);
            oConn.Open();
            return oConn;
        }

        /// <summary>
        /// Works only in remote mode: when g_InternetServer is not 1, or the channel cannot be
        /// registered, the result is null.
        /// </summary>
        public Microsoft.VisualBasic.Collection GetCollection(string sDns, string SQL, string TableName = "")
        {
            //取数据集合
            if (PelbeNorPublicEnum.PelbeNorEnum.g_InternetServer == 1)
            {
                // Registration runs only while channelRemote is null, so later calls reuse the
                // channel that the first call set up.
                if (RemotingClientRoutines.channelRemote == null)
                {
                    bool CanOpenConnection;
                    CanOpenConnection = RemotingClientRoutines.InitializeRemoting(PelbeNorPublicEnum.PelbeNorEnum.g_HttpUrl);
                    if (!CanOpenConnection)
                    {
                        return null;
                    }
                }

                // The proxy is created once, after the channel exists, because constructing
                // RDAccess after RegisterWellKnownClientType yields a remote proxy rather than a
                // local object.
                if (RemotingClientRoutines.RDacc == null)
                    RemotingClientRoutines.InitializeHello();
                return RemotingClientRoutines.RDacc.GetCollection(sDns, SQL, PelbeNorPublicEnum.PelbeNorEnum.g_DbType);
            }
            return null;
        }

        /// <summary>
        /// Returns the query result as a DataSet; in remote mode it is null when the channel cannot
        /// be opened or the remote call returns null.
        /// </summary>
        public System.Data.DataSet GetDataSet(string sDns, string SQL, string TableName = "")
        {
            //取一张表，返回的表其实还是这张表的复制从内存
            DataSet dTest = new DataSet();
            if (PelbeNorPublicEnum.PelbeNorEnum.g_InternetServer == 1)
            {
                bool CanOpenConnection;
                if (RemotingClientRoutines.channelRemote == null)
                {
                    CanOpenConnection = RemotingClientRoutines.InitializeRemoting(PelbeNorPublicEnum.PelbeNorEnum.g_HttpUrl);
                    if (!CanOpenConnection)
                    {
                        return null;
                    }
                }

                if (RemotingClientRoutines.RDacc == null)
                    RemotingClientRoutines.InitializeHello();
                // When TableName is given, the remote result's first table is renamed, e.g.
                // TableName "T1" makes Tables[0].TableName "T1"; this requires the result to hold
                // at least one table.
                dTest = RemotingClientRoutines.RDacc.GetDataSet(sDns, SQL, PelbeNorPublicEnum.PelbeNorEnum.g_DbType);
                if (dTest != null)
                {
                    // StrComp with a binary compare treats null like an empty string, so null and
                    // "" both leave the table name unchanged.
                    if (Strings.StrComp(TableName, "", CompareMethod.Binary) != 0)
                    {
                        dTest.Tables[0].TableName = TableName;
                    }
                    return dTest;
                }
                return dTest;
            }
            // g_DbType 0 selects SqlClient, and every other value falls through to OleDb.
            if (PelbeNorPublicEnum.PelbeNorEnum.g_DbType == 0)
            {
                System.Data.SqlClient.SqlConnection oConn;
                oConn = new System.Data.SqlClient.SqlConnection(sDns);
                System.Data.SqlClient.SqlDataAdapter oDa = new System.Data.SqlClient.SqlDataAdapter(SQL, oConn);
                // Fill opens and closes the still-closed connection itself; with a TableName the
                // filled table gets that name, otherwise Fill uses the default name "Table".
                if (Strings.StrComp(TableName, "", CompareMethod.Binary) != 0)
                    oDa.Fill(dTest, TableName);
                else
                    oDa.Fill(dTest);
                oDa.Dispose();
                oConn.Close();
            }
            else
            {
                System.Data.OleDb.OleDbConnection oConn;
                oConn = new System.Data.OleDb.OleDbConnection(sDns);
                System.Data.OleDb.OleDbDataAdapter oDa = new System.Data.OleDb.OleDbDataAdapter(SQL, oConn);
                if (Strings.StrComp(TableName, "", CompareMethod.Binary) != 0)
                    oDa.Fill(dTest, TableName);
                else
                    oDa.Fill(dTest);
                oDa.Dispose();
                oConn.Close();
            }
            return dTest;
        }

        /// <summary>
        /// Runs a statement that returns no rows: remotely when g_InternetServer is 1, otherwise
        /// locally in a transaction on the provider that g_DbType chooses. If the channel cannot be
        /// registered, it returns without running anything.
        /// </summary>
        public void ExecNoReturn(string sDns, string SQL)
        {
            //--------------------------------------
            //利用事物执行没有返回值的SQL语句
            //--------------------------------------
            if (PelbeNorPublicEnum.PelbeNorEnum.g_InternetServer == 1)
            {
                bool CanOpenConnection;
                if (RemotingClientRoutines.channelRemote == null)
                {
                    CanOpenConnection = RemotingClientRoutines.InitializeRemoting(PelbeNorPublicEnum.PelbeNorEnum.g_HttpUrl);
                    if (!CanOpenConnection)
                    {
                        return;
                    }
                }

                if (RemotingClientRoutines.RDacc == null)
                    RemotingClientRoutines.InitializeHello();
                RemotingClientRoutines.RDacc.ExecNoReturn(sDns, SQL, PelbeNorPublicEnum.PelbeNorEnum.g_DbType);
                return;
            }
            if (PelbeNorPublicEnum.PelbeNorEnum.g_DbType == 0)
                this.ExecNoReturnSql(sDns, SQL);
            else
                this.ExecNoReturnOleDb(sDns, SQL);
        }

        /// <summary>
        /// Opens the connection, begins a transaction, runs the statement and commits; any
        /// exception rolls back and is rethrown, and finally closes the connection in every case.
        /// </summary>
        private void ExecNoReturnSql(string sDns, string SQL)
        {
            System.Data.SqlClient.SqlConnection oConn = new System.Data.SqlClient.SqlConnection(sDns);
            System.Data.SqlClient.SqlTransaction trnsn = null;
            try
            {
                oConn.Open();

                trnsn = oConn.BeginTransaction();
                System.Data.SqlClient.SqlCommand myCommand = new System.Data.SqlClient.SqlCommand(SQL, oConn);
                myCommand.Transaction = trnsn;
                myCommand.ExecuteNonQuery();

                trnsn.Commit();
            }
            catch (System.Data.SqlClient.SqlException err)
            {
                // trnsn is still null if Open or BeginTransaction failed, and then there is
                // nothing to roll back.
                if (trnsn != null)
                    trnsn.Rollback();
                throw err;

            }
            catch (Exception err)
            {
                if (trnsn != null)
                    trnsn.Rollback();
                throw err;
            }
            finally
            {
                oConn.Close();
            }
        }

        /// <summary>
        /// 普通执行sql语句，不使用事务
        /// </summary>
        public void ExecNoTransaction(string sDns, string SQL)
        {
            // Unlike ExecNoReturn, this ignores the remote and g_DbType flags and runs straight on
            // SqlClient in autocommit mode.
            System.Data.SqlClient.SqlConnection oConn = new System.Data.SqlClient.SqlConnection(sDns);
            try
            {
                oConn.Open();
                System.Data.SqlClient.SqlCommand myCommand = new System.Data.SqlClient.SqlCommand(SQL, oConn);
                // CommandTimeout is in seconds, so 10000 allows about 2 hours 46 minutes before
                // the command is cancelled.
                myCommand.CommandTimeout = 10000;
                myCommand.ExecuteNonQuery();
            }
            catch (System.Data.SqlClient.SqlException err)
            {
                throw err;

            }
            catch (Exception err)
            {
                throw err;
            }
            finally
            {
                oConn.Close();
            }
        }


        /// <summary>
        /// OleDb counterpart of ExecNoReturnSql, with the same order of open, begin, execute and
        /// commit, and a rollback on any exception.
        /// </summary>
        private void ExecNoReturnOleDb(string sDns, string SQL)
        {
            System.Data.OleDb.OleDbConnection oConn = new System.Data.OleDb.OleDbConnection(sDns);
            System.Data.OleDb.OleDbTransaction trnsn = null;
            try
            {
                oConn.Open();

                trnsn = oConn.BeginTransaction();
                System.Data.OleDb.OleDbCommand myCommand = new System.Data.OleDb.OleDbCommand(SQL, oConn);
                myCommand.Transaction = trnsn;
                myCommand.ExecuteNonQuery();

                trnsn.Commit();
            }
            catch (System.Data.SqlClient.SqlException err)
            {
                if (trnsn != null)
                    trnsn.Rollback();
                throw err;
            }
            catch (Exception err)
            {
                if (trnsn != null)
                    trnsn.Rollback();
                throw err;
            }
            finally
            {
                oConn.Close();
            }
        }


        /// <summary>
        /// Runs the query through GetDataSet and returns the trimmed text of FieldName in the first
        /// row, e.g. "  42 " becomes "42". It returns null when GetDataSet returned null, and ""
        /// when there are no rows or the value is DBNull. FieldName has to be a column of the
        /// result.
        /// </summary>
        public string GetNumberName(string sDns, string SQL, string FieldName)
        {
            DataSet myDataSet = new DataSet();
            myDataSet = this.GetDataSet(sDns, SQL);
            if (myDataSet != null)
            {
                // Indexing Tables[0] requires the query to produce a result set.
                if (myDataSet.Tables[0].Rows.Count > 0)
                {
                    if (Information.IsDBNull(myDataSet.Tables[0].Rows[0][FieldName]))
                        return "";
                    else
                        return Strings.Trim(Microsoft.VisualBasic.CompilerServices.Conversions.ToString(myDataSet.Tables[0].Rows[0][FieldName]));
                }
                else
                {
                    return "";
                }
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Inside one SqlClient transaction, it runs UpDateSQL if given, then writes back the table
        /// named by Ds.Tables[0].TableName using commands built from the SQL select, then runs
        /// UpDateSQL1 if given. A failure in any step rolls back all of them.
        /// </summary>
        public long UpdateDataSet(string sDns, string SQL, System.Data.DataSet Ds, string UpDateSQL = "", string UpDateSQL1 = "")
        {
            //更新记录集
            System.Data.SqlClient.SqlConnection oConn1;
            System.Data.SqlClient.SqlTransaction trnsn = null;
            System.Data.SqlClient.SqlDataAdapter oDa;
            long RetValue = 0;

            oConn1 = new System.Data.SqlClient.SqlConnection(sDns);
            try
            {
                oConn1.Open();
                trnsn = oConn1.BeginTransaction();
                if (Strings.StrComp(UpDateSQL, "", CompareMethod.Binary) != 0)
                {
                    //扩充追加
                    oDa = new System.Data.SqlClient.SqlDataAdapter();
                    oDa.SelectCommand = new System.Data.SqlClient.SqlCommand(UpDateSQL, oConn1);
                    oDa.SelectCommand.Transaction = trnsn;
                    oDa.SelectCommand.ExecuteNonQuery();
                }
                oDa = new System.Data.SqlClient.SqlDataAdapter();
                oDa.SelectCommand = new System.Data.SqlClient.SqlCommand(SQL, oConn1);
                oDa.SelectCommand.Transaction = trnsn;
                // The builder derives INSERT, UPDATE and DELETE commands from the select, so the
                // select has to return key columns of a single table.
                System.Data.SqlClient.SqlCommandBuilder oCb = new System.Data.SqlClient.SqlCommandBuilder(oDa);

                // Update sends only rows whose RowState is Added, Modified or Deleted, and accepts
                // their changes when they succeed.
                oDa.Update(Ds, Ds.Tables[0].TableName.ToString());
                if (Strings.StrComp(UpDateSQL1, "", CompareMethod.Binary) != 0)
                {
                    //扩充追加
                    oDa = new System.Data.SqlClient.SqlDataAdapter();
                    oDa.SelectCommand = new System.Data.SqlClient.SqlCommand(UpDateSQL1, oConn1);
                    oDa.SelectCommand.Transaction = trnsn;
                    oDa.SelectCommand.ExecuteNonQuery();
                }
                trnsn.Commit();
                return RetValue;
            }
            catch (System.Data.SqlClient.SqlException err)
            {
                if (trnsn != null)
                    trnsn.Rollback();
                throw err;
            }
            catch (Exception err)
            {
                if (trnsn != null)
                    trnsn.Rollback();
                throw err;
            }
            finally
            {
                oConn1.Close();
            }
        }

        /// <summary>
        /// Writes the pending changes of myTableName in myDataSet back without a transaction, using
        /// commands generated from mySelectQuery, and returns the same DataSet object it was given.
        /// </summary>
        public System.Data.DataSet CreateCmdsAndUpdate(System.Data.DataSet myDataSet, string myConnection, string mySelectQuery, string myTableName)
        {
            System.Data.SqlClient.SqlConnection myConn;
            System.Data.SqlClient.SqlDataAdapter myDataAdapter;
            myConn = new System.Data.SqlClient.SqlConnection(myConnection);
            myDataAdapter = new System.Data.SqlClient.SqlDataAdapter();
            myDataAdapter.SelectCommand = new System.Data.SqlClient.SqlCommand(mySelectQuery, myConn);
            System.Data.SqlClient.SqlCommandBuilder myCommandBuilder = new System.Data.SqlClient.SqlCommandBuilder(myDataAdapter);
            // The connection is opened before Update so that it stays open for the whole batch of
            // generated commands.
            myConn.Open();
            myDataAdapter.Update(myDataSet, myTableName);
            myConn.Close();
            return myDataSet;
        }


        /// <summary>
        /// 返回查询结果，执行sql语句，如果执行时间超过time（秒），则中断
        /// </summary>
        /// <param name="Time">时间 秒</param>
        public DataSet ExecCommandTimeOut(string sDns, string SQL, int Time = 1000)
        {
            // Fills a new DataSet from the query on SqlClient; Time becomes CommandTimeout in
            // seconds, so the default of 1000 allows 16 minutes 40 seconds.
            System.Data.SqlClient.SqlConnection oConn = new System.Data.SqlClient.SqlConnection(sDns);
            try
            {
                oConn.Open();
                System.Data.SqlClient.SqlCommand myCommand = new System.Data.SqlClient.SqlCommand(SQL, oConn);
                myCommand.CommandTimeout = Time;
                System.Data.SqlClient.SqlDataAdapter myda = new System.Data.SqlClient.SqlDataAdapter(myCommand);
                // Fill the DataSet.  
                DataSet myDataSet = new DataSet();
                myda.Fill(myDataSet);
                return myDataSet;

            }
            catch (System.Data.SqlClient.SqlException err)
            {
                throw err;
            }
            catch (Exception err)
            {
                throw err;
            }
            finally
            {
                oConn.Close();
            }

        }
    }
}
