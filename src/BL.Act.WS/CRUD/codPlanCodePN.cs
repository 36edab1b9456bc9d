/*
 * Wraps DB.Act.DAT.SQL.codPlanCodePN for plan-code rows keyed by codCodeVer and plnPlanCode,
 * passing either SQL fragments or key values down. GetSearchFilterSQL turns search dictionaries
 * into AND-prefixed conditions, which run either as a plain select or through paging chosen by
 * server version. The default ordering is codCodeVer ascending, then plnPlanCode descending.
 * Writes run inside a TransactionScope that completes only after every row or delete call returns.
 * GetLevelConcatName reads the level rows of one code through codPlanCode.SelectAllLevelData and
 * joins the names of the selected levels into one label.
 */
namespace BL.Act.WS.CRUD
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Globalization;
    using System.Linq;
    using System.Transactions;
    using ToolsFun;

    using DB.Act.DAT.SQL;

    using MyLibrary;

    public class codPlanCodePN
    {
        #region SelectAnyData
        /// <summary>
        /// Used for fragment-based queries; the key slots that SelectData fills (version and plan
        /// code) and the final argument are all null here.
        /// </summary>
        private static DataTable SelectAnyData(string pSELECT, string pWHERE, string pORDER)
        {
            return DB.Act.DAT.SQL.codPlanCodePN.SelectData(pSELECT, pWHERE, pORDER, null, null, null);
        }
        #endregion

        #region SelectData
        /// <summary>
        /// The keys go in the fourth and fifth arguments with no select, WHERE or ORDER text. The
        /// one-argument overload passes null for the plan code, and the parameterless one passes
        /// null for both.
        /// </summary>
        public static DataTable SelectData(int pcodCodeVer, string pplnPlanCode)
        {
            return DB.Act.DAT.SQL.codPlanCodePN.SelectData(null, null, null, pcodCodeVer, pplnPlanCode, null);
        }
        public static DataTable SelectData(int pcodCodeVer)
        {
            return DB.Act.DAT.SQL.codPlanCodePN.SelectData(null, null, null, pcodCodeVer, null, null);
        }
        public static DataTable SelectData()
        {
            return DB.Act.DAT.SQL.codPlanCodePN.SelectData(null, null, null, null, null, null);
        }
        #endregion

        #region SelectEmptyData
        public static DataTable SelectEmptyData()
        {
            // 1=2 is never true, so only the column layout comes back.
            return SelectAnyData(null, "AND 1=2", null);
        }

        public static DataTable SelectEmptyDataByStringType()
        {
            DataTable dt = SelectEmptyData();
            // The table has no rows because of 1=2, which DataColumn.DataType requires before a
            // column's type can change; every column becomes string.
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
            // Exactly 8 selects temp-table paging; every other reported version uses ROW_NUMBER
            // paging.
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
            return DB.Act.DAT.SQL.codPlanCodePN.SelectPageDataByTempTable(pSELECT, pWHERE, pORDER, pPageIndex, pPageSize, null);
        }

        public static DataTable SelectPageDataByRowNumber(string pSELECT, string pWHERE, string pORDER, int pPageIndex, int pPageSize)
        {
            return DB.Act.DAT.SQL.codPlanCodePN.SelectPageDataByRowNumber(pSELECT, pWHERE, pORDER, pPageIndex, pPageSize, null);
        }
        #endregion

        #region SelectDataWithSearch
        /// <summary>
        /// Runs an unpaged select with the built conditions and the caller's order text.
        /// </summary>
        public static DataTable SelectDataWithSearch(Dictionary<string, string> pSearchValue, string pORDER)
        {
            return SelectAnyData(null, GetSearchFilterSQL(pSearchValue), pORDER);
        }
        public static DataTable SelectDataWithSearch(Dictionary<string, string> pSearchValue)
        {
            // DESC applies only to plnPlanCode; codCodeVer sorts ascending.
            return SelectDataWithSearch(pSearchValue, "A.codCodeVer, A.plnPlanCode DESC");
        }
        #endregion

        #region SelectDataWithSearchByPage
        public static DataTable SelectDataWithSearchByPage(Dictionary<string, string> pSearchValue, string pORDER, int pPageIndex, int pPageSize)
        {
            return SelectPageDataByAuto(null, GetSearchFilterSQL(pSearchValue), pORDER, pPageIndex, pPageSize);
        }
        public static DataTable SelectDataWithSearchByPage(Dictionary<string, string> pSearchValue, int pPageIndex, int pPageSize)
        {
            // Uses the same default order as the unpaged search.
            return SelectDataWithSearchByPage(pSearchValue, "A.codCodeVer, A.plnPlanCode DESC", pPageIndex, pPageSize);
        }
        #endregion

        /// <summary>
        /// Doubles single quotes so the value stays inside the quoted literal it is concatenated
        /// into, e.g. it's becomes it''s; null passes through and concatenates as nothing.
        /// </summary>
        private static string SqlText(string pValue)
        {
            return pValue == null ? null : pValue.Replace("'", "''");
        }

        /// <summary>
        /// Parses with the invariant culture and NumberStyles.Number and writes the result back in
        /// invariant form ("1,000" gives 1000); text that does not parse becomes the literal NULL,
        /// so the clause reads "= NULL".
        /// </summary>
        private static string SqlNumber(string pValue)
        {
            decimal number;
            return decimal.TryParse(pValue, NumberStyles.Number, CultureInfo.InvariantCulture, out number)
                ? number.ToString(CultureInfo.InvariantCulture)
                : "NULL";
        }

        /// <summary>
        /// Adds one AND-prefixed, newline-terminated condition on alias A for each recognised key
        /// with a non-empty value. Unknown keys are ignored, and a null or empty dictionary yields
        /// an empty string. Conditions appear in the fixed order of the checks below.
        /// </summary>
        private static string GetSearchFilterSQL(Dictionary<string, string> pSearchValue)
        {
            string WHERE = "";
            string Key = "";

            if (pSearchValue != null && pSearchValue.Count > 0)
            {
                #region codCodeVer ... INT
                Key = "codCodeVer";
                // An explicit codCodeVer wins, and default_Year is read only when codCodeVer is
                // absent or empty, so the column never gets two conditions from these keys.
                if (pSearchValue.ContainsKey(Key) && !string.IsNullOrEmpty(pSearchValue[Key]))
                {
                    WHERE += "AND A.codCodeVer = " + SqlNumber(pSearchValue[Key]) + " " + Environment.NewLine;
                }
                else
                {
                    // Key is reassigned here, but the next region sets its own key before using
                    // it.
                    Key = "default_Year";
                    if (pSearchValue.ContainsKey(Key) && !string.IsNullOrEmpty(pSearchValue[Key]))
                    {
                        WHERE += "AND A.codCodeVer = " + SqlNumber(pSearchValue[Key]) + " " + Environment.NewLine;
                    }
                }
                #endregion

                #region plnPlanCode ... NVARCHAR(12)
                Key = "plnPlanCode";
                if (pSearchValue.ContainsKey(Key) && !string.IsNullOrEmpty(pSearchValue[Key]))
                {
                    // Text fields use substring matching because the value is wrapped in %
                    // wildcards, e.g. "12" matches plan codes 120 and A12.
                    WHERE += "AND A.plnPlanCode LIKE '%" + SqlText(pSearchValue[Key]) + "%' " + Environment.NewLine;
                }
                #endregion

                #region plnPlanName ... NVARCHAR(255)
                Key = "plnPlanName";
                if (pSearchValue.ContainsKey(Key) && !string.IsNullOrEmpty(pSearchValue[Key]))
                {
                    WHERE += "AND A.plnPlanName LIKE '%" + SqlText(pSearchValue[Key]) + "%' " + Environment.NewLine;
                }
                #endregion

                #region plnLevel ... INT
                Key = "plnLevel";
                if (pSearchValue.ContainsKey(Key) && !string.IsNullOrEmpty(pSearchValue[Key]))
                {
                    WHERE += "AND A.plnLevel = " + SqlNumber(pSearchValue[Key]) + " " + Environment.NewLine;
                }
                #endregion

                #region plnLevelEnd ... INT
                Key = "plnLevelEnd";
                if (pSearchValue.ContainsKey(Key) && !string.IsNullOrEmpty(pSearchValue[Key]))
                {
                    WHERE += "AND A.plnLevelEnd = " + SqlNumber(pSearchValue[Key]) + " " + Environment.NewLine;
                }
                #endregion

                #region plnCreateDateS ... DATETIME
                Key = "plnCreateDateS";
                if (pSearchValue.ContainsKey(Key) && !string.IsNullOrEmpty(pSearchValue[Key]))
                {
                    // The S and E keys form an inclusive range with >= and <=, and either bound
                    // may be given alone. The converted date is placed in quotes exactly as
                    // WebDateFun.StrToDate returns it.
                    WHERE += "AND A.plnCreateDate >= '" + WebDateFun.StrToDate(pSearchValue[Key], 0) + "' " + Environment.NewLine;
                }
                #endregion

                #region plnCreateDateE ... DATETIME
                Key = "plnCreateDateE";
                if (pSearchValue.ContainsKey(Key) && !string.IsNullOrEmpty(pSearchValue[Key]))
                {
                    WHERE += "AND A.plnCreateDate <= '" + WebDateFun.StrToDate(pSearchValue[Key], 0) + "' " + Environment.NewLine;
                }
                #endregion

                #region plnStopFlag ... NVARCHAR(1)
                Key = "plnStopFlag";
                if (pSearchValue.ContainsKey(Key) && !string.IsNullOrEmpty(pSearchValue[Key]))
                {
                    // Flag columns treat NULL as '0', so searching for "0" also returns rows whose
                    // flag was never set.
                    WHERE += "AND ISNULL(A.plnStopFlag, '0') = '" + SqlText(pSearchValue[Key]) + "' " + Environment.NewLine;
                }
                #endregion

                #region plnStopDateS ... DATETIME
                Key = "plnStopDateS";
                if (pSearchValue.ContainsKey(Key) && !string.IsNullOrEmpty(pSearchValue[Key]))
                {
                    WHERE += "AND A.plnStopDate >= '" + WebDateFun.StrToDate(pSearchValue[Key], 0) + "' " + Environment.NewLine;
                }
                #endregion

                #region plnStopDateE ... DATETIME
                Key = "plnStopDateE";
                if (pSearchValue.ContainsKey(Key) && !string.IsNullOrEmpty(pSearchValue[Key]))
                {
                    WHERE += "AND A.plnStopDate <= '" + WebDateFun.StrToDate(pSearchValue[Key], 0) + "' " + Environment.NewLine;
                }
                #endregion

                #region plnAliasNo ... NVARCHAR(20)
                Key = "plnAliasNo";
                if (pSearchValue.ContainsKey(Key) && !string.IsNullOrEmpty(pSearchValue[Key]))
                {
                    WHERE += "AND A.plnAliasNo LIKE '%" + SqlText(pSearchValue[Key]) + "%' " + Environment.NewLine;
                }
                #endregion

                #region plnAliasNo1 ... NVARCHAR(20)
                Key = "plnAliasNo1";
                if (pSearchValue.ContainsKey(Key) && !string.IsNullOrEmpty(pSearchValue[Key]))
                {
                    WHERE += "AND A.plnAliasNo1 LIKE '%" + SqlText(pSearchValue[Key]) + "%' " + Environment.NewLine;
                }
                #endregion

                #region plnAliasNo2 ... NVARCHAR(20)
                Key = "plnAliasNo2";
                if (pSearchValue.ContainsKey(Key) && !string.IsNullOrEmpty(pSearchValue[Key]))
                {
                    WHERE += "AND A.plnAliasNo2 LIKE '%" + SqlText(pSearchValue[Key]) + "%' " + Environment.NewLine;
                }
                #endregion

                #region plnAliasNo3 ... NVARCHAR(20)
                Key = "plnAliasNo3";
                if (pSearchValue.ContainsKey(Key) && !string.IsNullOrEmpty(pSearchValue[Key]))
                {
                    WHERE += "AND A.plnAliasNo3 LIKE '%" + SqlText(pSearchValue[Key]) + "%' " + Environment.NewLine;
                }
                #endregion

                #region plnAliasName ... NVARCHAR(255)
                Key = "plnAliasName";
                if (pSearchValue.ContainsKey(Key) && !string.IsNullOrEmpty(pSearchValue[Key]))
                {
                    WHERE += "AND A.plnAliasName LIKE '%" + SqlText(pSearchValue[Key]) + "%' " + Environment.NewLine;
                }
                #endregion

                #region plnCodeSide ... NVARCHAR(1)
                Key = "plnCodeSide";
                if (pSearchValue.ContainsKey(Key) && !string.IsNullOrEmpty(pSearchValue[Key]))
                {
                    // plnCodeSide and the later one-character flags follow the same NULL-as-'0'
                    // comparison.
                    WHERE += "AND ISNULL(A.plnCodeSide, '0') = '" + SqlText(pSearchValue[Key]) + "' " + Environment.NewLine;
                }
                #endregion

                #region plnAccKind ... NVARCHAR(1)
                Key = "plnAccKind";
                if (pSearchValue.ContainsKey(Key) && !string.IsNullOrEmpty(pSearchValue[Key]))
                {
                    WHERE += "AND ISNULL(A.plnAccKind, '0') = '" + SqlText(pSearchValue[Key]) + "' " + Environment.NewLine;
                }
                #endregion

                #region plnCodeKind ... NVARCHAR(12)
                Key = "plnCodeKind";
                if (pSearchValue.ContainsKey(Key) && !string.IsNullOrEmpty(pSearchValue[Key]))
                {
                    WHERE += "AND A.plnCodeKind LIKE '%" + SqlText(pSearchValue[Key]) + "%' " + Environment.NewLine;
                }
                #endregion

                #region plnCodeType ... NVARCHAR(1)
                Key = "plnCodeType"; 
                if (pSearchValue.ContainsKey(Key) && !string.IsNullOrEmpty(pSearchValue[Key]))
                {
                    WHERE += "AND ISNULL(A.plnCodeType, '0') = '" + SqlText(pSearchValue[Key]) + "' " + Environment.NewLine;
                }
                #endregion

                #region plnCodeFinal ... NVARCHAR(1)
                Key = "plnCodeFinal";
                if (pSearchValue.ContainsKey(Key) && !string.IsNullOrEmpty(pSearchValue[Key]))
                {
                    WHERE += "AND ISNULL(A.plnCodeFinal, '0') = '" + SqlText(pSearchValue[Key]) + "' " + Environment.NewLine;
                }
                #endregion

                #region plnCheckNo ... NVARCHAR(1)
                Key = "plnCheckNo";
                if (pSearchValue.ContainsKey(Key) && !string.IsNullOrEmpty(pSearchValue[Key]))
                {
                    WHERE += "AND ISNULL(A.plnCheckNo, '0') = '" + SqlText(pSearchValue[Key]) + "' " + Environment.NewLine;
                }
                #endregion

                #region plnAbatedKind ... NVARCHAR(1)
                Key = "plnAbatedKind";
                if (pSearchValue.ContainsKey(Key) && !string.IsNullOrEmpty(pSearchValue[Key]))
                {
                    WHERE += "AND ISNULL(A.plnAbatedKind, '0') = '" + SqlText(pSearchValue[Key]) + "' " + Environment.NewLine;
                }
                #endregion

                #region plnAbateKind ... NVARCHAR(1)
                Key = "plnAbateKind";
                if (pSearchValue.ContainsKey(Key) && !string.IsNullOrEmpty(pSearchValue[Key]))
                {
                    WHERE += "AND ISNULL(A.plnAbateKind, '0') = '" + SqlText(pSearchValue[Key]) + "' " + Environment.NewLine;
                }
                #endregion

                #region plnChildCnt ... INT
                Key = "plnChildCnt";
                if (pSearchValue.ContainsKey(Key) && !string.IsNullOrEmpty(pSearchValue[Key]))
                {
                    // Numeric equality through SqlNumber, in the same way as plnLevel and
                    // plnLevelEnd.
                    WHERE += "AND A.plnChildCnt = " + SqlNumber(pSearchValue[Key]) + " " + Environment.NewLine;
                }
                #endregion

                #region plnCreateDpt ... NVARCHAR(10)
                Key = "plnCreateDpt";
                if (pSearchValue.ContainsKey(Key) && !string.IsNullOrEmpty(pSearchValue[Key]))
                {
                    WHERE += "AND A.plnCreateDpt LIKE '%" + SqlText(pSearchValue[Key]) + "%' " + Environment.NewLine;
                }
                #endregion

                #region plnPlanMemo ... NVARCHAR(255)
                Key = "plnPlanMemo";
                if (pSearchValue.ContainsKey(Key) && !string.IsNullOrEmpty(pSearchValue[Key]))
                {
                    WHERE += "AND A.plnPlanMemo LIKE '%" + SqlText(pSearchValue[Key]) + "%' " + Environment.NewLine;
                }
                #endregion

                #region plnExpeMemo ... NVARCHAR(255)
                Key = "plnExpeMemo";
                if (pSearchValue.ContainsKey(Key) && !string.IsNullOrEmpty(pSearchValue[Key]))
                {
                    WHERE += "AND A.plnExpeMemo LIKE '%" + SqlText(pSearchValue[Key]) + "%' " + Environment.NewLine;
                }
                #endregion

                #region plnWorker ... NVARCHAR(10)
                Key = "plnWorker";
                if (pSearchValue.ContainsKey(Key) && !string.IsNullOrEmpty(pSearchValue[Key]))
                {
                    WHERE += "AND A.plnWorker LIKE '%" + SqlText(pSearchValue[Key]) + "%' " + Environment.NewLine;
                }
                #endregion

                #region plnCategory ... NVARCHAR(2)
                Key = "plnCategory";
                if (pSearchValue.ContainsKey(Key) && !string.IsNullOrEmpty(pSearchValue[Key]))
                {
                    WHERE += "AND A.plnCategory LIKE '%" + SqlText(pSearchValue[Key]) + "%' " + Environment.NewLine;
                }
                #endregion

            }
            return WHERE;
        }

        #region SelectDDLData
        public static DataTable SelectDDLData(int pcodCodeVer)
        {
            // value packs version and plan code as version:code, e.g. version 5 and code A12 give
            // "5:A12", and text is "A12 " followed by the plan name. The version is inserted into
            // the WHERE text as a number.
            return SelectAnyData("CAST(codCodeVer AS NVARCHAR) + ':' + plnPlanCode AS value, plnPlanCode + ' ' + plnPlanName AS text"
                                , "AND codCodeVer=" + pcodCodeVer
                                , null);
        }
        public static DataTable SelectDDLData()
        {
            // Same value/text pair across every version, with no WHERE or ORDER text.
            return SelectAnyData("CAST(codCodeVer AS NVARCHAR) + ':' + plnPlanCode AS value, plnPlanCode + ' ' + plnPlanName AS text"
                                , null
                                , null );
        }
        #endregion

        #region InsertData
        public static int InsertData(DataTable pDt)
        {
            // One transaction covers the whole table, and Complete runs only after all rows are
            // inserted. An exception leaves the scope uncompleted, and disposing it aborts the
            // transaction. OK sums the per-row counts; a null or empty table returns 0.
            using (TransactionScope TXS = new TransactionScope())
            {
                int OK = 0;
                try
                {
                    if (pDt != null)
                    {
                        foreach (DataRow dr in pDt.Rows)
                        {
                            OK += DB.Act.DAT.SQL.codPlanCodePN.InsertData(dr, null);
                        }
                    }
                    TXS.Complete();
                }
                catch (Exception)
                {
                    // Rethrown as is, skipping the return; the uncompleted scope is then disposed.
                    throw;
                }
                return OK;
            }
        }
        public static int InsertData(DataRow pDr)
        {
            // Single-row form of the same pattern; a null row completes the scope and returns 0.
            using (TransactionScope TXS = new TransactionScope())
            {
                int OK = 0;
                try
                {
                    if (pDr != null)
                    {
                        OK += DB.Act.DAT.SQL.codPlanCodePN.InsertData(pDr, null);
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
        /// Passes the WHERE text, parameters and money fields down with the three key slots null,
        /// inside its own transaction scope.
        /// </summary>
        private static int DeleteAnyData(string pWHERE, Dictionary<string, object> pParameters, string[] pMoneyField)
        {
            using (TransactionScope TXS = new TransactionScope())
            {
                int OK = 0;
                try
                {
                    OK = DB.Act.DAT.SQL.codPlanCodePN.DeleteData(pWHERE, pParameters, pMoneyField, null, null, null);
                    TXS.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
                return OK;
            }
        }

        /// <summary>
        /// Deletes by the key pair, with no WHERE text, inside a transaction that completes only if
        /// the data-layer call returns without an exception.
        /// </summary>
        public static int DeleteData(int pcodCodeVer, string pplnPlanCode)
        {
            using (TransactionScope TXS = new TransactionScope())
            {
                int OK = 0;
                try
                {
                    OK = DB.Act.DAT.SQL.codPlanCodePN.DeleteData(null, null, null, pcodCodeVer, pplnPlanCode, null);
                    TXS.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
                return OK;
            }
        }
        /// <summary>
        /// Passes null in place of the plan code, so only the version is supplied as a key.
        /// </summary>
        public static int DeleteData(int pcodCodeVer)
        {
            using (TransactionScope TXS = new TransactionScope())
            {
                int OK = 0;
                try
                {
                    OK = DB.Act.DAT.SQL.codPlanCodePN.DeleteData(null, null, null, pcodCodeVer, null, null);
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
        /// The SET and WHERE text, parameters and money fields go down unchanged, with null in the
        /// row slot.
        /// </summary>
        private static int UpdateAnyData(string pSET, string pWHERE, Dictionary<string, object> pParameters, string[] pMoneyField)
        {
            using (TransactionScope TXS = new TransactionScope())
            {
                int OK = 0;
                try
                {
                    OK = DB.Act.DAT.SQL.codPlanCodePN.UpdateData(pSET, pWHERE, pParameters, pMoneyField, null, null);
                    TXS.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
                return OK;
            }
        }

        /// <summary>
        /// All row updates share one transaction; the row goes in the fifth argument while the
        /// fragment arguments stay null.
        /// </summary>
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
                            OK += DB.Act.DAT.SQL.codPlanCodePN.UpdateData(null, null, null, null, dr, null);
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
        /// <summary>
        /// Single-row update; a null row returns 0 and still completes the scope.
        /// </summary>
        public static int UpdateData(DataRow pDr)
        {
            using (TransactionScope TXS = new TransactionScope())
            {
                int OK = 0;
                try
                {
                    if (pDr != null)
                    {
                        OK += DB.Act.DAT.SQL.codPlanCodePN.UpdateData(null, null, null, null, pDr, null);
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

        /// <summary>
        /// Queries the DB.Act.DAT.SQL.codPlanCode data class rather than codPlanCodePN, with the
        /// version and plan code as keys.
        /// </summary>
        public static DataTable SelectAllLevelData(int pcodCodeVer, string pplnPlanCode)
        {
            return DB.Act.DAT.SQL.codPlanCode.SelectAllLevelData(null, null, null, pcodCodeVer, pplnPlanCode, null);
        }
        /// <summary>
        /// Joins the plnPlanName of each level row into one label, in row order. pLevel holds
        /// 1-based level numbers. A negative value counts back from the last level, and 99 means
        /// "the earlier chosen level through the last level". When pLevel is null, every level is
        /// joined. The caller's pLevel is left as given: a copy has its negative entries rewritten
        /// and is sorted.
        /// </summary>
        public static string GetLevelConcatName(int pcodCodeVer, string pplnPlanCode, List<int> pLevel, string pSeperator)
        {
            string RetStr = string.Empty;
            pSeperator = !string.IsNullOrEmpty(pSeperator) ? pSeperator : "-";
            // Row i is treated as level i+1, and its plnPlanName is the name joined; a table with
            // no rows yields an empty string.
            DataTable dt = codPlanCode.SelectAllLevelData(pcodCodeVer, pplnPlanCode);
            // endChildIdx is a 0-based row cut-off: every row with an index above it is joined
            // regardless of the listed levels.
            int endChildIdx = -1;
            if (pLevel != null)
            {
                pLevel = new List<int>(pLevel);
                // oLevel is a separate snapshot for the loop to iterate, because writing to pLevel
                // through its indexer during the loop would invalidate an enumerator over pLevel
                // itself.
                var oLevel = pLevel.Take(pLevel.Count).ToList();
                // An empty list skips the rewrite and contains no 99, so the cut-off becomes 98;
                // with 99 rows or fewer, nothing is joined.
                if (pLevel.Count > 0)  //有輸入的科目層數
                {
                    //特殊處理層數轉換
                    foreach (var xInt in oLevel)
                    {
                        if (xInt < 0)
                        {
                            // With 5 rows, -1 becomes 5 + (-1) + 1 = 5 and -2 becomes 4. Values
                            // that are too negative clamp to 0, which matches no row because
                            // levels start at 1 (e.g. -7 with 5 rows). IndexOf finds the first
                            // remaining occurrence, so duplicates are rewritten one after another.
                            pLevel[pLevel.IndexOf(xInt)] = (dt.Rows.Count + xInt + 1) < 0 ? 0 : (dt.Rows.Count + xInt + 1);
                        }
                    }
                }
                // Sorting puts 99 after the ordinary level numbers, so the entry just before it is
                // the highest level chosen.
                pLevel.Sort();

                // y99Level is evaluated lazily, so Count() and First() each scan the sorted list
                // again.
                var y99Level = pLevel.Where(xInt => xInt == 99);
                if (y99Level.Count() > 0)  //用99來取科目, 表示直接找末層科目
                {
                    // With other entries present, the cut-off is the level just before 99 in
                    // sorted order; e.g. {1, 3, 99} sets endChildIdx to 3.
                    int idx = pLevel.IndexOf(y99Level.First());
                    if (pLevel.Count > 1)
                    {
                        endChildIdx = pLevel[idx - 1];
                    }
                    else
                    {
                        // 99 alone gives 0, which becomes -1 after the decrement below, so every
                        // level is joined.
                        endChildIdx = 0;
                    }
                }
                else
                {
                    // Without 99 the cut-off becomes 98 after the decrement, so only the listed
                    // levels are joined unless there are more than 99 rows.
                    endChildIdx = 99;
                }
                //加上endChild之後的判斷是使用從0算起, 所以扣掉1
                endChildIdx = endChildIdx - 1;
            }
            for (int i = 0; i < dt.Rows.Count; i++)
            {
                // A row is joined if its level is listed or if it lies past the cut-off. Trace for
                // {1, 3, 99} on 5 rows: the cut-off index is 2, so rows 0, 2, 3 and 4 are joined,
                // giving the names of levels 1, 3, 4 and 5.
                if ((pLevel != null && pLevel.Contains(i + 1)) || i > endChildIdx)
                {
                    // The separator goes only between names, e.g. "Assets-Cash" with the default
                    // "-".
                    RetStr += (!string.IsNullOrEmpty(RetStr) ? pSeperator : string.Empty) + dt.Rows[i]["plnPlanName"].ToString();
                }
            }
            return RetStr;
        }
        /// <summary>
        /// These overloads fall back to the default "-" separator, and with no level list every
        /// level is joined.
        /// </summary>
        public static string GetLevelConcatName(int pcodCodeVer, string pplnPlanCode, List<int> pLevel)
        {
            return GetLevelConcatName(pcodCodeVer, pplnPlanCode, pLevel, null);
        }
        public static string GetLevelConcatName(int pcodCodeVer, string pplnPlanCode)
        {
            return GetLevelConcatName(pcodCodeVer, pplnPlanCode, null, null);
        }
    }
}
