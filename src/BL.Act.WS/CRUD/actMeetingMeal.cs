using System;
using System.Data;
using System.Globalization;
using MyLibrary;
using ToolsFun;
using System.Collections.Generic;
using System.Transactions;
using DB.Act.DAT.SQL;


namespace BL.Act.WS.CRUD
{
    /// <summary>
    /// Business-layer entry points for actMeetingMeal. The structure and rules match actFee, with
    /// the composite key acmYear, acmNo and acmNo1.
    /// </summary>
    public class actMeetingMeal
    {
        /// <summary>
        /// SELECT 自訂欄位 FROM actMeetingMeal WHERE 自訂條件 ORDER BY 自訂排序
        /// </summary>
        /// <param name="pSELECT">自訂欄位(不包含SELECT本身)</param>
        /// <param name="pWHERE">自訂條件(不包含WHERE本身)</param>
        /// <param name="pORDER">自訂排序(不包含ORDER BY本身)</param>
        /// <returns>資料集</returns>
        private static DataTable SelectAnyData(string pSELECT, string pWHERE, string pORDER)
        {
            return DB.Act.DAT.SQL.actMeetingMeal.SelectData(pSELECT: pSELECT, pWHERE: pWHERE, pORDER: pORDER);
        }
        
        /// <summary>
        /// SELECT 自訂欄位 FROM actMeetingMeal WHERE 自訂條件 ORDER BY 自訂排序
        ///  使用預設：
        ///  acmYear => A.acmYear
        ///  acmNo => A.acmNo
        ///  acmNo1 => A.acmNo1
        /// </summary>
        /// <param name="pacmYear">acmYear</param>
        /// <param name="pacmNo">acmNo</param>
        /// <param name="pacmNo1">acmNo1</param>
        /// <returns>資料集</returns>
        public static DataTable SelectData(int pacmYear, int pacmNo, int pacmNo1)
        {
            return DB.Act.DAT.SQL.actMeetingMeal.SelectData(pacmYear: pacmYear, pacmNo: pacmNo, pacmNo1: pacmNo1);
        }

        /// <summary>
        /// SELECT 自訂欄位 FROM actMeetingMeal WHERE 自訂條件 ORDER BY 自訂排序
        ///  使用預設：
        ///  acmYear => A.acmYear
        ///  acmNo => A.acmNo
        /// </summary>
        /// <param name="pacmYear">acmYear</param>
        /// <param name="pacmNo">acmNo</param>
        /// <returns>資料集</returns>
        public static DataTable SelectData(int pacmYear, int pacmNo)
        {
            return DB.Act.DAT.SQL.actMeetingMeal.SelectData(pacmYear: pacmYear, pacmNo: pacmNo);
        }

        /// <summary>
        /// SELECT 自訂欄位 FROM actMeetingMeal WHERE 自訂條件 ORDER BY 自訂排序
        ///  使用預設：
        ///  acmYear => A.acmYear
        /// </summary>
        /// <param name="pacmYear">acmYear</param>
        /// <returns>資料集</returns>
        public static DataTable SelectData(int pacmYear)
        {
            return DB.Act.DAT.SQL.actMeetingMeal.SelectData(pacmYear: pacmYear);
        }

        /// <summary>
        /// SELECT 自訂欄位 FROM actMeetingMeal WHERE 自訂條件 ORDER BY 自訂排序
        /// </summary>
        /// <returns>資料集</returns>
        public static DataTable SelectData()
        {
            return DB.Act.DAT.SQL.actMeetingMeal.SelectData();
        }

        /// <summary>
        /// 回傳空的DataTable
        /// </summary>
        /// <returns>空的DataTable</returns>
        public static DataTable SelectEmptyData()
        {
            // "AND 1=2" returns no rows, only the column schema.
            return SelectAnyData(pSELECT: null, pWHERE: "AND 1=2", pORDER: null);
        }

        /// <summary>
        /// 回傳空的DataTable，且所有欄位都是string型態
        /// </summary>
        /// <returns>空的DataTable，且所有欄位都是string型態</returns>
        public static DataTable SelectEmptyDataByStringType()
        {
            // DataType can only be changed while the table has no rows, which this empty template
            // guarantees.
            DataTable _rtnDataTableFormat = SelectEmptyData();

            foreach (DataColumn _column in _rtnDataTableFormat.Columns)
            {
                _column.DataType = typeof(string);
            }

            return _rtnDataTableFormat;
        }

        /// <summary>
        /// 查詢某頁資料筆數(依 SQL Server 版本選擇查詢方式)
        /// </summary>
        /// <param name="pSELECT">自訂欄位(不包含SELECT本身)</param>
        /// <param name="pWHERE">自訂條件(不包含WHERE本身)</param>
        /// <param name="pORDER">自訂排序(不包含ORDER BY本身)</param>
        /// <param name="pPageIndex">查詢頁數</param>
        /// <param name="pPageSize">查詢頁數筆數</param>
        /// <returns>回傳 DataTable 已查詢的資料</returns>
        public static DataTable SelectPageDataByAuto(string pSELECT, string pWHERE, string pORDER, int pPageIndex, int pPageSize)
        {
            // Major version 8 uses the temp-table paging, and every other value uses ROW_NUMBER().
            int _intSQLVersion = DataBaseExt.GetSqlServerVersion();

            if (_intSQLVersion == 8)
            {
                return SelectPageDataByTempTable(pSELECT, pWHERE, pORDER, pPageIndex, pPageSize);
            }
            else
            {
                return SelectPageDataByRowNumber(pSELECT, pWHERE, pORDER, pPageIndex, pPageSize);
            }
        }

        /// <summary>
        /// 關聯式資料表SQL語法
        /// 查詢某頁資料筆數(使用暫存資料表)
        /// </summary>
        /// <param name="pSELECT">自訂欄位(不包含SELECT本身)</param>
        /// <param name="pWHERE">自訂條件(不包含WHERE本身)</param>
        /// <param name="pORDER">自訂排序(不包含ORDER BY本身)</param>
        /// <param name="pPageIndex">查詢頁數</param>
        /// <param name="pPageSize">查詢頁數筆數</param>
        /// <returns>回傳 DataTable 已查詢的資料</returns>
        public static DataTable SelectPageDataByTempTable(string pSELECT, string pWHERE, string pORDER, int pPageIndex, int pPageSize)
        {
            return DB.Act.DAT.SQL.actMeetingMeal.SelectPageDataByTempTable(pSELECT, pWHERE, pORDER, pPageIndex, pPageSize);
        }

        /// <summary>
        /// 關聯式資料表SQL語法
        /// 查詢某頁資料筆數(使用ROW_NUMBER()函數)
        /// </summary>
        /// <param name="pSELECT">自訂欄位(不包含SELECT本身)</param>
        /// <param name="pWHERE">自訂條件(不包含WHERE本身)</param>
        /// <param name="pORDER">自訂排序(不包含ORDER BY本身)</param>
        /// <param name="pPageIndex">查詢頁數</param>
        /// <param name="pPageSize">查詢頁數筆數</param>
        /// <returns>回傳 DataTable 已查詢的資料</returns>
        public static DataTable SelectPageDataByRowNumber(string pSELECT, string pWHERE, string pORDER, int pPageIndex, int pPageSize)
        {
            return DB.Act.DAT.SQL.actMeetingMeal.SelectPageDataByRowNumber(pSELECT, pWHERE, pORDER, pPageIndex, pPageSize);
        }

        /// <summary>
        /// SELECT 自訂欄位 FROM actMeetingMeal WHERE 查詢欄位 ORDER BY 自訂排序
        ///  使用預設：
        ///  SELECT A.acmYear, A.acmNo, A.acmNo1, A.acmNo2, A.acmMeetSTime
        ///          , A.acmMeetETime, A.acmMealDTime, A.acmMealPlace, A.acmAtt1, A.acmAtt2
        ///          , A.acmAtt3, A.acmAtt4, A.acmAtt5
        ///  WHERE 
        ///  acmYear = pSearchValue["acmYear"]
        ///  acmNo = pSearchValue["acmNo"]
        ///  acmNo1 = pSearchValue["acmNo1"]
        ///  acmNo2 = pSearchValue["acmNo2"]
        ///  acmMeetSTime = pSearchValue["acmMeetSTime"]
        ///  acmMeetETime = pSearchValue["acmMeetETime"]
        ///  acmMealDTimeS = pSearchValue["acmMealDTimeS"]
        ///  acmMealDTimeE = pSearchValue["acmMealDTimeE"]
        ///  acmMealPlace = pSearchValue["acmMealPlace"]
        ///  acmAtt1 = pSearchValue["acmAtt1"]
        ///  acmAtt2 = pSearchValue["acmAtt2"]
        ///  acmAtt3 = pSearchValue["acmAtt3"]
        ///  acmAtt4 = pSearchValue["acmAtt4"]
        ///  acmAtt5 = pSearchValue["acmAtt5"]
        /// </summary>
        /// <param name="pSearchValue">查詢欄位對應值的字典集合，若為 null 或 Count <= 0，則全部查詢</param>
        /// <param name="pORDER">自訂排序(不包含ORDER BY本身)</param>
        /// <returns>資料集</returns>
        public static DataTable SelectDataWithSearch(Dictionary<string, string> pSearchValue, string pORDER)
        {
            // A null or empty dictionary gives no filter, so every row is returned.
            return SelectAnyData(pSELECT: null, pWHERE: actMeetingMeal.GetSearchFilterSQL(pSearchValue), pORDER: pORDER);
        }

        /// <summary>
        /// SELECT 自訂欄位 FROM actMeetingMeal WHERE 查詢欄位 ORDER BY 自訂排序
        ///  使用預設：
        ///  SELECT A.acmYear, A.acmNo, A.acmNo1, A.acmNo2, A.acmMeetSTime
        ///          , A.acmMeetETime, A.acmMealDTime, A.acmMealPlace, A.acmAtt1, A.acmAtt2
        ///          , A.acmAtt3, A.acmAtt4, A.acmAtt5
        ///  WHERE 
        ///  acmYear = pSearchValue["acmYear"]
        ///  acmNo = pSearchValue["acmNo"]
        ///  acmNo1 = pSearchValue["acmNo1"]
        ///  acmNo2 = pSearchValue["acmNo2"]
        ///  acmMeetSTime = pSearchValue["acmMeetSTime"]
        ///  acmMeetETime = pSearchValue["acmMeetETime"]
        ///  acmMealDTimeS = pSearchValue["acmMealDTimeS"]
        ///  acmMealDTimeE = pSearchValue["acmMealDTimeE"]
        ///  acmMealPlace = pSearchValue["acmMealPlace"]
        ///  acmAtt1 = pSearchValue["acmAtt1"]
        ///  acmAtt2 = pSearchValue["acmAtt2"]
        ///  acmAtt3 = pSearchValue["acmAtt3"]
        ///  acmAtt4 = pSearchValue["acmAtt4"]
        ///  acmAtt5 = pSearchValue["acmAtt5"]
        ///  ORDER BY A.acmYear, A.acmNo, A.acmNo1 DESC
        /// </summary>
        /// <param name="pSearchValue">查詢欄位對應值的字典集合，若為 null 或 Count <= 0，則全部查詢</param>
        /// <returns>資料集</returns>
        public static DataTable SelectDataWithSearch(Dictionary<string, string> pSearchValue)
        {
            // The default order is acmYear and acmNo ascending, then acmNo1 descending. DESC binds
            // only to acmNo1.
            return SelectDataWithSearch(pSearchValue, "A.acmYear, A.acmNo, A.acmNo1 DESC");
        }

        /// <summary>
        /// SELECT 自訂欄位 FROM actMeetingMeal WHERE 查詢欄位 ORDER BY 自訂排序
        ///  使用預設：
        ///  SELECT A.acmYear, A.acmNo, A.acmNo1, A.acmNo2, A.acmMeetSTime
        ///          , A.acmMeetETime, A.acmMealDTime, A.acmMealPlace, A.acmAtt1, A.acmAtt2
        ///          , A.acmAtt3, A.acmAtt4, A.acmAtt5
        ///  WHERE 
        ///  acmYear = pSearchValue["acmYear"]
        ///  acmNo = pSearchValue["acmNo"]
        ///  acmNo1 = pSearchValue["acmNo1"]
        ///  acmNo2 = pSearchValue["acmNo2"]
        ///  acmMeetSTime = pSearchValue["acmMeetSTime"]
        ///  acmMeetETime = pSearchValue["acmMeetETime"]
        ///  acmMealDTimeS = pSearchValue["acmMealDTimeS"]
        ///  acmMealDTimeE = pSearchValue["acmMealDTimeE"]
        ///  acmMealPlace = pSearchValue["acmMealPlace"]
        ///  acmAtt1 = pSearchValue["acmAtt1"]
        ///  acmAtt2 = pSearchValue["acmAtt2"]
        ///  acmAtt3 = pSearchValue["acmAtt3"]
        ///  acmAtt4 = pSearchValue["acmAtt4"]
        ///  acmAtt5 = pSearchValue["acmAtt5"]
        ///  ORDER BY 自訂排序
        /// </summary>
        /// <param name="pSearchValue">查詢欄位對應值的字典集合，若為 null 或 Count <= 0，則全部查詢</param>
        /// <param name="pORDER">自訂排序(不包含ORDER BY本身)</param>
        /// <param name="pPageIndex">查詢頁數</param>
        /// <param name="pPageSize">查詢頁數筆數</param>
        /// <returns>資料集</returns>
        public static DataTable SelectDataWithSearchByPage(Dictionary<string, string> pSearchValue, string pORDER, int pPageIndex, int pPageSize)
        {
            // Paging reuses the same filter text as the unpaged search.
            return actMeetingMeal.SelectPageDataByAuto(pSELECT: null, pWHERE: actMeetingMeal.GetSearchFilterSQL(pSearchValue), pORDER: pORDER, pPageIndex: pPageIndex, pPageSize: pPageSize);
        }

        /// <summary>
        /// SELECT 自訂欄位 FROM actMeetingMeal WHERE 查詢欄位 ORDER BY 自訂排序
        ///  使用預設：
        ///  SELECT A.acmYear, A.acmNo, A.acmNo1, A.acmNo2, A.acmMeetSTime
        ///          , A.acmMeetETime, A.acmMealDTime, A.acmMealPlace, A.acmAtt1, A.acmAtt2
        ///          , A.acmAtt3, A.acmAtt4, A.acmAtt5
        ///  WHERE 
        ///  acmYear = pSearchValue["acmYear"]
        ///  acmNo = pSearchValue["acmNo"]
        ///  acmNo1 = pSearchValue["acmNo1"]
        ///  acmNo2 = pSearchValue["acmNo2"]
        ///  acmMeetSTime = pSearchValue["acmMeetSTime"]
        ///  acmMeetETime = pSearchValue["acmMeetETime"]
        ///  acmMealDTimeS = pSearchValue["acmMealDTimeS"]
        ///  acmMealDTimeE = pSearchValue["acmMealDTimeE"]
        ///  acmMealPlace = pSearchValue["acmMealPlace"]
        ///  acmAtt1 = pSearchValue["acmAtt1"]
        ///  acmAtt2 = pSearchValue["acmAtt2"]
        ///  acmAtt3 = pSearchValue["acmAtt3"]
        ///  acmAtt4 = pSearchValue["acmAtt4"]
        ///  acmAtt5 = pSearchValue["acmAtt5"]
        ///  ORDER BY A.acmYear, A.acmNo, A.acmNo1 DESC
        /// </summary>
        /// <param name="pSearchValue">查詢欄位對應值的字典集合，若為 null 或 Count <= 0，則全部查詢</param>
        /// <param name="pPageIndex">查詢頁數</param>
        /// <param name="pPageSize">查詢頁數筆數</param>
        /// <returns>資料集</returns>
        public static DataTable SelectDataWithSearchByPage(Dictionary<string, string> pSearchValue, int pPageIndex, int pPageSize)
        {
            // The default order decides the page boundaries, so changing it moves rows between
            // pages.
            return SelectDataWithSearchByPage(pSearchValue, "A.acmYear, A.acmNo, A.acmNo1 DESC", pPageIndex, pPageSize);
        }
        
        /// <summary>
        /// 依 SearchKey/SearchValue 回傳過濾 SQL語法
        /// </summary>
        /// <param name="pSearchValue">查詢欄位對應值的字典集合，若為 null 或 Count <= 0，則全部查詢</param>
        /// <returns>回傳過濾 SQL語法</returns>
        private static string GetSearchFilterSQL(Dictionary<string, string> pSearchValue)
        {
            string _strWHERE = "";
            string _strKey = "";

            // Keys that are missing, null or empty add no condition. Each added condition starts
            // with "AND".
            if (pSearchValue != null && pSearchValue.Count > 0)
            {                
                _strKey = "acmYear";
                if (pSearchValue.ContainsKey(_strKey) 
                    && !string.IsNullOrEmpty(pSearchValue[_strKey]))
                {
                    // A non-numeric value becomes "= NULL", which matches no row under ANSI_NULLS,
                    // instead of being dropped.
                    _strWHERE += "AND A.acmYear = " + ToSqlNumber(pSearchValue[_strKey]) + " " + System.Environment.NewLine;
                }
                else
                {
                    // "default_Year" applies only when "acmYear" is absent or empty, so at most
                    // one year condition is added.
                    _strKey = "default_Year";
                    if (pSearchValue.ContainsKey(_strKey) 
                        && !string.IsNullOrEmpty(pSearchValue[_strKey]))
                    {
                        _strWHERE += "AND A.acmYear = " + ToSqlNumber(pSearchValue[_strKey]) + " " + System.Environment.NewLine;
                    }
                }
                
                _strKey = "acmNo";
                if (pSearchValue.ContainsKey(_strKey) 
                    && !string.IsNullOrEmpty(pSearchValue[_strKey]))
                {
                    _strWHERE += "AND A.acmNo = " + ToSqlNumber(pSearchValue[_strKey]) + " " + System.Environment.NewLine;
                }
                
                _strKey = "acmNo1";
                if (pSearchValue.ContainsKey(_strKey) 
                    && !string.IsNullOrEmpty(pSearchValue[_strKey]))
                {
                    _strWHERE += "AND A.acmNo1 = " + ToSqlNumber(pSearchValue[_strKey]) + " " + System.Environment.NewLine;
                }
                
                _strKey = "acmNo2";
                if (pSearchValue.ContainsKey(_strKey) 
                    && !string.IsNullOrEmpty(pSearchValue[_strKey]))
                {
                    _strWHERE += "AND A.acmNo2 = " + ToSqlNumber(pSearchValue[_strKey]) + " " + System.Environment.NewLine;
                }
                
                _strKey = "acmMeetSTime";
                if (pSearchValue.ContainsKey(_strKey) 
                    && !string.IsNullOrEmpty(pSearchValue[_strKey]))
                {
                    // The meeting start and end times are matched as substrings of their text, not
                    // as a range.
                    _strWHERE += "AND A.acmMeetSTime LIKE '%" + ToSqlText(pSearchValue[_strKey]) + "%' " + System.Environment.NewLine;
                }
                
                _strKey = "acmMeetETime";
                if (pSearchValue.ContainsKey(_strKey) 
                    && !string.IsNullOrEmpty(pSearchValue[_strKey]))
                {
                    _strWHERE += "AND A.acmMeetETime LIKE '%" + ToSqlText(pSearchValue[_strKey]) + "%' " + System.Environment.NewLine;
                }
                
                _strKey = "acmMealDTimeS";
                if (pSearchValue.ContainsKey(_strKey) 
                    && !string.IsNullOrEmpty(pSearchValue[_strKey]))
                {
                    // Only the meal time has a range. Both bounds are inclusive (the end date takes
                    // in that whole day), and either one can be given alone.
                    _strWHERE += "AND A.acmMealDTime >= '" + WebDateFun.StrToDate(pSearchValue[_strKey], 0) + "' " + System.Environment.NewLine;
                }
                
                _strKey = "acmMealDTimeE";
                if (pSearchValue.ContainsKey(_strKey) 
                    && !string.IsNullOrEmpty(pSearchValue[_strKey]))
                {
                    _strWHERE += "AND A.acmMealDTime <= '" + WebDateFun.StrToDate(pSearchValue[_strKey], 0) + " 23:59:59.997' " + System.Environment.NewLine;
                }
                
                _strKey = "acmMealPlace";
                if (pSearchValue.ContainsKey(_strKey) 
                    && !string.IsNullOrEmpty(pSearchValue[_strKey]))
                {
                    _strWHERE += "AND A.acmMealPlace LIKE '%" + ToSqlText(pSearchValue[_strKey]) + "%' " + System.Environment.NewLine;
                }
                
                _strKey = "acmAtt1";
                if (pSearchValue.ContainsKey(_strKey) 
                    && !string.IsNullOrEmpty(pSearchValue[_strKey]))
                {
                    // A NULL attribute counts as '0', so searching for "0" also returns rows where
                    // acmAtt1 was never set. acmAtt2 to acmAtt4 follow the same rule.
                    _strWHERE += "AND ISNULL(A.acmAtt1, '0') = '" + ToSqlText(pSearchValue[_strKey]) + "' " + System.Environment.NewLine;
                }
                
                _strKey = "acmAtt2";
                if (pSearchValue.ContainsKey(_strKey) 
                    && !string.IsNullOrEmpty(pSearchValue[_strKey]))
                {
                    _strWHERE += "AND ISNULL(A.acmAtt2, '0') = '" + ToSqlText(pSearchValue[_strKey]) + "' " + System.Environment.NewLine;
                }
                
                _strKey = "acmAtt3";
                if (pSearchValue.ContainsKey(_strKey) 
                    && !string.IsNullOrEmpty(pSearchValue[_strKey]))
                {
                    _strWHERE += "AND ISNULL(A.acmAtt3, '0') = '" + ToSqlText(pSearchValue[_strKey]) + "' " + System.Environment.NewLine;
                }
                
                _strKey = "acmAtt4";
                if (pSearchValue.ContainsKey(_strKey) 
                    && !string.IsNullOrEmpty(pSearchValue[_strKey]))
                {
                    _strWHERE += "AND ISNULL(A.acmAtt4, '0') = '" + ToSqlText(pSearchValue[_strKey]) + "' " + System.Environment.NewLine;
                }
                
                _strKey = "acmAtt5";
                if (pSearchValue.ContainsKey(_strKey) 
                    && !string.IsNullOrEmpty(pSearchValue[_strKey]))
                {
                    // acmAtt5, unlike acmAtt1 to acmAtt4, uses a contains-match. A NULL value here
                    // never matches.
                    _strWHERE += "AND A.acmAtt5 LIKE '%" + ToSqlText(pSearchValue[_strKey]) + "%' " + System.Environment.NewLine;
                }

            }

            // This is appended after the data layer's own base condition, so it must keep the
            // leading "AND".
            return _strWHERE;            
        }

        /// <summary>
        /// 將字串值轉為可置於 SQL 字串常值內的內容
        /// </summary>
        /// <param name="pValue">字串值</param>
        /// <returns>單引號已跳脫的字串</returns>
        private static string ToSqlText(string pValue)
        {
            // Single quotes are doubled, so a'b becomes a''b. % and _ stay active as wildcards
            // inside LIKE.
            return pValue == null ? "" : pValue.Replace("'", "''");
        }

        /// <summary>
        /// 將字串值轉為 SQL 數值，非數值時回傳 NULL
        /// </summary>
        /// <param name="pValue">字串值</param>
        /// <returns>SQL 數值</returns>
        private static string ToSqlNumber(string pValue)
        {
            decimal _decValue;

            // Parsed with the invariant culture, so "1,000" becomes 1000 and "1.5" stays 1.5
            // whatever the thread culture is.
            if (decimal.TryParse(pValue, NumberStyles.Number, CultureInfo.InvariantCulture, out _decValue))
            {
                return _decValue.ToString(CultureInfo.InvariantCulture);
            }

            // Null or unparsable input gives the SQL literal NULL.
            return "NULL";
        }
        
        /// <summary>
        /// 依 DataTable 新增資料
        /// </summary>
        /// <param name="pDt">DataTable </param>
        /// <returns>異動的筆數</returns>
        public static int InsertData(DataTable pDt)
        {
            // If any row fails, the whole batch rolls back, because Complete is reached only after
            // the last row.
            using (TransactionScope _myTx = new TransactionScope())
            {
                int _intRet = 0;

                try
                {
                    // A null table returns 0 and commits an empty scope.
                    if (pDt != null)
                    {
                        foreach (DataRow _dr in pDt.Rows)
                        {
                            _intRet += DB.Act.DAT.SQL.actMeetingMeal.InsertData(pDr: _dr);
                        }
                    }

                    _myTx.Complete();
                }
                catch(Exception)
                {
                    throw;
                }

                return _intRet;
            }
        }

        /// <summary>
        /// 依 DataRow 新增資料
        /// </summary>
        /// <param name="pDr">DataRow </param>
        /// <returns>異動的筆數</returns>
        public static int InsertData(DataRow pDr)
        {
            using (TransactionScope _myTx = new TransactionScope())
            {
                int _intRet = 0;

                try
                {
                    if (pDr != null)
                    {
                        // A null row is skipped and the method returns 0.
                        _intRet += DB.Act.DAT.SQL.actMeetingMeal.InsertData(pDr: pDr);
                    }

                    _myTx.Complete();
                }
                catch(Exception)
                {
                    throw;
                }

                return _intRet;
            }
        }
        
        /// <summary>
        /// DELETE FROM actMeetingMeal WHERE 自訂條件
        /// 依 自訂條件 刪除資料
        /// </summary>
        /// <param name="pWHERE">自訂條件(不包含WHERE本身)</param>
        /// <param name="pParameters">SQL語法中變數資訊集合</param>
        /// <param name="pMoneyField">錢的欄位字串陣列</param>
        /// <returns>異動的筆數</returns>
        private static int DeleteAnyData(string pWHERE, Dictionary<string, object> pParameters, string[] pMoneyField)
        {
            // This joins any ambient scope, so the outermost scope decides the commit.
            using (TransactionScope _myTx = new TransactionScope())
            {
                int _intRet = 0;

                try
                {
                    _intRet = DB.Act.DAT.SQL.actMeetingMeal.DeleteData(pWHERE: pWHERE, pParameters: pParameters, pMoneyField: pMoneyField);

                    _myTx.Complete();
                }
                catch(Exception)
                {
                    throw;
                }

                return _intRet;
            }
        }

        /// <summary>
        /// DELETE FROM actMeetingMeal (ByPrimaryKey)
        /// 依主鍵刪除資料
        /// </summary>
        /// <param name="pacmYear">acmYear</param>
        /// <param name="pacmNo">acmNo</param>
        /// <param name="pacmNo1">acmNo1</param>
        /// <returns>異動的筆數</returns>
        public static int DeleteData(int pacmYear, int pacmNo, int pacmNo1)
        {
            using (TransactionScope _myTx = new TransactionScope())
            {
                int _intRet = 0;

                try
                {
                    // Deletes the single record matched by acmYear + acmNo + acmNo1.
                    _intRet = DB.Act.DAT.SQL.actMeetingMeal.DeleteData(pacmYear: pacmYear, pacmNo: pacmNo, pacmNo1: pacmNo1);

                    _myTx.Complete();
                }
                catch(Exception)
                {
                    throw;
                }

                return _intRet;
            }
        }

        /// <summary>
        /// DELETE FROM actMeetingMeal WHERE (acmYear, acmNo)
        /// 依文單年度、文單編號刪除資料
        /// </summary>
        /// <param name="pacmYear">acmYear</param>
        /// <param name="pacmNo">acmNo</param>
        /// <returns>異動的筆數</returns>
        public static int DeleteData(int pacmYear, int pacmNo)
        {
            using (TransactionScope _myTx = new TransactionScope())
            {
                int _intRet = 0;

                try
                {
                    // Deletes every acmNo1 entry under one acmYear + acmNo.
                    _intRet = DB.Act.DAT.SQL.actMeetingMeal.DeleteData(pacmYear: pacmYear, pacmNo: pacmNo);

                    _myTx.Complete();
                }
                catch(Exception)
                {
                    throw;
                }

                return _intRet;
            }
        }

        /// <summary>
        /// DELETE FROM actMeetingMeal WHERE (acmYear)
        /// 依年度刪除資料
        /// </summary>
        /// <param name="pacmYear">acmYear</param>
        /// <returns>異動的筆數</returns>
        public static int DeleteData(int pacmYear)
        {
            using (TransactionScope _myTx = new TransactionScope())
            {
                int _intRet = 0;

                try
                {
                    // Deletes the whole year in one statement.
                    _intRet = DB.Act.DAT.SQL.actMeetingMeal.DeleteData(pacmYear: pacmYear);

                    _myTx.Complete();
                }
                catch(Exception)
                {
                    throw;
                }

                return _intRet;
            }
        }
        
        /// <summary>
        /// UPDATE actMeetingMeal SET 自訂更新欄位 WHERE 自訂條件
        /// 依 自訂條件 更新資料
        /// </summary>
        /// <param name="pSET">SET 自訂更新欄位</param>
        /// <param name="pWHERE">自訂條件(不包含WHERE本身)</param>
        /// <param name="pParameters">SQL語法中變數資訊集合</param>
        /// <param name="pMoneyField">錢的欄位字串陣列</param>
        /// <returns>異動的筆數</returns>
        private static int UpdateAnyData(string pSET, string pWHERE, Dictionary<string, object> pParameters, string[] pMoneyField)
        {
            using (TransactionScope _myTx = new TransactionScope())
            {
                int _intRet = 0;

                try
                {
                    // The SET and WHERE text reach the data layer unchanged. Values are expected
                    // through pParameters.
                    _intRet = DB.Act.DAT.SQL.actMeetingMeal.UpdateData(pSET: pSET, pWHERE: pWHERE, pParameters: pParameters, pMoneyField: pMoneyField);

                    _myTx.Complete();
                }
                catch(Exception)
                {
                    throw;
                }

                return _intRet;
            }
        }

        /// <summary>
        /// 依 DataTable 更新資料
        /// </summary>
        /// <param name="pDt">DataTable </param>
        /// <returns>異動的筆數</returns>
        public static int UpdateData(DataTable pDt)
        {
            using (TransactionScope _myTx = new TransactionScope())
            {
                int _intRet = 0;

                try
                {
                    // The per-row updates are all-or-nothing. A null table returns 0.
                    if (pDt != null)
                    {
                        foreach (DataRow _dr in pDt.Rows)
                        {
                            // The counts are summed, so a row that matched nothing adds 0 without
                            // failing.
                            _intRet += DB.Act.DAT.SQL.actMeetingMeal.UpdateData(pDr: _dr);
                        }
                    }

                    _myTx.Complete();
                }
                catch(Exception)
                {
                    throw;
                }

                return _intRet;
            }
        }

        /// <summary>
        /// 依 DataRow 更新資料
        /// </summary>
        /// <param name="pDr">DataRow </param>
        /// <returns>異動的筆數</returns>
        public static int UpdateData(DataRow pDr)
        {
            using (TransactionScope _myTx = new TransactionScope())
            {
                int _intRet = 0;

                try
                {
                    if (pDr != null)
                    {
                        _intRet += DB.Act.DAT.SQL.actMeetingMeal.UpdateData(pDr: pDr);
                    }

                    // Complete follows the update, so an exception leaves the scope uncommitted
                    // and it rolls back on dispose.
                    _myTx.Complete();
                }
                catch(Exception)
                {
                    throw;
                }

                return _intRet;
            }
        }
        
    }
}
