// Stand-in for the remoting database server class RemotDatabaseAccess.RDAccess, which is not in the
// project. 036 DBAcess reaches it through .NET Remoting when g_InternetServer = 1; hosted in a
// remoting server, this class runs the SQL it is handed against the server's database.
using System;
using System.Data;
using System.Data.OleDb;
using System.Data.SqlClient;
using Microsoft.VisualBasic;

namespace RemotDatabaseAccess
{
    public class RDAccess : MarshalByRefObject
    {
        public Collection GetCollection(string sDns, string SQL, int dbType)
        {
            var result = new Collection();
            foreach (DataRow row in GetDataSet(sDns, SQL, dbType).Tables[0].Rows)
                result.Add(row.ItemArray);
            return result;
        }

        public DataSet GetDataSet(string sDns, string SQL, int dbType)
        {
            var ds = new DataSet();
            if (dbType == 0)
                using (var da = new SqlDataAdapter(SQL, sDns)) da.Fill(ds);
            else
                using (var da = new OleDbDataAdapter(SQL, sDns)) da.Fill(ds);
            return ds;
        }

        public void ExecNoReturn(string sDns, string SQL, int dbType)
        {
            IDbConnection conn = dbType == 0 ? (IDbConnection)new SqlConnection(sDns) : new OleDbConnection(sDns);
            using (conn)
            {
                conn.Open();
                var tran = conn.BeginTransaction();
                var cmd = conn.CreateCommand();
                cmd.Transaction = tran;
                cmd.CommandText = SQL;
                try { cmd.ExecuteNonQuery(); tran.Commit(); }
                catch { tran.Rollback(); throw; }
            }
        }
    }
}
