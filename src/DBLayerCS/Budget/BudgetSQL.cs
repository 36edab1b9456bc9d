using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using MyDBTools;

// The budget-control tables (BL.Budget.BIZ): the over-budget rules chkActBgtCode and the budgets bgtBudget. The callers' SELECT, WHERE
// (starting with AND, on alias A) and ORDER fragments are appended as given; values go in as parameters. Reads and writes
// go through DBSQLTool, so they join an ambient TransactionScope.
namespace DB.BudgetCS.DAT.SQL
{
    internal static class Db
    {
        /// <summary>SELECT pSELECT (A.* by default) FROM pTable A WHERE 1=1, the key tests of the non-null keys, pWHERE, ORDER BY pORDER.</summary>
        internal static DataTable Select(string pTable, string pSELECT, string pWHERE, string pORDER, (string Col, int? Val)[] pKeys, SqlConnection pCn = null, SqlTransaction pTr = null)
        {
            var pc = new DBBaseTool.ParameterCollection();
            string sql = "SELECT " + (pSELECT ?? "A.*") + " FROM " + pTable + " A WHERE 1=1" + Keys(pKeys, pc) + " " + pWHERE;
            if (!string.IsNullOrEmpty(pORDER)) sql += " ORDER BY " + pORDER;
            return DBSQLTool.GetDBTable(sql, pc, pCn, pTr);
        }

        internal static string Keys((string Col, int? Val)[] pKeys, DBBaseTool.ParameterCollection pc)
        {
            string where = "";
            foreach (var k in pKeys.Where(k => k.Val.HasValue))
            {
                where += " AND A." + k.Col + " = @" + k.Col;
                pc.Add(DBSQLTool.GetSqlParameter("@" + k.Col, k.Val.Value, SqlDbType.Int));
            }
            return where;
        }

        /// <summary>The value as the column's type: DBNull for null, DBNull or a blank text in a number column.</summary>
        internal static object Value(object v, SqlDbType t)
        {
            if (v == null || v == DBNull.Value || (t != SqlDbType.VarChar && v is string s && s.Trim() == "")) return DBNull.Value;
            return t == SqlDbType.Int ? Convert.ToInt32(v) : t == SqlDbType.Money ? Convert.ToDecimal(v) : (object)Convert.ToString(v);
        }
    }

    public static class chkActBgtCode
    {
        static readonly string[] KeyCols = { "codCodeVer", "chsNo", "chkNo" };
        static readonly string[] IntCols = { "codCodeVer", "chsNo", "chkNo", "chkOulYear", "chkPercent", "chkGroupNo" };

        static SqlDbType TypeOf(string col) => IntCols.Contains(col) ? SqlDbType.Int : col == "chkMoney" ? SqlDbType.Money : SqlDbType.VarChar;

        /// <summary>The table's columns the row carries, each with its parameter.</summary>
        static List<string> Columns(DataRow pDr, DBBaseTool.ParameterCollection pc)
        {
            var cols = new List<string>();
            foreach (DataColumn c in pDr.Table.Columns)
            {
                cols.Add(c.ColumnName);
                pc.Add(DBSQLTool.GetSqlParameter("@" + c.ColumnName, Db.Value(pDr[c], TypeOf(c.ColumnName)), TypeOf(c.ColumnName)));
            }
            return cols;
        }

        static (string, int?)[] Keys(int? pcodCodeVer, int? pchsNo, int? pchkNo) => new (string, int?)[] { ("codCodeVer", pcodCodeVer), ("chsNo", pchsNo), ("chkNo", pchkNo) };

        public static DataTable SelectData(string pSELECT, string pWHERE, string pORDER, int? pcodCodeVer = null, int? pchsNo = null, int? pchkNo = null)
        {
            return Db.Select("chkActBgtCode", pSELECT, pWHERE, pORDER, Keys(pcodCodeVer, pchsNo, pchkNo));
        }

        public static int InsertData(DataRow pDr)
        {
            var pc = new DBBaseTool.ParameterCollection();
            var cols = Columns(pDr, pc);
            return DBSQLTool.GetDBExec("INSERT INTO chkActBgtCode (" + string.Join(", ", cols) + ") VALUES (@" + string.Join(", @", cols) + ")", pc);
        }

        /// <summary>The seeds' insert: the same row insert, for rows whose every column is text.</summary>
        public static int InsertDataV2(DataRow pDr) => InsertData(pDr);

        /// <summary>With a row: its non-key columns, on its key. Else SET pSET on the rows matching pWHERE, with pParameters.</summary>
        public static int UpdateData(string pSET, string pWHERE, Dictionary<string, object> pParameters, string[] pMoneyField, DataRow pDr)
        {
            var pc = new DBBaseTool.ParameterCollection();
            if (pDr == null)
                return DBSQLTool.GetDBExec("UPDATE chkActBgtCode SET " + pSET + Where(pWHERE, null, null, null, pParameters, pc), pc);
            var cols = Columns(pDr, pc).Where(c => !KeyCols.Contains(c));
            return DBSQLTool.GetDBExec("UPDATE chkActBgtCode SET " + string.Join(", ", cols.Select(c => c + " = @" + c))
                + " WHERE codCodeVer = @codCodeVer AND chsNo = @chsNo AND chkNo = @chkNo", pc);
        }

        /// <summary>Deletes the rows matching the non-null keys and pWHERE (with pParameters).</summary>
        public static int DeleteData(string pWHERE, Dictionary<string, object> pParameters, string[] pMoneyField, int? pcodCodeVer, int? pchsNo, int? pchkNo)
        {
            var pc = new DBBaseTool.ParameterCollection();
            return DBSQLTool.GetDBExec("DELETE FROM chkActBgtCode" + Where(pWHERE, pcodCodeVer, pchsNo, pchkNo, pParameters, pc), pc);
        }

        // The caller's WHERE names the table A: the target rows are those of A that match it.
        static string Where(string pWHERE, int? pcodCodeVer, int? pchsNo, int? pchkNo, Dictionary<string, object> pParameters, DBBaseTool.ParameterCollection pc)
        {
            if (pParameters != null)
                foreach (var p in pParameters) pc.Add(new SqlParameter(p.Key, p.Value ?? DBNull.Value));
            return " WHERE EXISTS (SELECT 1 FROM chkActBgtCode A WHERE A.codCodeVer = chkActBgtCode.codCodeVer AND A.chsNo = chkActBgtCode.chsNo AND A.chkNo = chkActBgtCode.chkNo"
                + Db.Keys(Keys(pcodCodeVer, pchsNo, pchkNo), pc) + " " + pWHERE + ")";
        }

        /// <summary>codCodeVer and oulOutlayCode of the year's outlay codes.</summary>
        public static DataTable SelectInitialByOutlayCodeData(string pSELECT, string pWHERE, string pORDER, int pcodCodeVer)
        {
            return Db.Select("codOutlayCode", pSELECT ?? "A.codCodeVer, A.oulOutlayCode", pWHERE, pORDER ?? "A.oulOutlayCode", new (string, int?)[] { ("codCodeVer", pcodCodeVer) });
        }

        /// <summary>codCodeVer and oulOutlayCode of the year's PN outlay codes.</summary>
        public static DataTable SelectInitialByOutlayCodePNData(string pSELECT, string pWHERE, string pORDER, int pcodCodeVer)
        {
            return Db.Select("codOutlayCodePN", pSELECT ?? "A.codCodeVer, A.oulOutlayCode", pWHERE, pORDER ?? "A.oulOutlayCode", new (string, int?)[] { ("codCodeVer", pcodCodeVer) });
        }

        /// <summary>The rules of the code set's year that apply to it (pTempTable: its one-row SELECT, columns as OverBgtObject): a rule's
        /// blank or NULL field matches anything, its codes match as prefixes. On the caller's connection and transaction.</summary>
        public static DataTable SelectCheckOverBgtData(string pSELECT, string pWHERE, string pORDER, string pTempTable, SqlConnection pCn, SqlTransaction pTr)
        {
            string from = "(SELECT C.* FROM chkActBgtCode C, (" + pTempTable + ") T WHERE C.codCodeVer = T.CodeVer"
                + " AND ISNULL(NULLIF(C.chkOulYear, 0), ISNULL(T.OulYear, 0)) = ISNULL(T.OulYear, 0)"
                + " AND ISNULL(T.PlanCode, '') LIKE ISNULL(C.chkPlanCode, '') + '%' AND ISNULL(T.OulCode, '') LIKE ISNULL(C.chkOulCode, '') + '%'"
                + " AND ISNULL(T.PlanCodePN, '') LIKE ISNULL(C.chkPlanCodePN, '') + '%' AND ISNULL(T.OulCodePN, '') LIKE ISNULL(C.chkOulCodePN, '') + '%'"
                + " AND ISNULL(C.chkBizCode, '') IN ('', ISNULL(T.BizCode, '')) AND ISNULL(C.chkBgtSourCode, '') IN ('', ISNULL(T.BgtSourCode, ''))"
                + " AND ISNULL(C.chkAccKind, '') IN ('', ISNULL(T.AccKind, '')) AND ISNULL(C.chkBgtDepCode, '') IN ('', ISNULL(T.BgtDepCode, '')))";
            return Db.Select(from, pSELECT, pWHERE, pORDER ?? "A.codCodeVer, A.chsNo, A.chkNo", new (string, int?)[0], pCn, pTr);
        }
    }

    public static class bgtBudget
    {
        /// <summary>The rows of pTableName (bgtBudget by default) matching the non-null keys and pWHERE.</summary>
        public static DataTable SelectData(string pSELECT, string pWHERE, string pORDER, int? pbgtYear, int? pbgtNo, string pTableName)
        {
            return Db.Select(pTableName ?? "bgtBudget", pSELECT, pWHERE, pORDER, new (string, int?)[] { ("bgtYear", pbgtYear), ("bgtNo", pbgtNo) });
        }
    }
}
