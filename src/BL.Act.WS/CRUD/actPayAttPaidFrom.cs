/*
 * Wraps the table-level data calls in DB.Act.DAT.SQL.actPayAttPaidFrom with static business-layer
 * methods for reading, searching, paging, inserting, updating and deleting rows. Reads pass
 * straight through, while the search methods first turn a dictionary of string values into an "AND
 * ..." filter in GetSearchFilterSQL and then hand it to SelectAnyData or to the version-dependent
 * paging in SelectPageDataByAuto. Every insert, update and delete runs inside its own
 * TransactionScope, so a multi-row call either commits every row or none of them. The key-based
 * overloads take a leading prefix of the composite key acmYear, acmNo, acmNo1, acpPayYear,
 * acpPayNo, acpPayNo1, acpPayNoPrv, acpOption. The class holds no fields, so calls share no state
 * and need no set-up order.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data.SqlClient;
using System.Data;
using System.Transactions;
using MyLibrary;

namespace BL.Act.WS.CRUD
{
    /// <summary>
    /// 關於 actPayAttPaidFrom
    /// 1.傳統 SQL 語法的 CRUD
    /// </summary>
    public class actPayAttPaidFrom
    {
        #region 基礎 SELECT 任意欄位內容

        /// <summary>
        /// 任何 SELECT 語法
        /// </summary>
        /// <param name="pSELECT">欲選取的欄位，若沒有""的，則為 Buy.actPayAttPaidFrom TABLE 的全部資料</param>
        /// <param name="pWHERE">極為重要，若沒有取出Record則為空DataTable</param>
        /// <param name="pORDER">決定顯示Record的順序</param>
        /// <returns></returns>
        private static DataTable SelectAnyData(string pSELECT, string pWHERE, string pORDER)
        {
            // Every free-form read in this class funnels through here: SelectEmptyData, the
            // non-paged SelectDataWithSearch and SelectHistoryData. Each WHERE fragment those
            // callers build starts with "AND" (for example "AND 1=2"), and the fragment is passed
            // on unchanged.
            return DB.Act.DAT.SQL.actPayAttPaidFrom.SelectData(pSELECT, pWHERE, pORDER);
        }

        #endregion

        #region 基礎 SELECT 全部欄位內容，依 PRIMARY KEYs

        /// <summary>
        /// 選取指定的預算執行數決算連絡簿Record (select * from actPayAttPaidFrom) (by key沒有回傳則為-1)(方便錯誤檢查)
        /// </summary>
        public static DataTable SelectData(
            int pacmYear,
            int pacmNo,
            int pacmNo1,
            int pacpPayYear,
            int pacpPayNo,
            int pacpPayNo1,
            int pacpPayNoPrv,
            string pacpOption)
        {
            // The full-key overload forwards all eight key values in key order. The overloads that
            // follow drop one trailing key column at a time, down to acmYear alone. All of them
            // pass the same three leading nulls.
            return DB.Act.DAT.SQL.actPayAttPaidFrom.SelectData(null, null, null,
            pacmYear,
            pacmNo,
            pacmNo1,
            pacpPayYear,
            pacpPayNo,
            pacpPayNo1,
            pacpPayNoPrv,
            pacpOption);
        }
        /// <summary>
        /// 選取指定的預算執行數決算連絡簿Record (select * from actPayAttPaidFrom) (by key沒有回傳則為-1)(方便錯誤檢查)
        /// </summary>
        public static DataTable SelectData(
            int pacmYear,
            int pacmNo,
            int pacmNo1,
            int pacpPayYear,
            int pacpPayNo,
            int pacpPayNo1,
            int pacpPayNoPrv)
        {
            // Same call as above with acpOption left out, so only the first seven key columns are
            // supplied.
            return DB.Act.DAT.SQL.actPayAttPaidFrom.SelectData(null, null, null,
            pacmYear,
            pacmNo,
            pacmNo1,
            pacpPayYear,
            pacpPayNo,
            pacpPayNo1,
            pacpPayNoPrv);
        }
        /// <summary>
        /// 選取指定的預算執行數決算連絡簿Record (select * from actPayAttPaidFrom) (by key沒有回傳則為-1)(方便錯誤檢查)
        /// </summary>
        public static DataTable SelectData(
            int pacmYear,
            int pacmNo,
            int pacmNo1,
            int pacpPayYear,
            int pacpPayNo,
            int pacpPayNo1)
        {
            return DB.Act.DAT.SQL.actPayAttPaidFrom.SelectData(null, null, null,
            pacmYear,
            pacmNo,
            pacmNo1,
            pacpPayYear,
            pacpPayNo,
            pacpPayNo1);
        }
        /// <summary>
        /// 選取指定的預算執行數決算連絡簿Record (select * from actPayAttPaidFrom) (by key沒有回傳則為-1)(方便錯誤檢查)
        /// </summary>
        public static DataTable SelectData(
            int pacmYear,
            int pacmNo,
            int pacmNo1,
            int pacpPayYear,
            int pacpPayNo)
        {
            return DB.Act.DAT.SQL.actPayAttPaidFrom.SelectData(null, null, null,
            pacmYear,
            pacmNo,
            pacmNo1,
            pacpPayYear,
            pacpPayNo);
        }
        /// <summary>
        /// 選取指定的預算執行數決算連絡簿Record (select * from actPayAttPaidFrom) (by key沒有回傳則為-1)(方便錯誤檢查)
        /// </summary>
        public static DataTable SelectData(
            int pacmYear,
            int pacmNo,
            int pacmNo1,
            int pacpPayYear)
        {
            return DB.Act.DAT.SQL.actPayAttPaidFrom.SelectData(null, null, null,
            pacmYear,
            pacmNo,
            pacmNo1,
            pacpPayYear);
        }
        /// <summary>
        /// 選取指定的預算執行數決算連絡簿Record (select * from actPayAttPaidFrom) (by key沒有回傳則為-1)(方便錯誤檢查)
        /// </summary>
        public static DataTable SelectData(
            int pacmYear,
            int pacmNo,
            int pacmNo1)
        {
            return DB.Act.DAT.SQL.actPayAttPaidFrom.SelectData(null, null, null,
            pacmYear,
            pacmNo,
            pacmNo1);
        }
        /// <summary>
        /// 選取指定的預算執行數決算連絡簿Record (select * from actPayAttPaidFrom) (by key沒有回傳則為-1)(方便錯誤檢查)
        /// </summary>
        public static DataTable SelectData(
            int pacmYear,
            int pacmNo)
        {
            return DB.Act.DAT.SQL.actPayAttPaidFrom.SelectData(null, null, null,
            pacmYear,
            pacmNo);
        }
        /// <summary>
        /// 選取指定的預算執行數決算連絡簿Record (select * from actPayAttPaidFrom) (by key沒有回傳則為-1)(方便錯誤檢查)
        /// </summary>
        public static DataTable SelectData(
            int pacmYear)
        {
            // Shortest key form: only acmYear is passed after the three nulls.
            return DB.Act.DAT.SQL.actPayAttPaidFrom.SelectData(null, null, null,
            pacmYear);
        }

        /// <summary>
        /// 選取指定的預算執行數決算連絡簿Record (select * from actPayAttPaidFrom) (by key沒有回傳則為-1)(方便錯誤檢查)
        /// </summary>
        public static DataTable SelectData()
        {
            // Uses the parameterless data-layer overload instead of the three-null form used by
            // the key overloads.
            return DB.Act.DAT.SQL.actPayAttPaidFrom.SelectData();
        }

        #endregion

        #region 其他基礎 SELECT 內容

        /// <summary>
        /// 選取一筆空白的資料表 (不會有任何資料內容, 但欄位定義都會存在!)
        /// </summary>
        /// <returns></returns>
        public static DataTable SelectEmptyData()
        {
            // "1=2" is false for every row, so the result has the table's columns but zero rows.
            // SelectEmptyDataByStringType depends on that.
            return SelectAnyData(null, "AND 1=2", null);
        }

        /// <summary>
        /// 選取一筆空白的資料表 (不會有任何資料內容, 但欄位定義都會存在!) 
        /// 欄位全部轉為 String
        /// </summary>
        /// <returns></returns>
        public static DataTable SelectEmptyDataByStringType()
        {
            // Builds on the empty table so that the column types can be changed in the loop below.
            DataTable dt = BL.Act.WS.CRUD.actPayAttPaidFrom.SelectEmptyData();
            foreach (DataColumn col in dt.Columns)
            {
                // ADO.NET only allows a column's DataType to change while the table holds no rows.
                // This works because SelectEmptyData returns zero rows; doing the same on a filled
                // table would throw.
                col.DataType = typeof(System.String);
            }
            return dt;
        }

        #endregion

        #region 基礎 SELECT 分頁資料內容

        /// <summary>
        /// 選取資料(分頁，依 SQL SERVER 版號決定執行方式。SQL SERVER 2000 以前(含) 會回傳 DataTable，反之 SQL SERVER 2005 以後(含) 會回傳 int, 可以用 ref @SelectDataCount 讀取)
        /// </summary>
        /// <remarks>
        /// 2010-04-19 
        /// </remarks>
        /// <param name="pSELECT">欲選取的欄位</param>
        /// <param name="pWHERE">欲選取的條件式</param>
        /// <param name="pORDER">欲依哪個欄位進行排序</param>
        /// <param name="pPageIndex">分頁位置</param>
        /// <param name="pPageSize">單頁資料量</param>
        /// <returns></returns>
        public static DataTable SelectPageDataByAuto(string pSELECT, string pWHERE, string pORDER, int pPageIndex, int pPageSize)
        {
            // The version number alone picks the paging strategy. For example, 8 (SQL Server
            // 2000's major version) takes the temp-table path, while 11, or any other value, takes
            // the ROW_NUMBER() path.
            int _Version = DataBaseExt.GetSqlServerVersion();
            if (_Version == 8)
            {
                // The same five arguments go to either strategy, so callers get the same call
                // shape whichever path runs.
                return SelectPageDataByTempTable(pSELECT, pWHERE, pORDER, pPageIndex, pPageSize);
            }
            else
            {
                return SelectPageDataByRowNumber(pSELECT, pWHERE, pORDER, pPageIndex, pPageSize);
            }
        }

       

        /// <summary>
        /// 選取資料(分頁，依 SQL SERVER 2000 為限定會回傳 DataTable，反之可依 SQL SERVER 2005 以後版本，用 ref @SelectDataCount 讀取資料筆數)
        /// </summary>
        /// <remarks>
        /// 若要套用到 SQL SERVER 2000 以前版本，請改用 [SelectPageDataByAuto] 
        /// 2010-04-19 
        /// </remarks>
        /// <param name="pSELECT">欲選取的欄位</param>
        /// <param name="pWHERE">欲選取的條件式</param>
        /// <param name="pORDER">欲依哪個欄位進行排序</param>
        /// <param name="pPageIndex">分頁位置</param>
        /// <param name="pPageSize">單頁資料量</param>
        /// <returns></returns>
        public static DataTable SelectPageDataByTempTable(string pSELECT, string pWHERE, string pORDER, int pPageIndex, int pPageSize)
        {
            // Direct pass-through. This path is chosen by SelectPageDataByAuto only when the
            // server reports version 8.
            return DB.Act.DAT.SQL.actPayAttPaidFrom.SelectPageDataByTempTable(pSELECT, pWHERE, pORDER, pPageIndex, pPageSize);
        }

        /// <summary>
        /// 選取資料(分頁，僅適用於 SQL SERVER 2005 以後版本，不可用在 SQL SERVER 2000 以前版本)
        /// </summary>
        /// <remarks>
        /// 因為有使用到 SQL 2005 的語法 ROW_NUMBER() OVER，所以不可用在 DATABASE 在 SQL SERVER 2000 以前版本。
        /// 若要套用到 SQL SERVER 2000 以前版本，請改用 [SelectPageDataByTempTable] 
        /// 2012-10-30 
        /// </remarks>
        /// <param name="pSELECT">欲選取的欄位</param>
        /// <param name="pWHERE">欲選取的條件式</param>
        /// <param name="pORDER">欲依哪個欄位進行排序</param>
        /// <param name="pPageIndex">分頁位置</param>
        /// <param name="pPageSize">單頁資料量</param>
        /// <returns></returns>
        public static DataTable SelectPageDataByRowNumber(string pSELECT, string pWHERE, string pORDER, int pPageIndex, int pPageSize)
        {
            // Direct pass-through. It relies on ROW_NUMBER() OVER, so SelectPageDataByAuto sends
            // every version other than 8 here.
            return DB.Act.DAT.SQL.actPayAttPaidFrom.SelectPageDataByRowNumber(pSELECT, pWHERE, pORDER, pPageIndex, pPageSize);
        }

        #endregion

        #region 加入這 CRUD 其 WHERE 名稱、型態，以方便一些 Library 的使用（自動組出 WHERE 的 SQL String 或是 還有查詢輸入條件等用途 ）

        /// <summary>
               /// 依搜尋條件選取指定的資料 
               /// (注意:有些特殊功能字尾會有 _Begin, _End, 
               /// 例如 _Begin 則回傳資料會大於等於輸入條件，
               /// 例如 _End 則回傳資料會小於等於輸入條件，
               /// 例如若要回傳 文字型別的 Like, 則也只需要輸入值即可
               /// </summary>
               public static DataTable SelectDataWithSearch(Dictionary<string, string> pSearchValue, string pORDER)
               {
                   // The filter is rebuilt from the dictionary on each call. A null or empty
                   // dictionary yields "", which adds no conditions to the query.
                   return BL.Act.WS.CRUD.actPayAttPaidFrom.SelectAnyData(null, GetSearchFilterSQL(pSearchValue), pORDER);
               }

       /// <summary>
       /// 依搜尋條件選取指定的資料 
       /// </summary>
       public static DataTable SelectDataWithSearch(Dictionary<string, string> pSearchValue)
       {
           // DESC binds only to the last column in SQL, so the default order is ascending on the
           // first seven key columns and descending on acpOption.
           return SelectDataWithSearch(pSearchValue, @"A.acmYear, A.acmNo, A.acmNo1, A.acpPayYear, A.acpPayNo, A.acpPayNo1, A.acpPayNoPrv, A.acpOption DESC");
       }

        /// <summary>
        /// 依搜尋條件選取指定的資料（傳入查詢條件，回傳分頁結果）
        /// </summary>
        public static DataTable SelectDataWithSearchByPage(Dictionary<string, string> pSearchValue, string pORDER, int pPageIndex, int pPageSize)
        {
            // Same filter building as the non-paged search, but the result goes through the
            // version check in SelectPageDataByAuto. A null column list is passed for pSELECT.
            return BL.Act.WS.CRUD.actPayAttPaidFrom.SelectPageDataByAuto(null, GetSearchFilterSQL(pSearchValue), pORDER, pPageIndex, pPageSize);
        }

        /// <summary>
        /// 依搜尋條件選取指定的資料 （傳入查詢條件，回傳分頁結果，使用預設排序）
        /// </summary>
        public static DataTable SelectDataWithSearchByPage(Dictionary<string, string> pSearchValue, int pPageIndex, int pPageSize)
        {
            // Uses the same default key order as the non-paged SelectDataWithSearch, with
            // acpOption descending.
            return BL.Act.WS.CRUD.actPayAttPaidFrom.SelectDataWithSearchByPage(pSearchValue, @"A.acmYear, A.acmNo, A.acmNo1, A.acpPayYear, A.acpPayNo, A.acpPayNo1, A.acpPayNoPrv, A.acpOption DESC", pPageIndex, pPageSize);
        }

        /// <summary>
        /// 整數條件值轉為 SQL 字串，非整數則為 NULL
        /// </summary>
        private static string SqlInt(string pValue)
        {
            int _Int;
            // Example: "12" gives "12" and " 12" also gives "12", because TryParse allows
            // surrounding spaces. "1.5", "abc" or a value beyond int range gives "NULL". The
            // output is the re-rendered parsed number, so only digits and a minus sign can reach
            // the SQL text. A "col = NULL" comparison matches no rows under the default ANSI_NULLS
            // setting.
            return int.TryParse(pValue, out _Int) ? _Int.ToString() : "NULL";
        }

        /// <summary>
        /// 文字條件值跳脫單引號
        /// </summary>
        private static string SqlText(string pValue)
        {
            // Doubling quotes keeps the value inside its '...' literal; for example, it's becomes
            // it''s. The % and _ characters are left alone, so they still act as LIKE wildcards.
            // Callers pass only non-empty strings here, so the Replace never runs on null.
            return pValue.Replace("'", "''");
        }

        /// <summary>
        /// 回傳一個SQL WHERE Filter, 其非必要條件使用前請先自行轉換資料型態
        /// </summary>
        private static string GetSearchFilterSQL(Dictionary<string, string> pSearchValue)
        {
            // Appends one line per recognised, non-empty key, each in the form "AND A.col ... "
            // followed by a newline, in the fixed order of the code below and not in dictionary
            // order. For example, {acmNo:"5", acpWho:"ab"} yields "AND A.acmNo = 5" then "AND
            // A.acpWho LIKE '%ab%'". The returned fragment never contains the WHERE keyword
            // itself.
            string tRetValue = "";

            string _Name = "";
            if (pSearchValue != null && pSearchValue.Count > 0)
            {
                // 這是特殊條件
                // acmYear
                _Name = "acmYear";
                // acmYear takes precedence. For example, {acmYear:"5", default_Year:"6"} produces
                // only "A.acmYear = 5", and default_Year is read only when acmYear is missing or
                // empty.
                if (pSearchValue.ContainsKey(_Name) && !string.IsNullOrEmpty(pSearchValue[_Name]))
                {
                    tRetValue += "AND A.acmYear = " + SqlInt(pSearchValue[_Name]) + " " + Environment.NewLine;  // int
                }
                else
                {
                    _Name = "default_Year"; // 只略過，若有預設的年度查詢
                    if (pSearchValue.ContainsKey(_Name) && !string.IsNullOrEmpty(pSearchValue[_Name]))
                    {
                        // The fallback writes the same acmYear condition, so default_Year just
                        // supplies the year value when the caller gave none.
                        tRetValue += "AND A.acmYear = " + SqlInt(pSearchValue[_Name]) + " " + Environment.NewLine;  // int
                    }
                }
                // acmNo
                _Name = "acmNo";
                // The remaining integer key columns follow the same exact-match pattern. A missing
                // key or an empty string skips the condition, whereas a non-numeric string becomes
                // "= NULL" through SqlInt.
                if (pSearchValue.ContainsKey(_Name) && !string.IsNullOrEmpty(pSearchValue[_Name]))
                {
                    tRetValue += "AND A.acmNo = " + SqlInt(pSearchValue[_Name]) + " " + Environment.NewLine;  // int
                }

                // acmNo1
                _Name = "acmNo1";
                if (pSearchValue.ContainsKey(_Name) && !string.IsNullOrEmpty(pSearchValue[_Name]))
                {
                    tRetValue += "AND A.acmNo1 = " + SqlInt(pSearchValue[_Name]) + " " + Environment.NewLine;  // int
                }

                // acpPayYear
                _Name = "acpPayYear";
                if (pSearchValue.ContainsKey(_Name) && !string.IsNullOrEmpty(pSearchValue[_Name]))
                {
                    tRetValue += "AND A.acpPayYear = " + SqlInt(pSearchValue[_Name]) + " " + Environment.NewLine;  // int
                }

                // acpPayNo
                _Name = "acpPayNo";
                if (pSearchValue.ContainsKey(_Name) && !string.IsNullOrEmpty(pSearchValue[_Name]))
                {
                    tRetValue += "AND A.acpPayNo = " + SqlInt(pSearchValue[_Name]) + " " + Environment.NewLine;  // int
                }

                // acpPayNo1
                _Name = "acpPayNo1";
                if (pSearchValue.ContainsKey(_Name) && !string.IsNullOrEmpty(pSearchValue[_Name]))
                {
                    tRetValue += "AND A.acpPayNo1 = " + SqlInt(pSearchValue[_Name]) + " " + Environment.NewLine;  // int
                }

                // acpPayNoPrv
                _Name = "acpPayNoPrv";
                if (pSearchValue.ContainsKey(_Name) && !string.IsNullOrEmpty(pSearchValue[_Name]))
                {
                    tRetValue += "AND A.acpPayNoPrv = " + SqlInt(pSearchValue[_Name]) + " " + Environment.NewLine;  // int
                }

                // acpOption
                _Name = "acpOption";
                if (pSearchValue.ContainsKey(_Name) && !string.IsNullOrEmpty(pSearchValue[_Name]))
                {
                    // The text columns use substring matching ('%value%'). So although acpOption
                    // is matched exactly by SelectData and DeleteData, here "A" also matches "AB"
                    // or "BA".
                    tRetValue += "AND A.acpOption LIKE '%" + SqlText(pSearchValue[_Name]) + "%' " + Environment.NewLine;  // text
                }

                // acpWho
                _Name = "acpWho";
                // acpWho, acpWho2, acpWho3 and acpFullTxt also use substring LIKE and are not key
                // columns. Any dictionary key not named in this method is ignored without error.
                if (pSearchValue.ContainsKey(_Name) && !string.IsNullOrEmpty(pSearchValue[_Name]))
                {
                    tRetValue += "AND A.acpWho LIKE '%" + SqlText(pSearchValue[_Name]) + "%' " + Environment.NewLine;  // text
                }

                // acpWho2
                _Name = "acpWho2";
                if (pSearchValue.ContainsKey(_Name) && !string.IsNullOrEmpty(pSearchValue[_Name]))
                {
                    tRetValue += "AND A.acpWho2 LIKE '%" + SqlText(pSearchValue[_Name]) + "%' " + Environment.NewLine;  // text
                }

                // acpWho3
                _Name = "acpWho3";
                if (pSearchValue.ContainsKey(_Name) && !string.IsNullOrEmpty(pSearchValue[_Name]))
                {
                    tRetValue += "AND A.acpWho3 LIKE '%" + SqlText(pSearchValue[_Name]) + "%' " + Environment.NewLine;  // text
                }

                // acpFullTxt
                _Name = "acpFullTxt";
                if (pSearchValue.ContainsKey(_Name) && !string.IsNullOrEmpty(pSearchValue[_Name]))
                {
                    tRetValue += "AND A.acpFullTxt LIKE '%" + SqlText(pSearchValue[_Name]) + "%' " + Environment.NewLine;  // text
                }

            }

            // Returns "" when the dictionary is null, empty, or has no recognised non-empty key.
            // In that case the query runs with no extra conditions.
            return tRetValue;
        }

        #endregion

        #region 新增 mata 內容 (直接輸入)

        /// <summary>
        /// 新增 return Record Count
        /// </summary>
        public static int InsertData(System.Data.DataTable pDt)
        {
            // All rows are inserted under one TransactionScope. If any row throws, Complete is
            // skipped and disposing the scope rolls back the rows already inserted by this call.
            // With the default Required option, a caller's own ambient scope is joined instead, so
            // the final commit then depends on that outer scope.
            using (TransactionScope scope = new TransactionScope())
            {
                int RetInt = 0;
                try
                {
                    // A null table is not an error: nothing is inserted, the scope still
                    // completes, and the result is 0. An empty table also returns 0.
                    if (pDt != null)
                    {
                        foreach (DataRow _DR in pDt.Rows)
                        {
                            // The return value is the sum of the per-row counts reported by the
                            // data layer, not the number of rows in pDt.
                            RetInt += DB.Act.DAT.SQL.actPayAttPaidFrom.InsertData(_DR);
                        }
                    }
                    scope.Complete();
                }
                catch (Exception)
                {
                    // "throw;" rethrows the original exception with its stack trace, and the using
                    // block then disposes the uncompleted scope.
                    throw;
                }
                return RetInt;
            }
        }

        /// <summary>
        /// 新增 return Record Count
        /// </summary>
        public static int InsertData(System.Data.DataRow pDr)
        {
            using (TransactionScope scope = new TransactionScope())
            {
                int RetInt = 0;
                try
                {
                    if (pDr != null)
                    {
                        // A null row inserts nothing and returns 0; otherwise the result is the
                        // data layer's count for this one row.
                        RetInt += DB.Act.DAT.SQL.actPayAttPaidFrom.InsertData(pDr);
                    }
                    scope.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
                return RetInt;
            }
        }

        #endregion

        #region 刪除紀錄 (任意刪除)

        /// <summary>
        /// 刪除(根據任何 WHERE, return Record Count)
        /// </summary>
        private static int DeleteAnyData(string pWHERE, Dictionary<string, object> pParameters, string[] pMoneyField)
        {
            // This is the parameterised delete: pWHERE, pParameters and pMoneyField are forwarded
            // unchanged. The single call is still wrapped in a scope so it can join, or be rolled
            // back with, an enclosing transaction.
            using (TransactionScope scope = new TransactionScope())
            {
                int RetInt = 0;
                try
                {
                    RetInt = DB.Act.DAT.SQL.actPayAttPaidFrom.DeleteData(pWHERE, pParameters, pMoneyField);
                    scope.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
                return RetInt;
            }
        }
        #endregion

        #region 刪除紀錄 (依 Primary Key, return Record Count)

        /// <summary>
        /// 刪除紀錄 (依 Primary Key, return Record Count)
        /// </summary>
        public static int DeleteData(
            int pacmYear,
            int pacmNo,
            int pacmNo1,
            int pacpPayYear,
            int pacpPayNo,
            int pacpPayNo1,
            int pacpPayNoPrv,
            string pacpOption)
        {
            // Deletes by the full eight-part key and returns the data layer's count. The overloads
            // below supply shorter leading key prefixes down to acmYear alone, with the same
            // transaction wrapping.
            using (TransactionScope scope = new TransactionScope())
            {
                int RetInt = 0;
                try
                {
                    RetInt = DB.Act.DAT.SQL.actPayAttPaidFrom.DeleteData(null, null, null,
            pacmYear,
            pacmNo,
            pacmNo1,
            pacpPayYear,
            pacpPayNo,
            pacpPayNo1,
            pacpPayNoPrv,
            pacpOption);
                    scope.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
                return RetInt;
            }
        }
        /// <summary>
        /// 刪除紀錄 (依 Primary Key, return Record Count)
        /// </summary>
        public static int DeleteData(
            int pacmYear,
            int pacmNo,
            int pacmNo1,
            int pacpPayYear,
            int pacpPayNo,
            int pacpPayNo1,
            int pacpPayNoPrv)
        {
            using (TransactionScope scope = new TransactionScope())
            {
                int RetInt = 0;
                try
                {
                    // Same delete without acpOption, so only the first seven key columns are
                    // supplied.
                    RetInt = DB.Act.DAT.SQL.actPayAttPaidFrom.DeleteData(null, null, null,
            pacmYear,
            pacmNo,
            pacmNo1,
            pacpPayYear,
            pacpPayNo,
            pacpPayNo1,
            pacpPayNoPrv);
                    scope.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
                return RetInt;
            }
        }
        /// <summary>
        /// 刪除紀錄 (依 Primary Key, return Record Count)
        /// </summary>
        public static int DeleteData(
            int pacmYear,
            int pacmNo,
            int pacmNo1,
            int pacpPayYear,
            int pacpPayNo,
            int pacpPayNo1)
        {
            using (TransactionScope scope = new TransactionScope())
            {
                int RetInt = 0;
                try
                {
                    RetInt = DB.Act.DAT.SQL.actPayAttPaidFrom.DeleteData(null, null, null,
            pacmYear,
            pacmNo,
            pacmNo1,
            pacpPayYear,
            pacpPayNo,
            pacpPayNo1);
                    scope.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
                return RetInt;
            }
        }
        /// <summary>
        /// 刪除紀錄 (依 Primary Key, return Record Count)
        /// </summary>
        public static int DeleteData(
            int pacmYear,
            int pacmNo,
            int pacmNo1,
            int pacpPayYear,
            int pacpPayNo)
        {
            using (TransactionScope scope = new TransactionScope())
            {
                int RetInt = 0;
                try
                {
                    RetInt = DB.Act.DAT.SQL.actPayAttPaidFrom.DeleteData(null, null, null,
            pacmYear,
            pacmNo,
            pacmNo1,
            pacpPayYear,
            pacpPayNo);
                    scope.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
                return RetInt;
            }
        }
        /// <summary>
        /// 刪除紀錄 (依 Primary Key, return Record Count)
        /// </summary>
        public static int DeleteData(
            int pacmYear,
            int pacmNo,
            int pacmNo1,
            int pacpPayYear)
        {
            using (TransactionScope scope = new TransactionScope())
            {
                int RetInt = 0;
                try
                {
                    RetInt = DB.Act.DAT.SQL.actPayAttPaidFrom.DeleteData(null, null, null,
            pacmYear,
            pacmNo,
            pacmNo1,
            pacpPayYear);
                    scope.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
                return RetInt;
            }
        }
        /// <summary>
        /// 刪除紀錄 (依 Primary Key, return Record Count)
        /// </summary>
        public static int DeleteData(
            int pacmYear,
            int pacmNo,
            int pacmNo1)
        {
            using (TransactionScope scope = new TransactionScope())
            {
                int RetInt = 0;
                try
                {
                    RetInt = DB.Act.DAT.SQL.actPayAttPaidFrom.DeleteData(null, null, null,
            pacmYear,
            pacmNo,
            pacmNo1);
                    scope.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
                return RetInt;
            }
        }
        /// <summary>
        /// 刪除紀錄 (依 Primary Key, return Record Count)
        /// </summary>
        public static int DeleteData(
            int pacmYear,
            int pacmNo)
        {
            using (TransactionScope scope = new TransactionScope())
            {
                int RetInt = 0;
                try
                {
                    RetInt = DB.Act.DAT.SQL.actPayAttPaidFrom.DeleteData(null, null, null,
            pacmYear,
            pacmNo);
                    scope.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
                return RetInt;
            }
        }
        /// <summary>
        /// 刪除紀錄 (依 Primary Key, return Record Count)
        /// </summary>
        public static int DeleteData(
            int pacmYear)
        {
            using (TransactionScope scope = new TransactionScope())
            {
                int RetInt = 0;
                try
                {
                    // Shortest delete form: only acmYear is passed, inside the same scope as the
                    // other overloads.
                    RetInt = DB.Act.DAT.SQL.actPayAttPaidFrom.DeleteData(null, null, null,
            pacmYear);
                    scope.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
                return RetInt;
            }
        }

        #endregion

        #region 修改紀錄 (任意修改)

        /// <summary>
        /// 修改(根據任何 SET WHERE, return Record Count)
        /// </summary>
        private static int UpdateAnyData(string pSET, string pWHERE, Dictionary<string, object> pParameters, string[] pMoneyField)
        {
            using (TransactionScope scope = new TransactionScope())
            {
                int RetInt = 0;
                try
                {
                    // The fifth argument, which the row-based UpdateData fills with a DataRow, is
                    // null here. The update is therefore driven by the pSET and pWHERE text
                    // together with pParameters.
                    RetInt = DB.Act.DAT.SQL.actPayAttPaidFrom.UpdateData(pSET, pWHERE, pParameters, pMoneyField, null);
                    scope.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
                return RetInt;
            }
        }

        #endregion

        #region 修改紀錄 (依 Primary Key, 程式處理善後)

        /// <summary>
        /// 修改 return Record Count
        /// </summary>
        public static int UpdateData(System.Data.DataTable pDt)
        {
            using (TransactionScope scope = new TransactionScope())
            {
                int RetInt = 0;
                try
                {
                    if (pDt != null)
                    {
                        foreach (DataRow _DR in pDt.Rows)
                        {
                            // Row-driven update: the four text/parameter arguments are null, so
                            // each row supplies the data for its own update. The per-row counts
                            // are summed, and all rows commit or roll back together.
                            RetInt += DB.Act.DAT.SQL.actPayAttPaidFrom.UpdateData(null, null, null, null, _DR);
                        }
                    }
                    scope.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
                return RetInt;
            }
        }

        /// <summary>
        /// 修改 return Record Count
        /// </summary>
        public static int UpdateData(System.Data.DataRow pDr)
        {
            using (TransactionScope scope = new TransactionScope())
            {
                int RetInt = 0;
                try
                {
                    if (pDr != null)
                    {
                        // A null row updates nothing and returns 0 while the scope still
                        // completes.
                        RetInt += DB.Act.DAT.SQL.actPayAttPaidFrom.UpdateData(null, null, null, null, pDr);
                    }
                    scope.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
                return RetInt;
            }
        }

        #endregion

        #region 其他
        /// <summary>
        /// 取得往來廠商月底餘額表內容
        /// </summary>
        /// <param name="pacmYear">轉入年月(西元年)</param>
        /// <param name="pacmNo">轉帳單號</param>
        /// <param name="pacmNo1">轉帳分號</param>
        /// <param name="pacpPayYear">已付厰商年次</param>
        /// <param name="pacpPayNo">已付厰商預算編號(小於等於)</param>
        public static DataTable SelectHistoryData(
            int pacmYear,
            int pacmNo,
            int pacmNo1,
            int pacpPayYear,
            int pacpPayNo)
        {
            // The integer arguments are concatenated straight into the filter, which an int can
            // render only as digits and an optional minus sign. ISNULL(A.acpPayNo, 0) counts a
            // NULL acpPayNo as 0. So with pacpPayNo = 3, rows with acpPayNo NULL, 1, 2 or 3 match
            // and 4 does not. All eight key columns in the ORDER BY sort ascending, unlike the
            // search default, which sorts acpOption descending.
            return BL.Act.WS.CRUD.actPayAttPaidFrom.SelectAnyData(null, @"
   AND A.acmYear = " + pacmYear + @"
   AND A.acmNo = " + pacmNo + @"
   AND A.acmNo1 = " + pacmNo1 + @"
   AND A.acpPayYear = " + pacpPayYear + @"
   AND ISNULL(A.acpPayNo, 0) <= " + pacpPayNo + @"", "A.acmYear, A.acmNo, A.acmNo1, A.acpPayYear, A.acpPayNo, A.acpPayNo1, A.acpPayNoPrv, A.acpOption");

        }


        #endregion
    }
}
