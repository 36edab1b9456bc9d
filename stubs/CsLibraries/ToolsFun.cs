// Stand-in for the maker's ToolsFun library (the original is not available): only the members the
// parts call. The database work is handed on to the MyDBTools stand-in, so both share one way of
// opening connections and of joining the caller's or the ambient transaction.
using System;
using System.Configuration;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using MyDBTools;

namespace ToolsFun
{
    public static class MsDbFun
    {
        /// <summary>A new, unopened connection: the given connection string, else the configuration's entry (SqlDbConnStr by default).
        /// It stays out of the ambient TransactionScope (Enlist=false): its callers run their own SqlTransaction on it while the
        /// data layer works on the scope's connection, and under Mono a second connection in one scope would need MSDTC.</summary>
        public static SqlConnection NewConn(string pConnStrName = null, string pConnStr = null)
        {
            return new SqlConnection(new SqlConnectionStringBuilder(pConnStr ?? ConfigurationManager.ConnectionStrings[pConnStrName ?? "SqlDbConnStr"].ConnectionString) { Enlist = false }.ConnectionString);
        }

        /// <summary>The first column of the first row, or pDefault when there is none or it is NULL.</summary>
        public static object GetDbVal(string pSql, DBBaseTool.ParameterCollection pParameters, ref SqlConnection pConn, ref SqlTransaction pTran, object pDefault = null)
        {
            return DBSQLTool.GetDBVal(pSql, pParameters, pConn, pTran) ?? pDefault;
        }

        public static DataTable GetDbTable(SqlCommand pCmd, ref SqlConnection pConn, ref SqlTransaction pTran)
        {
            return DBSQLTool.GetDBTable(pCmd.CommandText, TakeParameters(pCmd), pConn, pTran);
        }

        public static int GetDbExec(SqlCommand pCmd, ref SqlConnection pConn, ref SqlTransaction pTran)
        {
            return DBSQLTool.GetDBExec(pCmd.CommandText, TakeParameters(pCmd), pConn, pTran);
        }

        /// <summary>The next number of pNoColumn within pYearColumn = pYear: the largest so far plus pStep
        /// (pStep when the year has none). pLock is false at every call and is not used. Inside a TransactionScope it reads on the
        /// scope's connection, where the callers insert the numbered rows: on pConn (not enlisted, see NewConn) it would not see
        /// them, and a loop would draw the same number again.</summary>
        public static int GetDbTableYearInc(string pTable, string pYearColumn, int pYear, string pNoColumn, int pStep, bool pLock, ref SqlConnection pConn, ref SqlTransaction pTran)
        {
            var pc = new DBBaseTool.ParameterCollection();
            pc.Add(DBSQLTool.GetSqlParameter("@pYear", pYear, SqlDbType.Int));
            string sql = "SELECT ISNULL(MAX(" + pNoColumn + "), 0) + @pStep FROM " + pTable + " WHERE " + pYearColumn + " = @pYear";
            pc.Add(DBSQLTool.GetSqlParameter("@pStep", pStep, SqlDbType.Int));
            bool ambient = System.Transactions.Transaction.Current != null;
            return Convert.ToInt32(DBSQLTool.GetDBVal(sql, pc, ambient ? null : pConn, ambient ? null : pTran));
        }

        private static DBBaseTool.ParameterCollection TakeParameters(SqlCommand pCmd)
        {
            var pc = new DBBaseTool.ParameterCollection();
            pc.AddRange(pCmd.Parameters.Cast<SqlParameter>());
            return pc;
        }
    }

    public static class StrFun
    {
        /// <summary>The integer at the start of the value's text, as C's atoi reads it; 0 when there is none.</summary>
        public static int atoi(object pValue)
        {
            string s = Convert.ToString(pValue)?.Trim() ?? "";
            int i = (s.StartsWith("-") || s.StartsWith("+")) ? 1 : 0;
            while (i < s.Length && char.IsDigit(s[i])) i++;
            int n;
            return int.TryParse(s.Substring(0, i), out n) ? n : 0;
        }
    }

    // ---- BL.Act.WS ----
    public static class WebDateFun
    {
        /// <summary>A date text as the Gregorian "yyyy/MM/dd" (pKind 0, the kind the callers use): a ROC year (below 1911,
        /// "113/01/02" or "1130102") is turned Gregorian; a text that is no date is given back as it is.</summary>
        public static string StrToDate(this string pDate, int pKind = 0)
        {
            string s = (pDate ?? "").Trim();
            string[] p = s.Split('/', '-', '.');
            if (p.Length == 1 && s.Length >= 7 && s.All(char.IsDigit)) p = new[] { s.Substring(0, s.Length - 4), s.Substring(s.Length - 4, 2), s.Substring(s.Length - 2) };
            if (p.Length != 3 || !int.TryParse(p[0], out int y) || !int.TryParse(p[1], out int m) || !int.TryParse(p[2].Split(' ')[0], out int d)) return pDate;
            if (y < 1911) y += 1911;
            try { return new DateTime(y, m, d).ToString("yyyy/MM/dd", System.Globalization.CultureInfo.InvariantCulture); }
            catch (ArgumentOutOfRangeException) { return pDate; }
        }
    }
}
