using System.Data;
using MyDBTools;

// The message tables (BL.Message.BIZ): the message log and its recipients, the templates, the delivery groups and
// the payees they send to. Reads and writes go through DBSQLTool, so they join an ambient TransactionScope.
namespace DB.Message.DAT.SQL
{
    internal static class Db
    {
        internal static DBBaseTool.ParameterCollection Prms(params (string Name, object Value, SqlDbType Type)[] prms)
        {
            var pc = new DBBaseTool.ParameterCollection();
            foreach (var p in prms) pc.Add(DBSQLTool.GetSqlParameter(p.Name, p.Value, p.Type));
            return pc;
        }
    }

    public static class mmsMessage
    {
        /// <summary>The message (msmYear, msmNo); with no match, the empty table with the columns.</summary>
        public static DataTable SelectData(int pMsmYear, int pMsmNo)
        {
            return DBSQLTool.GetDBTable("SELECT msmYear, msmNo, msgGroupNo, msmTitle, msmContent, msmAttachment FROM mmsMessage WHERE msmYear = @msmYear AND msmNo = @msmNo",
                Db.Prms(("@msmYear", pMsmYear, SqlDbType.Int), ("@msmNo", pMsmNo, SqlDbType.Int)));
        }

        public static int InsertData(DataRow pRow)
        {
            return DBSQLTool.GetDBExec("INSERT INTO mmsMessage (msmYear, msmNo, msgGroupNo, msmTitle, msmContent, msmAttachment) VALUES (@msmYear, @msmNo, @msgGroupNo, @msmTitle, @msmContent, @msmAttachment)",
                Db.Prms(("@msmYear", pRow["msmYear"], SqlDbType.Int), ("@msmNo", pRow["msmNo"], SqlDbType.Int), ("@msgGroupNo", pRow["msgGroupNo"], SqlDbType.Int),
                    ("@msmTitle", pRow["msmTitle"], SqlDbType.NVarChar), ("@msmContent", pRow["msmContent"], SqlDbType.NVarChar), ("@msmAttachment", pRow["msmAttachment"], SqlDbType.NVarChar)));
        }
    }

    public static class mmsSended
    {
        /// <summary>The recipients of message (msmYear, msmNo); with no match, the empty table with the columns.</summary>
        public static DataTable SelectData(int pMsmYear, int pMsmNo)
        {
            return DBSQLTool.GetDBTable("SELECT msmYear, msmNo, payCode, msgGroupNo, msmEMail, msmName FROM mmsSended WHERE msmYear = @msmYear AND msmNo = @msmNo",
                Db.Prms(("@msmYear", pMsmYear, SqlDbType.Int), ("@msmNo", pMsmNo, SqlDbType.Int)));
        }

        public static int InsertData(DataRow pRow)
        {
            return DBSQLTool.GetDBExec("INSERT INTO mmsSended (msmYear, msmNo, payCode, msgGroupNo, msmEMail, msmName) VALUES (@msmYear, @msmNo, @payCode, @msgGroupNo, @msmEMail, @msmName)",
                Db.Prms(("@msmYear", pRow["msmYear"], SqlDbType.Int), ("@msmNo", pRow["msmNo"], SqlDbType.Int), ("@payCode", pRow["payCode"], SqlDbType.VarChar),
                    ("@msgGroupNo", pRow["msgGroupNo"], SqlDbType.Int), ("@msmEMail", pRow["msmEMail"], SqlDbType.VarChar), ("@msmName", pRow["msmName"], SqlDbType.NVarChar)));
        }
    }

    public static class mmsMsgTemplate
    {
        public static DataTable SelectData(int pMmtNo)
        {
            return DBSQLTool.GetDBTable("SELECT * FROM mmsMsgTemplate WHERE mmtNo = @mmtNo", Db.Prms(("@mmtNo", pMmtNo, SqlDbType.Int)));
        }
    }

    public static class mmsGroupName
    {
        /// <summary>The group's members whose stop date (yyyy/MM/dd) is not before pMsgStopDate, with their
        /// payee columns (payCode, payName, payEMail, ...) and the group's number and name.</summary>
        public static DataTable SelectMailListData(int pMsgGroupNo, string pMsgStopDate)
        {
            return DBSQLTool.GetDBTable("SELECT G.msgGroupNo, G.msgGroupName, P.* FROM mmsGroupName G JOIN mmsGroupMember M ON M.msgGroupNo = G.msgGroupNo JOIN basPayName P ON P.payCode = M.payCode"
                + " WHERE G.msgGroupNo = @msgGroupNo AND (M.mgmStopDate IS NULL OR M.mgmStopDate = '' OR M.mgmStopDate >= @stopDate) ORDER BY P.payCode",
                Db.Prms(("@msgGroupNo", pMsgGroupNo, SqlDbType.Int), ("@stopDate", pMsgStopDate, SqlDbType.VarChar)));
        }
    }

    public static class basPayName
    {
        public static DataTable SelectData(string pPayCode)
        {
            return DBSQLTool.GetDBTable("SELECT * FROM basPayName WHERE payCode = @payCode", Db.Prms(("@payCode", pPayCode, SqlDbType.VarChar)));
        }
    }
}
