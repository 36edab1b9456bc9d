/*
 * Business-layer access to employee training records. Selects pass raw or dictionary-built WHERE
 * text to the data layer, and a separate report query takes the same filter. Inserts and deletes
 * run in a TransactionScope, so work on many rows commits together. GetSearchFilter turns search
 * keys into AND clauses over aliases A and E, escaping apostrophes. The training-kind list is
 * built in memory, and SelectTraKindData(string) looks a code up in that list to return its label.
 */
using System;
using System.Collections.Generic;

using System.Data;
using System.Data.SqlClient;
using System.Transactions;

using DB.Emp.DAT.SQL;
using BL.Emp.BIZ.DataModel;

namespace BL.Emp.BIZ.CRUD
{
    public class basEmpTraing
    {
        /// <summary>
        /// The report query receives the same filter text as SelectDataWithSearch, so its SQL must
        /// provide the A and E aliases that the filter names.
        /// </summary>
        public static DataTable SelectRptTrainingData(Dictionary<string, string> pSearchValue)
        {
            string strWhere = GetSearchFilter(pSearchValue);
            return DB.Emp.DAT.SQL.basEmpTraing.SelectRptTrainingData(null, strWhere, null);
        }

        /// <summary>
        /// SELECT一定條件
        /// </summary>		
        public static DataTable SelectData()
        {
            // The three nulls supply no SELECT, WHERE or ORDER text.
            return DB.Emp.DAT.SQL.basEmpTraing.SelectData(null, null, null);
        }

        /// <summary>
        /// SELECT一定條件
        /// </summary>
        /// <param name="pTraNo"></param>		
        public static DataTable SelectData(string pTraNo)
        {
            // Filters by training number and leaves the last key argument null.
            return DB.Emp.DAT.SQL.basEmpTraing.SelectData(null, null, null, pTraNo, null);
        }




        /// <summary>
        /// SELECT一定條件
        /// </summary>
        /// <param name="pSELECT">SQL SELECT字串</param>
        /// <param name="pORDER">SQL ORDER字串</param>
        /// <returns></returns>

        public static DataTable SelectData(string pSELECT, string pORDER)
        {
            // Supplies no WHERE text; the caller chooses only the column list and the ordering.
            return DB.Emp.DAT.SQL.basEmpTraing.SelectData(pSELECT, null, pORDER);
        }

        /// <summary>
        /// SELECT一定條件
        /// </summary>
        /// <param name="pSearchValue">查詢條件</param>
        /// <returns></returns>
        public static DataTable SelectDataWithSearch(Dictionary<string, string> pSearchValue)
        {
            return DB.Emp.DAT.SQL.basEmpTraing.SelectData(null, GetSearchFilter(pSearchValue), null);
        }

        /// <summary>
        /// SELECT一定條件
        /// </summary>
        /// <param name="pSELECT">SQL SELECT字串</param>
        /// <param name="pWHERE">SQL WHERE字串</param>
        /// <param name="pORDER">SQL ORDER字串</param>
        /// <returns></returns>
        public static DataTable SelectData(string pSELECT, string pWHERE, string pORDER)
        {
            return DB.Emp.DAT.SQL.basEmpTraing.SelectData(pSELECT, pWHERE, pORDER);
        }
        /// <summary>
        /// Public so other callers can reuse the same filter text. A null or empty dictionary
        /// returns the empty string, and a key adds its line only when its value is non-empty.
        /// </summary>
        public static string GetSearchFilter(Dictionary<string, string> pSearchValue)
        {
            string strWhere = "";
            string strKey = "";

            if (pSearchValue != null && pSearchValue.Count > 0)
            {
                strKey = "empCode";
                if (pSearchValue.ContainsKey(strKey) && !string.IsNullOrEmpty(pSearchValue[strKey]))
                {
                    strWhere += "AND A.empCode LIKE '%" + EscapeSql(pSearchValue[strKey]) + "%' " + Environment.NewLine;
                }
                strKey = "empNum";
                if (pSearchValue.ContainsKey(strKey) && !string.IsNullOrEmpty(pSearchValue[strKey]))
                {
                    // empNum and empName are filtered through alias E, so any query given this
                    // text must join a table under that alias.
                    strWhere += "AND E.empNum LIKE '%" + EscapeSql(pSearchValue[strKey]) + "%' " + Environment.NewLine;
                }
                strKey = "empName";
                if (pSearchValue.ContainsKey(strKey) && !string.IsNullOrEmpty(pSearchValue[strKey]))
                {
                    strWhere += "AND E.empName LIKE '%" + EscapeSql(pSearchValue[strKey]) + "%' " + Environment.NewLine;
                }
                strKey = "traDateS";
                if (pSearchValue.ContainsKey(strKey) && !string.IsNullOrEmpty(pSearchValue[strKey]))
                {
                    // traDateS and traDateE form an inclusive range compared as quoted text, and
                    // either bound can be given alone; for example, supplying only traDateE adds
                    // only the upper-bound line.
                    strWhere += "AND A.traDate >= '" + EscapeSql(pSearchValue[strKey]) + "' " + Environment.NewLine;
                }
                strKey = "traDateE";
                if (pSearchValue.ContainsKey(strKey) && !string.IsNullOrEmpty(pSearchValue[strKey]))
                {
                    strWhere += "AND A.traDate <= '" + EscapeSql(pSearchValue[strKey]) + "' " + Environment.NewLine;
                }
                strKey = "traKind";
                if (pSearchValue.ContainsKey(strKey) && !string.IsNullOrEmpty(pSearchValue[strKey]))
                {
                    // Training kind is an exact match, unlike the LIKE keys; the codes offered by
                    // SelectTraKindData are 1 and 2.
                    strWhere += "AND A.traKind = '" + EscapeSql(pSearchValue[strKey]) + "' " + Environment.NewLine;
                }
                strKey = "traName";
                if (pSearchValue.ContainsKey(strKey) && !string.IsNullOrEmpty(pSearchValue[strKey]))
                {
                    strWhere += "AND A.traName LIKE '%" + EscapeSql(pSearchValue[strKey]) + "%' " + Environment.NewLine;
                }

            }

            return strWhere;
        }

        /// <summary>
        /// Doubles single quotes. It is used both for the SQL literals here and for the DataView
        /// filter in SelectTraKindData(string), whose expression syntax escapes quotes the same
        /// way.
        /// </summary>
        private static string EscapeSql(string pValue)
        {
            return pValue == null ? null : pValue.Replace("'", "''");
        }

        /// <summary>
        /// 執行INSERT
        /// </summary>
        /// <param name="pDt"></param>		
        public static void InsertData(DataTable pDt)
        {
            // All rows share one transaction: a throw on any row skips Complete, and disposal
            // rolls back the rows already inserted. This method returns nothing.
            using (TransactionScope scope = new TransactionScope())
            {

                try
                {

                    // A null table completes the scope without doing any work.
                    if (pDt != null)
                    {
                        foreach (DataRow dr in pDt.Rows)
                        {
                            DB.Emp.DAT.SQL.basEmpTraing.InsertData(dr);
                        }
                    }

                    scope.Complete();
                }
                catch (Exception ex)
                {
                    throw;
                }
            }

        }

        /// <summary>
        /// 執行DELETE
        /// </summary>
        /// <param name="pTraNo"></param>

        public static void DeleteData(string pTraNo)
        {
            using (TransactionScope scope = new TransactionScope())
            {

                try
                {
                    // Passes null for both of the remaining key arguments.
                    DB.Emp.DAT.SQL.basEmpTraing.DeleteData(pTraNo, null, null);

                    scope.Complete();
                }
                catch (Exception ex)
                {
                    throw;
                }
            }

        }

        /// <summary>
        /// 執行DELETE
        /// </summary>
        /// <param name="pTraNo"></param>
        /// <param name="pTraGroupNo"></param>
        public static void DeleteData(string pTraNo, string pTraGroupNo)
        {
            using (TransactionScope scope = new TransactionScope())
            {

                try
                {
                    // Same as the one-argument delete, except the group number fills the third
                    // key; the middle key stays null.
                    DB.Emp.DAT.SQL.basEmpTraing.DeleteData(pTraNo, null, pTraGroupNo);

                    scope.Complete();
                }
                catch (Exception ex)
                {
                    throw;
                }
            }

        }

        /// <summary>
        /// 以SQL列表basEmpTraing資料
        /// </summary>
        /// <param name="strWhereTxt">where條件字串</param>
        /// <returns></returns>
        public static DataTable SelectbasEmpTraingDT(string strWhereTxt)
        {
            // A failure is rethrown as a new Exception that carries only the original message.
            try
            {
                return DB.Emp.DAT.SQL.basEmpTraing.SelectbasEmpTraingDT(strWhereTxt);
            }
            catch (Exception ex)
            {
                throw new Exception(ex.Message);
            }
        }
        /// <summary>
        /// Builds the two fixed training kinds in memory as string value/text rows for a drop-down
        /// list.
        /// </summary>
        public static DataTable SelectTraKindData()
        {
            DataTable dt = new DataTable();
            DataRow dr = null;

            dt.Columns.Add("value");
            dt.Columns.Add("text");

            #region

            //外部訓練,內部訓練
            dr = dt.NewRow();
            dr["value"] = "1";
            dr["text"] = "外部訓練";
            dt.Rows.Add(dr);

            dr = dt.NewRow();
            dr["value"] = "2";
            dr["text"] = "內部訓練";
            dt.Rows.Add(dr);

            #endregion

            return dt;
        }
        /// <summary>
        /// Looks up the label for a kind code. Example: "2" returns 內部訓練, and an unknown code
        /// returns null.
        /// </summary>
        public static string SelectTraKindData(string pValue)
        {
            DataTable dt = SelectTraKindData();

            DataView dv = dt.DefaultView;
            // The DefaultView belongs to a freshly built table, so setting RowFilter affects no
            // other caller. A null pValue becomes value='' after concatenation, matches no row,
            // and yields null.
            dv.RowFilter = "value='" + EscapeSql(pValue) + "'";
            // dv[0] is the first row that passes the filter; the codes are unique, so at most one
            // row matches.
            return dv.Count > 0 ? dv[0]["text"].ToString() : null;
        }


    }
}
