using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Globalization;
using System.Linq;
using MyDBTools;

// The HR and payroll tables (BL.Emp.BIZ). One shared piece serves them all: a table is its name, its key columns (in the order the
// callers pass them) and, for a view, the FROM it reads. The callers' SELECT, WHERE (starting with AND, on alias A) and ORDER
// fragments are appended as given; values go in as parameters, typed as the table's columns. Reads and writes go through
// DBSQLTool, so they join an ambient TransactionScope (or the caller's connection and transaction).
namespace DB.Emp.DAT.SQL
{
    internal static class Db
    {
        static readonly Dictionary<string, DataColumnCollection> Schemas = new Dictionary<string, DataColumnCollection>(StringComparer.OrdinalIgnoreCase);

        /// <summary>The table's columns as the database has them.</summary>
        internal static DataColumnCollection Schema(string pTable)
        {
            lock (Schemas)
                if (!Schemas.ContainsKey(pTable)) Schemas[pTable] = DBSQLTool.GetDBTable("SELECT * FROM " + pTable + " WHERE 1=2").Columns;
            return Schemas[pTable];
        }

        /// <summary>The value as a parameter typed like the table's column (a blank text is NULL in a column that is not text).</summary>
        internal static SqlParameter Param(string pTable, string pCol, object pValue, string pName = null)
        {
            var col = Schema(pTable)[pCol];
            Type t = col == null ? (pValue ?? "").GetType() : col.DataType;
            object v = pValue;
            if (v == null || v == DBNull.Value || (t != typeof(string) && v is string s && s.Trim() == "")) v = DBNull.Value;
            else if (t == typeof(string)) v = v is DateTime d ? d.ToString("yyyy/MM/dd HH:mm:ss") : Convert.ToString(v, CultureInfo.InvariantCulture);
            else v = Convert.ChangeType(v, t, CultureInfo.InvariantCulture);
            var p = new SqlParameter("@" + (pName ?? pCol), v);
            if (t != typeof(decimal) || v == DBNull.Value)
                p.SqlDbType = t == typeof(int) ? SqlDbType.Int : t == typeof(decimal) ? SqlDbType.Decimal : t == typeof(DateTime) ? SqlDbType.DateTime
                    : t == typeof(long) ? SqlDbType.BigInt : t == typeof(double) ? SqlDbType.Float : t == typeof(short) ? SqlDbType.SmallInt : SqlDbType.NVarChar;
            return p;
        }

        /// <summary>" AND A.key = @key" for each key given a value (null leaves it out).</summary>
        internal static string Keys(string pTable, string[] pCols, object[] pKeys, DBBaseTool.ParameterCollection pc, string pAlias = "A.")
        {
            string where = "";
            for (int i = 0; pKeys != null && i < pKeys.Length && i < pCols.Length; i++)
                if (pKeys[i] != null)
                {
                    where += " AND " + pAlias + pCols[i] + " = @k_" + pCols[i];
                    pc.Add(Param(pTable, pCols[i], pKeys[i], "k_" + pCols[i]));
                }
            return where;
        }

        /// <summary>SELECT pSELECT FROM pFrom WHERE 1=1, the key tests, pWHERE, ORDER BY pORDER.</summary>
        internal static DataTable Select(string pFrom, string pSELECT, string pWHERE, string pORDER, string pTable, string[] pCols, object[] pKeys,
            DBBaseTool.ParameterCollection pc = null, SqlConnection pCn = null, SqlTransaction pTr = null)
        {
            pc = pc ?? new DBBaseTool.ParameterCollection();
            string sql = "SELECT " + (pSELECT ?? "A.*") + " FROM " + pFrom + " WHERE 1=1" + Keys(pTable, pCols, pKeys, pc) + " " + pWHERE;
            if (!string.IsNullOrEmpty(pORDER)) sql += " ORDER BY " + pORDER;
            return DBSQLTool.GetDBTable(sql, pc, pCn, pTr);
        }

        /// <summary>The row's columns that the table has.</summary>
        static List<string> Cols(string pTable, DataRow pDr) =>
            pDr.Table.Columns.Cast<DataColumn>().Select(c => c.ColumnName).Where(c => Schema(pTable).Contains(c)).ToList();

        internal static int Insert(string pTable, DataRow pDr, SqlConnection pCn = null, SqlTransaction pTr = null)
        {
            var pc = new DBBaseTool.ParameterCollection();
            var cols = Cols(pTable, pDr);
            foreach (var c in cols) pc.Add(Param(pTable, c, pDr[c]));
            return DBSQLTool.GetDBExec("INSERT INTO " + pTable + " (" + string.Join(", ", cols) + ") VALUES (@" + string.Join(", @", cols) + ")", pc, pCn, pTr);
        }

        /// <summary>UPDATE pTable SET pSet (the row's columns when null) WHERE each of pMatch equals the row's value. A table whose
        /// columns are all pMatch columns sets them from the row and finds the row by its original values.</summary>
        internal static int Update(string pTable, DataRow pDr, string[] pMatch, string[] pSet = null, SqlConnection pCn = null, SqlTransaction pTr = null)
        {
            var pc = new DBBaseTool.ParameterCollection();
            var set = pSet ?? Cols(pTable, pDr).Where(c => !pMatch.Contains(c, StringComparer.OrdinalIgnoreCase)).ToArray();
            var version = set.Length == 0 && pDr.HasVersion(DataRowVersion.Original) ? DataRowVersion.Original : DataRowVersion.Current;
            if (set.Length == 0) set = pMatch;
            foreach (var c in set) pc.Add(Param(pTable, c, pDr[c]));
            foreach (var c in pMatch) pc.Add(Param(pTable, c, pDr[c, version], "k_" + c));
            return DBSQLTool.GetDBExec("UPDATE " + pTable + " SET " + string.Join(", ", set.Select(c => c + " = @" + c))
                + " WHERE " + string.Join(" AND ", pMatch.Select(c => c + " = @k_" + c)), pc, pCn, pTr);
        }

        /// <summary>The target rows: those of A (the table) matching the keys and pWHERE; without pWHERE and keys, the primary
        /// key's values in pParameters ("@col").</summary>
        internal static string Where(string pTable, string[] pPk, string[] pCols, object[] pKeys, string pWHERE, Dictionary<string, object> pParameters,
            string[] pMoneyField, DBBaseTool.ParameterCollection pc)
        {
            if (pParameters != null)
                foreach (var p in pParameters)
                {
                    object v = p.Value ?? DBNull.Value;
                    if (pMoneyField != null && pMoneyField.Contains(p.Key) && v is string s) v = s.Trim() == "" ? (object)DBNull.Value : Convert.ToDecimal(s);
                    string col = p.Key.TrimStart('@');
                    pc.Add(Schema(pTable).Contains(col) ? Param(pTable, col, v, col) : new SqlParameter(p.Key.StartsWith("@") ? p.Key : "@" + p.Key, v));
                }
            string keys = Keys(pTable, pCols, pKeys, pc);
            if (string.IsNullOrEmpty(pWHERE) && keys == "" && pParameters != null)
                return " WHERE " + string.Join(" AND ", pPk.Select(c => c + " = @" + c));
            return " WHERE EXISTS (SELECT 1 FROM " + pTable + " A WHERE " + string.Join(" AND ", pPk.Select(c => "A." + c + " = " + pTable + "." + c))
                + keys + " " + pWHERE + ")";
        }
    }

    /// <summary>A table of BL.Emp.BIZ: T's name is the table's; Keys are the key columns in the callers' order, Pk the primary key.</summary>
    public abstract class EmpTable<T> where T : EmpTable<T>, new()
    {
        protected abstract string[] Keys { get; }
        protected virtual string[] Pk => Keys;
        /// <summary>What SelectData reads, as alias A.</summary>
        protected virtual string From => Name + " A";

        static readonly T Def = new T();
        static string Name => typeof(T).Name;

        internal static DataTable Select(string pFrom, string pSELECT, string pWHERE, string pORDER, params object[] pKeys) =>
            Db.Select(pFrom, pSELECT, pWHERE, pORDER, Name, Def.Keys, pKeys);

        /// <summary>The rows matching the non-null keys and pWHERE.</summary>
        public static DataTable SelectData(string pSELECT, string pWHERE, string pORDER, params object[] pKeys) =>
            Select(Def.From, pSELECT, pWHERE, pORDER, pKeys);

        public static int InsertData(DataRow pDr) => Db.Insert(Name, pDr);

        /// <summary>The row's other columns, on its key.</summary>
        public static int UpdateData(DataRow pDr) => Db.Update(Name, pDr, Def.Pk);

        /// <summary>With a row: as UpdateData(row). Else SET pSET on the rows matching pWHERE, or the key in pParameters.</summary>
        public static int UpdateData(string pSET, string pWHERE, Dictionary<string, object> pParameters, string[] pMoneyField, DataRow pDr)
        {
            if (pDr != null) return UpdateData(pDr);
            var pc = new DBBaseTool.ParameterCollection();
            return DBSQLTool.GetDBExec("UPDATE " + Name + " SET " + pSET + Db.Where(Name, Def.Pk, Def.Keys, null, pWHERE, pParameters, pMoneyField, pc), pc);
        }

        /// <summary>Deletes the rows matching the non-null keys and pWHERE (with pParameters).</summary>
        public static int DeleteData(string pWHERE, Dictionary<string, object> pParameters, string[] pMoneyField, params object[] pKeys)
        {
            var pc = new DBBaseTool.ParameterCollection();
            return DBSQLTool.GetDBExec("DELETE FROM " + Name + Db.Where(Name, Def.Pk, Def.Keys, pKeys ?? new object[0], pWHERE, pParameters, pMoneyField, pc), pc);
        }

        public static int DeleteData(params object[] pKeys) => DeleteData(null, null, null, pKeys);

        /// <summary>Sets pSet from the row on the rows whose pMatch columns equal the row's.</summary>
        internal static int Set(DataRow pDr, string[] pMatch, params string[] pSet) => Db.Update(Name, pDr, pMatch, pSet);

        internal static DataTable Empty() => Select(Name + " A", null, "AND 1=2", null);
    }
}
