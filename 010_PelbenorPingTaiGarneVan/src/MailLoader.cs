/*
 * Reads and updates mail records in SQL Server: mail bodies by account, sender or recipient,
 * unsent auto-send mail, received mail data, attachments and blind-copy customer lists. Most
 * methods build SQL text with string.Format and run it through BaseFunctonWrapper.GetDataTable or
 * BaseFunction.ExecNoReturn, doubling single quotes in string arguments. SaveBCCList alone opens
 * its own connection and uses parameters. The flag values written here drive later reads:
 * auto-send rows go from 0 to 1, and blind-copy rows inserted with flag 1 are excluded by
 * LoadBCCList.
 */
using System;
using System.Data;
using System.Data.SqlClient;

namespace Pelbenor.PingTai.GarneVan
{
    class MailLoader
    {
        /// <summary>
        /// Doubles each single quote so the value can sit inside a quoted SQL literal; for example,
        /// O'Brien becomes O''Brien. Null stays null, which string.Format renders as empty text.
        /// </summary>
        private static string SqlEscape(string value)
        {
            return value == null ? null : value.Replace("'", "''");
        }

        public DataTable LoadMailByType(string mailServerAddr, MailDataTypeEnum type)
        {
            // The enum is cast to its integer value and compared to Ftype as a quoted literal;
            // rows come back newest first.
            string sqlReadAll = string.Format("select FId,FDate,FSubject,FTo,FFrom from t_MailBody where FMailAddress = '{0}' and Ftype = '{1}' Order By FDate desc",
                SqlEscape(mailServerAddr), (int)(type));

            return BaseFunctonWrapper.GetDataTable(sqlReadAll);
        }

        public DataTable LoadAutoSendMail()
        {
            // Flag 0 selects rows that FlagAutoSendMailSend has not yet set to 1.
            string sqlReadAll = string.Format("select * from t_AutoSendMail where  FSendFlag = 0 ");

            return BaseFunctonWrapper.GetDataTable(sqlReadAll);
        }

        public DataTable LoadMailDataByID(int id)
        {
            string sqlReadAll = string.Format("select * from t_RecvMail_Data where FID = '{0}'",
                id);

            return BaseFunctonWrapper.GetDataTable(sqlReadAll);
        }

        public DataTable LoadMailAttach(int id)
        {
            string sqlReadAll = string.Format("select * from t_MailAttachment where FID = '{0}'",
                id);

            return BaseFunctonWrapper.GetDataTable(sqlReadAll);
        }

        public void FlagMailBodySend(int id)
        {
            // Sets FType to 2, so a later LoadMailByType call with the enum member whose value is
            // 2 will return this mail body.
            string sqlText = string.Format(" update t_MailBody Set FType = {0} WHERE FID = {1}",
                2, id);

            BaseFunction.ExecNoReturn(sqlText);
      
        }

        public void FlagAutoSendMailSend(int id, string to, string subject)
        {
            string sqlText = string.Format(" update t_AutoSendMail Set FSendFlag = {0} WHERE FID = {1}",
             1, id);

            BaseFunction.ExecNoReturn(sqlText);

            // This log insert runs only after the flag update has returned; to and subject are
            // escaped because they sit inside a quoted literal.
            string writeLogSql = string.Format("insert into BsLog(FRithtID,FUserName,FText) values('','Admin','发送邮件成功:{0}  {1}')", SqlEscape(to), SqlEscape(subject));

            BaseFunction.ExecNoReturn(writeLogSql);

        }

        public DataTable LoadMailByFrom(string mailFrom, MailDataTypeEnum type)
        {
            string sqlReadAll = string.Format("select * from t_MailBody where FFrom ='{0}' and Ftype = '{1}'   Order By FDate desc",
                SqlEscape(mailFrom), (int)(type));

            return BaseFunctonWrapper.GetDataTable(sqlReadAll);
        }
        public DataTable LoadMailByTo(string mailFrom, MailDataTypeEnum type)
        {
            // The surrounding % wildcards match the address anywhere in FTO, so a field holding
            // several recipients still matches.
            string sqlReadAll = string.Format("select * from t_MailBody where FTO like '%{0}%' and Ftype = '{1}'   Order By FDate desc",
                SqlEscape(mailFrom), (int)(type));

            return BaseFunctonWrapper.GetDataTable(sqlReadAll);
        }

        public DataTable LoadBCCList(int mailID)
        {
            // The first query collects the customer IDs still at flag 0 for this mail.
            string sqlReadAll = string.Format(@"select FCustID from t_mailbcclist t1 
 where t1.fid = {0} and fsendflag = 0 ", mailID);

            DataTable tmpTable = BaseFunctonWrapper.GetDataTable(sqlReadAll);
            if (tmpTable.Rows.Count > 0)
            {
                string inSQL = Util.GetInSQL(tmpTable.Select(), "FCustID");
                // Returns customers whose parent is in that ID list and who have a non-empty
                // FHMail. The left join keeps only customers with no flag-1 row for this mail, so
                // anyone already saved by SaveBCCList is left out.
                sqlReadAll = string.Format(@"select t1.FID,t1.FNo,t1.FHName,t1.FHMail from bsCust t1 
 LEFT JOIN t_mailbcclist t2 on t1.FID = t2.FCustID and t2.FSendFlag = 1 and t2.FID = {1} 
 where t2.FID is null and t1.FParentID in ({0}) and t1.FHMail <> '' ", inSQL, mailID);


                tmpTable = BaseFunctonWrapper.GetDataTable(sqlReadAll);

                return tmpTable;
            }

            // Returns null rather than an empty table when no flag-0 rows exist, so callers must
            // check for null.
            return null;
        }

        public void SaveBCCList(int mailID, int[] ids)
        {
            using (SqlConnection conn = new SqlConnection(PelbeNorEnum.g_ConnString))
            {
                // 打开数据库连接。
                conn.Open();

                SqlDataAdapter add = new SqlDataAdapter();
                // Selectcommand 属性引用此与 SqlDataAdapter 关联的查询命令(已建立连接)。

                // 查询用户选择的数据
                add.SelectCommand = new SqlCommand("select FID,FCustID,FSendFlag from t_MailBCCList where FID = @id and FSendFlag = 2",
                    conn);
                add.InsertCommand = new SqlCommand("insert into t_MailBCCList(FID,FCustID,FSendFlag) values (@id,@custid,1) ", conn);

                add.SelectCommand.Parameters.Add("@id", SqlDbType.Int).Value = mailID;

                add.InsertCommand.Parameters.Add("@id", SqlDbType.Int).SourceColumn = "FID";
                add.InsertCommand.Parameters.Add("@custid", SqlDbType.Int, 4).SourceColumn = "FCustID";

                // UpdatedRowSource None is needed for batched commands, and an UpdateBatchSize of
                // 0 lets the adapter use the largest batch the server can handle.
                add.InsertCommand.UpdatedRowSource = UpdateRowSource.None;
                add.UpdateBatchSize = 0;

                DataTable tmpTable = new DataTable();
                add.Fill(tmpTable);  //  填充 DataTable

                // Each ID becomes an Added row, so Update sends one insert per entry. Duplicate
                // IDs are inserted twice, and an empty array inserts nothing.
                foreach(int id in ids)
                {
                    DataRow dr = tmpTable.NewRow();
                    dr["FID"] = mailID;
                    dr["FCustID"] = id;
                    tmpTable.Rows.Add(dr);
                }

                add.Update(tmpTable);

                conn.Close();
            }
        }

        private static string IntToString(int i)
        {
            return i.ToString();
        }

        public static int CalcSelectCustCount(int[] idArray)
        {
            // Joins the IDs into an IN list; for example, [3, 7] becomes "3,7".
            string[] newStr = Array.ConvertAll<int, string>(idArray, IntToString);
            string joinstr = string.Join(",", newStr);

            string sqlReadAll = string.Format(@"select count(*) from bsCust t1 
 where t1.FParentID in ({0}) ", joinstr);


            DataTable tmpTable = BaseFunctonWrapper.GetDataTable(sqlReadAll);
            if (tmpTable.Rows.Count > 0)
            {
                // A count query returns a single cell, which is read here; the 0 below is returned
                // only if no row comes back.
                return Util.ToInt(tmpTable.Rows[0][0]);
            }

            return 0;
        }
    }
}
