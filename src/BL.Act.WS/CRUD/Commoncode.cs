/*
 * Wraps DB.Act.DAT.SQL.Commoncode for a table of codes grouped by codekind, building SQL fragments
 * (select list, WHERE conditions, ORDER text) and passing them down with null for the final
 * data-layer argument. GetSearchFilterSQL turns a search dictionary into AND-prefixed conditions,
 * using SqlText and SqlNumber to format values. Those conditions go either to a plain select or to
 * the paging path, which picks a method from the server version. Insert and update methods run the
 * per-row data-layer calls inside one TransactionScope, so a batch either completes or is aborted
 * as a whole. SelectDDLData reshapes code rows into a value/text table.
 */
namespace BL.Act.WS.CRUD
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Globalization;
    using System.Transactions;
    using ToolsFun;

    using DB.Act.DAT.SQL;

    using MyLibrary;

    public class Commoncode
    {
        #region SelectAnyData
        /// <summary>
        /// Every fragment-based select in this class goes through here; a null select list, WHERE
        /// or ORDER argument is passed on as null for the data layer to handle.
        /// </summary>
        private static DataTable SelectAnyData(string pSELECT, string pWHERE, string pORDER)
        {
            return DB.Act.DAT.SQL.Commoncode.SelectData(pSELECT, pWHERE, pORDER, null);
        }
        #endregion

        #region SelectData
        public static DataTable SelectData()
        {
            return DB.Act.DAT.SQL.Commoncode.SelectData(null, null, null, null);
        }
        #endregion

        #region SelectEmptyData
        public static DataTable SelectEmptyData()
        {
            // The condition 1=2 is never true, so the result has the table's columns but no rows,
            // which gives a blank layout for new rows.
            return SelectAnyData(null, "AND 1=2", null);
        }

        public static DataTable SelectEmptyDataByStringType()
        {
            DataTable dt = SelectEmptyData();
            // The 1=2 filter leaves the table without rows, which DataColumn.DataType needs before
            // a column's type can be changed; every column becomes string.
            foreach (DataColumn col in dt.Columns)
            {
                col.DataType = typeof(string);
            }
            return dt;
        }
        #endregion

        #region SelectPageData
        public static DataTable SelectPageDataByAuto(string pSELECT, string pWHERE, string pORDER, int pPageIndex, int pPageSize)
        {
            // 判斷SQL-Server版本決定呼叫哪個分頁方法
            int version = DataBaseExt.GetSqlServerVersion();
            // Only a reported version of exactly 8 takes the temp-table path; any other value,
            // including higher ones, uses the ROW_NUMBER path.
            if (version == 8)
            {
                return SelectPageDataByTempTable(pSELECT, pWHERE, pORDER, pPageIndex, pPageSize);
            }
            else
            {
                return SelectPageDataByRowNumber(pSELECT, pWHERE, pORDER, pPageIndex, pPageSize);
            }
        }

        public static DataTable SelectPageDataByTempTable(string pSELECT, string pWHERE, string pORDER, int pPageIndex, int pPageSize)
        {
            return DB.Act.DAT.SQL.Commoncode.SelectPageDataByTempTable(pSELECT, pWHERE, pORDER, pPageIndex, pPageSize, null);
        }

        public static DataTable SelectPageDataByRowNumber(string pSELECT, string pWHERE, string pORDER, int pPageIndex, int pPageSize)
        {
            return DB.Act.DAT.SQL.Commoncode.SelectPageDataByRowNumber(pSELECT, pWHERE, pORDER, pPageIndex, pPageSize, null);
        }
        #endregion

        #region SelectDataWithSearch
        public static DataTable SelectDataWithSearch(Dictionary<string, string> pSearchValue, string pORDER)
        {
            return SelectAnyData(null, GetSearchFilterSQL(pSearchValue), pORDER);
        }
        public static DataTable SelectDataWithSearch(Dictionary<string, string> pSearchValue)
        {
            return SelectDataWithSearch(pSearchValue, null);
        }
        #endregion

        #region SelectDataWithSearchByPage
        public static DataTable SelectDataWithSearchByPage(Dictionary<string, string> pSearchValue, string pORDER, int pPageIndex, int pPageSize)
        {
            return SelectPageDataByAuto(null, GetSearchFilterSQL(pSearchValue), pORDER, pPageIndex, pPageSize);
        }
        public static DataTable SelectDataWithSearchByPage(Dictionary<string, string> pSearchValue, int pPageIndex, int pPageSize)
        {
            return SelectDataWithSearchByPage(pSearchValue, null, pPageIndex, pPageSize);
        }
        #endregion

        /// <summary>
        /// Doubles each single quote so the value stays inside the quoted SQL literal it is
        /// concatenated into, e.g. it's becomes it''s; null stays null, and string concatenation
        /// then inserts nothing.
        /// </summary>
        private static string SqlText(string pValue)
        {
            return pValue == null ? null : pValue.Replace("'", "''");
        }

        /// <summary>
        /// Parses with the invariant culture and NumberStyles.Number (sign, decimal point,
        /// thousands separators, surrounding spaces) and writes the number back in invariant form,
        /// e.g. " 1,234.50 " becomes 1234.50; text that does not parse becomes the literal NULL, so
        /// the condition reads "= NULL".
        /// </summary>
        private static string SqlNumber(string pValue)
        {
            decimal number;
            return decimal.TryParse(pValue, NumberStyles.Number, CultureInfo.InvariantCulture, out number)
                ? number.ToString(CultureInfo.InvariantCulture)
                : "NULL";
        }

        /// <summary>
        /// Builds AND-prefixed, newline-terminated conditions on alias A from the known keys only;
        /// other keys are ignored, and a key with a null or empty value adds nothing. A null or
        /// empty dictionary gives an empty string. Example: {code: "A", pid: "3"} yields "AND A.pid
        /// = 3" and then "AND A.code LIKE '%A%'", in the fixed order of the checks below, not the
        /// dictionary's order.
        /// </summary>
        private static string GetSearchFilterSQL(Dictionary<string, string> pSearchValue)
        {
            string WHERE = "";
            string Key = "";

            if (pSearchValue != null && pSearchValue.Count > 0)
            {
                #region pid ... INT
                Key = "pid";
                if (pSearchValue.ContainsKey(Key) && !string.IsNullOrEmpty(pSearchValue[Key]))
                {
                    WHERE += "AND A.pid = " + SqlNumber(pSearchValue[Key]) + " " + Environment.NewLine;
                }
                #endregion

                #region code ... NVARCHAR(3)
                Key = "code";
                if (pSearchValue.ContainsKey(Key) && !string.IsNullOrEmpty(pSearchValue[Key]))
                {
                    // Text fields match as substrings because the value is wrapped in % wildcards.
                    WHERE += "AND A.code LIKE '%" + SqlText(pSearchValue[Key]) + "%' " + Environment.NewLine;
                }
                #endregion

                #region codename ... NVARCHAR(20)
                Key = "codename";
                if (pSearchValue.ContainsKey(Key) && !string.IsNullOrEmpty(pSearchValue[Key]))
                {
                    WHERE += "AND A.codename LIKE '%" + SqlText(pSearchValue[Key]) + "%' " + Environment.NewLine;
                }
                #endregion

                #region codekind ... NVARCHAR(20)
                Key = "codekind";
                if (pSearchValue.ContainsKey(Key) && !string.IsNullOrEmpty(pSearchValue[Key]))
                {
                    WHERE += "AND A.codekind LIKE '%" + SqlText(pSearchValue[Key]) + "%' " + Environment.NewLine;
                }
                #endregion

                #region codekindname ... NVARCHAR(20)
                Key = "codekindname";
                if (pSearchValue.ContainsKey(Key) && !string.IsNullOrEmpty(pSearchValue[Key]))
                {
                    WHERE += "AND A.codekindname LIKE '%" + SqlText(pSearchValue[Key]) + "%' " + Environment.NewLine;
                }
                #endregion

                #region xorder ... NVARCHAR(2)
                Key = "xorder";
                if (pSearchValue.ContainsKey(Key) && !string.IsNullOrEmpty(pSearchValue[Key]))
                {
                    // xorder is compared numerically through SqlNumber, in the same way as pid.
                    WHERE += "AND A.xorder = " + SqlNumber(pSearchValue[Key]) + " " + Environment.NewLine;
                }
                #endregion

            }
            return WHERE;
        }

        #region InsertData
        public static int InsertData(DataTable pDt)
        {
            // All rows share one ambient transaction, and Complete runs only after every row has
            // been inserted. An exception from any row leaves the scope uncompleted, so disposing
            // it aborts the transaction.
            using (TransactionScope TXS = new TransactionScope())
            {
                int OK = 0;
                try
                {
                    // A null table, or one with no rows, still completes the scope and returns 0.
                    if (pDt != null)
                    {
                        foreach (DataRow dr in pDt.Rows)
                        {
                            // OK is the sum of the counts the data layer returns for each row.
                            OK += DB.Act.DAT.SQL.Commoncode.InsertData(dr, null);
                        }
                    }
                    TXS.Complete();
                }
                catch (Exception)
                {
                    // Rethrows unchanged and skips the return, so the caller gets the exception
                    // instead of a count.
                    throw;
                }
                return OK;
            }
        }
        public static int InsertData(DataRow pDr)
        {
            // Single-row form of the same transaction pattern; a null row returns 0.
            using (TransactionScope TXS = new TransactionScope())
            {
                int OK = 0;
                try
                {
                    if (pDr != null)
                    {
                        OK += DB.Act.DAT.SQL.Commoncode.InsertData(pDr, null);
                    }
                    TXS.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
                return OK;
            }
        }
        #endregion

        #region DeleteData
        /// <summary>
        /// Passes the WHERE text, its parameters and the money-field list straight to the data
        /// layer inside its own transaction scope, and returns the data layer's count.
        /// </summary>
        private static int DeleteAnyData(string pWHERE, Dictionary<string, object> pParameters, string[] pMoneyField)
        {
            using (TransactionScope TXS = new TransactionScope())
            {
                int OK = 0;
                try
                {
                    OK = DB.Act.DAT.SQL.Commoncode.DeleteData(pWHERE, pParameters, pMoneyField, null);
                    TXS.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
                return OK;
            }
        }
        #endregion

        #region UpdateData
        /// <summary>
        /// Like DeleteAnyData: the SET text, WHERE text, parameters and money fields go down
        /// unchanged, with null in the row slot, inside one transaction scope.
        /// </summary>
        private static int UpdateAnyData(string pSET, string pWHERE, Dictionary<string, object> pParameters, string[] pMoneyField)
        {
            using (TransactionScope TXS = new TransactionScope())
            {
                int OK = 0;
                try
                {
                    OK = DB.Act.DAT.SQL.Commoncode.UpdateData(pSET, pWHERE, pParameters, pMoneyField, null, null);
                    TXS.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
                return OK;
            }
        }

        public static int UpdateData(DataTable pDt)
        {
            using (TransactionScope TXS = new TransactionScope())
            {
                int OK = 0;
                try
                {
                    if (pDt != null)
                    {
                        foreach (DataRow dr in pDt.Rows)
                        {
                            // Here the row goes in the fifth argument and the SET and WHERE
                            // arguments are null, the reverse of UpdateAnyData.
                            OK += DB.Act.DAT.SQL.Commoncode.UpdateData(null, null, null, null, dr, null);
                        }
                    }
                    TXS.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
                return OK;
            }
        }
        public static int UpdateData(DataRow pDr)
        {
            using (TransactionScope TXS = new TransactionScope())
            {
                int OK = 0;
                try
                {
                    if (pDr != null)
                    {
                        OK += DB.Act.DAT.SQL.Commoncode.UpdateData(null, null, null, null, pDr, null);
                    }
                    TXS.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
                return OK;
            }
        }
        #endregion

        public static DataTable SelectData(string pcodekind, string pcode)
        {
            // When pcode is empty or null, the second half ''='' is true, so every code of the
            // kind is returned. Otherwise only that code matches, e.g. pcode "A1" gives (code='A1'
            // OR 'A1'=''). Rows are ordered by xorder, then code.
            return SelectAnyData(null, " AND codekind='" + SqlText(pcodekind) + "'" + Environment.NewLine +
                                       " AND (code='" + SqlText(pcode) + "' OR '" + SqlText(pcode) + "'='')" + Environment.NewLine
, "xorder, code");
        }
        public static DataTable SelectData(string pcodekind)
        {
            return SelectData(pcodekind, string.Empty);
        }
        public static DataTable SelectCommoncodeDT(string pcodekind)
        {
            // Returns only two columns, renamed phaCode and phaData, for the given kind, in xorder
            // then code order.
            return SelectAnyData("code AS phaCode, codename AS phaData", " AND codekind='" + SqlText(pcodekind) + "'" + Environment.NewLine
, "xorder, code");
        }
        public static DataTable SelectData(string pcodekind, int pcodeYear)
        {
            // The year is written as a quoted literal. Rows whose codeYear equals it, or whose
            // codeYear is null or '', are returned.
            return SelectAnyData(null, " AND codekind='" + SqlText(pcodekind) + "'" + Environment.NewLine +
                                       " AND (codeYear='" + pcodeYear + "' OR ISNULL(codeYear,'')='')" + Environment.NewLine
                                , "xorder, code");
        }

        public static DataTable SelectDDLData(string pcodekind)
        {
            // The columns are added without a type, so both are string columns.
            DataTable dt = new DataTable();
            dt.Columns.Add("value");
            dt.Columns.Add("text");
            DataTable dt1 = SelectData(pcodekind);
            // With no matching rows, the two-column table is returned empty rather than null.
            if (dt1 != null && dt1.Rows.Count > 0)
            {
                foreach (DataRow dr in dt1.Rows)
                {
                    DataRow dr1 = dt.NewRow();
                    dr1["value"] = dr["code"];
                    // Shows code and name together, e.g. code 01 with name Cash gives "01 Cash",
                    // while value keeps the bare code.
                    dr1["text"] = dr["code"] + " " + dr["codename"];
                    dt.Rows.Add(dr1);
                }
            }
            return dt;
        }
    }
}
