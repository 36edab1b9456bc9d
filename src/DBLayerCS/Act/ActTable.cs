using System;
using System.Collections.Generic;
using System.Configuration;
using System.Data;
using System.Data.SqlClient;
using System.Globalization;
using System.Linq;
using System.Reflection;
using MyDBTools;

// The case/payment and code tables of BL.Act.WS (DB.Act.DAT.SQL.<table>): one shared piece of table access; each table class names
// its key columns (static field Keys, in the order of its key arguments) and, where it has one, its "Ext" query (static field
// Ext). The callers' SELECT, WHERE (starting with AND, on alias A) and ORDER fragments are used as given; values go in as
// parameters. Reads and writes go through DBSQLTool, so they join an ambient TransactionScope. pTableName (the trailing
// argument some callers pass): another table of the same shape to work on.
namespace DB.Act.DAT
{
    public abstract class ActTable<T> where T : ActTable<T>
    {
        static object Field(string name) => typeof(T).GetField(name, BindingFlags.NonPublic | BindingFlags.Static)?.GetValue(null);
        static string[] KeyCols => (string[])Field("Keys");
        static string From(bool ext, string pTableName) => ext ? "(" + Field("Ext") + ")" : pTableName ?? typeof(T).Name;
        static readonly Dictionary<string, DataTable> Shapes = new Dictionary<string, DataTable>(StringComparer.OrdinalIgnoreCase);

        /// <summary>" AND A.key = @key" for each non-null key value (in the order of Keys).</summary>
        static string KeyWhere(object[] pKeys, DBBaseTool.ParameterCollection pc)
        {
            string where = "";
            for (int i = 0; i < pKeys.Length; i++)
                if (pKeys[i] != null)
                {
                    where += " AND A." + KeyCols[i] + " = @" + KeyCols[i];
                    pc.Add(new SqlParameter("@" + KeyCols[i], pKeys[i]));
                }
            return where;
        }

        protected static DataTable Select(bool ext, string pSELECT, string pWHERE, string pORDER, string pTableName, params object[] pKeys)
        {
            var pc = new DBBaseTool.ParameterCollection();
            string sql = "SELECT " + (pSELECT ?? "A.*") + " FROM " + From(ext, pTableName) + " A WHERE 1=1" + KeyWhere(pKeys, pc) + " " + pWHERE;
            if (!string.IsNullOrWhiteSpace(pORDER)) sql += " ORDER BY " + pORDER;
            return DBSQLTool.GetDBTable(sql, pc);
        }

        /// <summary>Page pPageIndex (1-based) of pPageSize rows, in pORDER (the key order when none is given): numbered by
        /// ROW_NUMBER (SQL Server 2005 on) or in a #temp table with an IDENTITY column (SQL Server 2000).</summary>
        protected static DataTable Page(bool ext, bool pTempTable, string pSELECT, string pWHERE, string pORDER, int pPageIndex, int pPageSize, string pTableName)
        {
            string order = string.IsNullOrWhiteSpace(pORDER) ? "A." + string.Join(", A.", KeyCols) : pORDER;
            string from = " FROM " + From(ext, pTableName) + " A WHERE 1=1 " + pWHERE;
            string sql = pTempTable
                ? "SELECT IDENTITY(int, 1, 1) AS RowNo, " + (pSELECT ?? "A.*") + " INTO #Page" + from + " ORDER BY " + order
                    + "; SELECT * FROM #Page WHERE RowNo BETWEEN @First AND @Last ORDER BY RowNo; DROP TABLE #Page"
                : "SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY " + order + ") AS RowNo, " + (pSELECT ?? "A.*") + from
                    + ") P WHERE RowNo BETWEEN @First AND @Last ORDER BY RowNo";
            var pc = new DBBaseTool.ParameterCollection();
            pc.Add(DBSQLTool.GetSqlParameter("@First", (pPageIndex - 1) * pPageSize + 1, SqlDbType.Int));
            pc.Add(DBSQLTool.GetSqlParameter("@Last", pPageIndex * pPageSize, SqlDbType.Int));
            DataTable dt = DBSQLTool.GetDBTable(sql, pc);
            dt.Columns.Remove("RowNo");
            return dt;
        }

        public static DataTable SelectPageDataByTempTable(string pSELECT, string pWHERE, string pORDER, int pPageIndex, int pPageSize, string pTableName = null)
            => Page(false, true, pSELECT, pWHERE, pORDER, pPageIndex, pPageSize, pTableName);

        public static DataTable SelectPageDataByRowNumber(string pSELECT, string pWHERE, string pORDER, int pPageIndex, int pPageSize, string pTableName = null)
            => Page(false, false, pSELECT, pWHERE, pORDER, pPageIndex, pPageSize, pTableName);

        /// <summary>The table's columns the row carries, each as a parameter of the column's type (a blank text is NULL
        /// outside text columns).</summary>
        static List<string> Columns(DataRow pDr, string pTable, DBBaseTool.ParameterCollection pc)
        {
            DataTable shape;
            lock (Shapes)
                if (!Shapes.TryGetValue(pTable, out shape))
                    Shapes[pTable] = shape = DBSQLTool.GetDBTable("SELECT * FROM " + pTable + " WHERE 1=2");
            var cols = new List<string>();
            foreach (DataColumn c in shape.Columns)
            {
                if (!pDr.Table.Columns.Contains(c.ColumnName)) continue;
                object v = pDr[c.ColumnName];
                if (v == null || v == DBNull.Value || (c.DataType != typeof(string) && v is string s && s.Trim() == "")) v = DBNull.Value;
                else v = Convert.ChangeType(v, c.DataType, CultureInfo.InvariantCulture);
                cols.Add(c.ColumnName);
                pc.Add(new SqlParameter("@" + c.ColumnName, v));
            }
            return cols;
        }

        public static int InsertData(DataRow pDr, string pTableName = null)
        {
            var pc = new DBBaseTool.ParameterCollection();
            string table = From(false, pTableName);
            var cols = Columns(pDr, table, pc);
            return DBSQLTool.GetDBExec("INSERT INTO " + table + " (" + string.Join(", ", cols) + ") VALUES (@" + string.Join(", @", cols) + ")", pc);
        }

        /// <summary>With a row: its non-key columns, on its key. Else SET pSET on the rows of A matching pWHERE, with pParameters
        /// (names without "@"; those listed in pMoneyField rounded to the configuration's MoneyDecimal places, 0 by default).</summary>
        public static int UpdateData(string pSET = null, string pWHERE = null, Dictionary<string, object> pParameters = null, string[] pMoneyField = null, DataRow pDr = null, string pTableName = null)
        {
            var pc = new DBBaseTool.ParameterCollection();
            string table = From(false, pTableName);
            if (pDr == null)
            {
                Parameters(pParameters, pMoneyField, pc);
                return DBSQLTool.GetDBExec("UPDATE A SET " + pSET + " FROM " + table + " A WHERE 1=1 " + pWHERE, pc);
            }
            var cols = Columns(pDr, table, pc);
            return DBSQLTool.GetDBExec("UPDATE " + table + " SET " + string.Join(", ", cols.Where(c => !KeyCols.Contains(c, StringComparer.OrdinalIgnoreCase)).Select(c => c + " = @" + c))
                + " WHERE " + string.Join(" AND ", KeyCols.Select(k => k + " = @" + k)), pc);
        }

        protected static int Delete(string pWHERE, Dictionary<string, object> pParameters, string[] pMoneyField, string pTableName, params object[] pKeys)
        {
            var pc = new DBBaseTool.ParameterCollection();
            Parameters(pParameters, pMoneyField, pc);
            return DBSQLTool.GetDBExec("DELETE A FROM " + From(false, pTableName) + " A WHERE 1=1" + KeyWhere(pKeys, pc) + " " + pWHERE, pc);
        }

        static void Parameters(Dictionary<string, object> pParameters, string[] pMoneyField, DBBaseTool.ParameterCollection pc)
        {
            int.TryParse(ConfigurationManager.AppSettings["MoneyDecimal"], out int places);
            foreach (var p in pParameters ?? new Dictionary<string, object>())
            {
                object v = p.Value ?? DBNull.Value;
                if (pMoneyField != null && pMoneyField.Contains(p.Key) && v != DBNull.Value) v = Math.Round(Convert.ToDecimal(v), places);
                pc.Add(new SqlParameter(p.Key.StartsWith("@") ? p.Key : "@" + p.Key, v));
            }
        }
    }

    /// <summary>A table with an "Ext" query: the same selects and pages against it.</summary>
    public abstract class ActExtTable<T> : ActTable<T> where T : ActTable<T>
    {
        public static DataTable SelectExtPageDataByTempTable(string pSELECT, string pWHERE, string pORDER, int pPageIndex, int pPageSize, string pTableName = null)
            => Page(true, true, pSELECT, pWHERE, pORDER, pPageIndex, pPageSize, pTableName);

        public static DataTable SelectExtPageDataByRowNumber(string pSELECT, string pWHERE, string pORDER, int pPageIndex, int pPageSize, string pTableName = null)
            => Page(true, false, pSELECT, pWHERE, pORDER, pPageIndex, pPageSize, pTableName);
    }
}
