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
    /// Business-layer entry points for actFee. Every query and write is handed on to
    /// DB.Act.DAT.SQL.actFee. Every write runs inside a TransactionScope, so a caller's ambient
    /// transaction is joined rather than replaced.
    /// </summary>
    public class actFee
    {
        /// <summary>
        /// SELECT 自訂欄位 FROM actFee WHERE 自訂條件 ORDER BY 自訂排序
        /// </summary>
        /// <param name="pSELECT">自訂欄位(不包含SELECT本身)</param>
        /// <param name="pWHERE">自訂條件(不包含WHERE本身)</param>
        /// <param name="pORDER">自訂排序(不包含ORDER BY本身)</param>
        /// <returns>資料集</returns>
        private static DataTable SelectAnyData(string pSELECT, string pWHERE, string pORDER)
        {
            // The WHERE fragment passed here is expected to begin with "AND", as every fragment
            // built in this class does, because the keyword WHERE itself is not part of it.
            return DB.Act.DAT.SQL.actFee.SelectData(pSELECT: pSELECT, pWHERE: pWHERE, pORDER: pORDER);
        }
        
        /// <summary>
        /// SELECT 自訂欄位 FROM actFee WHERE 自訂條件 ORDER BY 自訂排序
        ///  使用預設：
        ///  acmYear => A.acmYear
        ///  acpFeeNo => A.acpFeeNo
        /// </summary>
        /// <param name="pacmYear">acmYear</param>
        /// <param name="pacpFeeNo">acpFeeNo</param>
        /// <returns>資料集</returns>
        public static DataTable SelectData(int pacmYear, int pacpFeeNo)
        {
            return DB.Act.DAT.SQL.actFee.SelectData(pacmYear: pacmYear, pacpFeeNo: pacpFeeNo);
        }

        /// <summary>
        /// SELECT 自訂欄位 FROM actFee WHERE 自訂條件 ORDER BY 自訂排序
        ///  使用預設：
        ///  acmYear => A.acmYear
        /// </summary>
        /// <param name="pacmYear">acmYear</param>
        /// <returns>資料集</returns>
        public static DataTable SelectData(int pacmYear)
        {
            return DB.Act.DAT.SQL.actFee.SelectData(pacmYear: pacmYear);
        }

        /// <summary>
        /// SELECT 自訂欄位 FROM actFee WHERE 自訂條件 ORDER BY 自訂排序
        /// </summary>
        /// <returns>資料集</returns>
        public static DataTable SelectData()
        {
            return DB.Act.DAT.SQL.actFee.SelectData();
        }

        /// <summary>
        /// 回傳空的DataTable
        /// </summary>
        /// <returns>空的DataTable</returns>
        public static DataTable SelectEmptyData()
        {
            // "AND 1=2" is never true, so the query returns no rows but still carries the column
            // schema of the default SELECT list. Callers use this as a blank template.
            return SelectAnyData(pSELECT: null, pWHERE: "AND 1=2", pORDER: null);
        }

        /// <summary>
        /// 回傳空的DataTable，且所有欄位都是string型態
        /// </summary>
        /// <returns>空的DataTable，且所有欄位都是string型態</returns>
        public static DataTable SelectEmptyDataByStringType()
        {
            // The column types can only be changed because the table holds no rows.
            // DataColumn.DataType throws once a column contains data.
            DataTable _rtnDataTableFormat = SelectEmptyData();

            foreach (DataColumn _column in _rtnDataTableFormat.Columns)
            {
                // After this every column accepts raw text, for example user input, before it is
                // converted back to the real types.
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
            // Paging syntax depends on the server. A major version of 8 takes the temp-table path,
            // and every other value takes the ROW_NUMBER() path.
            int _intSQLVersion = DataBaseExt.GetSqlServerVersion();

            // Only exactly 8 is routed to the temp-table form. Any other number, including a lower
            // one, goes to ROW_NUMBER().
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
            return DB.Act.DAT.SQL.actFee.SelectPageDataByTempTable(pSELECT, pWHERE, pORDER, pPageIndex, pPageSize);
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
            return DB.Act.DAT.SQL.actFee.SelectPageDataByRowNumber(pSELECT, pWHERE, pORDER, pPageIndex, pPageSize);
        }

        /// <summary>
        /// SELECT 自訂欄位 FROM actFee WHERE 查詢欄位 ORDER BY 自訂排序
        ///  使用預設：
        ///  SELECT A.acmYear, A.acpFeeNo, A.acmNo, A.acpPayYear, A.acpPayNo
        ///          , A.acpPayNoPrv, A.CaseNo, A.formtype, A.Applydate, A.sPersonalNo
        ///          , A.empName, A.empDepCode, A.empDepName, A.sGrade, A.applyextension
        ///          , A.Payway, A.sReason, A.totamount, A.fdate
        ///  WHERE 
        ///  acmYear = pSearchValue["acmYear"]
        ///  acpFeeNo = pSearchValue["acpFeeNo"]
        ///  acmNo = pSearchValue["acmNo"]
        ///  acpPayYear = pSearchValue["acpPayYear"]
        ///  acpPayNo = pSearchValue["acpPayNo"]
        ///  acpPayNoPrv = pSearchValue["acpPayNoPrv"]
        ///  CaseNo = pSearchValue["CaseNo"]
        ///  formtype = pSearchValue["formtype"]
        ///  ApplydateS = pSearchValue["ApplydateS"]
        ///  ApplydateE = pSearchValue["ApplydateE"]
        ///  sPersonalNo = pSearchValue["sPersonalNo"]
        ///  empName = pSearchValue["empName"]
        ///  empDepCode = pSearchValue["empDepCode"]
        ///  empDepName = pSearchValue["empDepName"]
        ///  sGrade = pSearchValue["sGrade"]
        ///  applyextension = pSearchValue["applyextension"]
        ///  Payway = pSearchValue["Payway"]
        ///  sReason = pSearchValue["sReason"]
        ///  totamount = pSearchValue["totamount"]
        ///  fdateS = pSearchValue["fdateS"]
        ///  fdateE = pSearchValue["fdateE"]
        /// </summary>
        /// <param name="pSearchValue">查詢欄位對應值的字典集合，若為 null 或 Count <= 0，則全部查詢</param>
        /// <param name="pORDER">自訂排序(不包含ORDER BY本身)</param>
        /// <returns>資料集</returns>
        public static DataTable SelectDataWithSearch(Dictionary<string, string> pSearchValue, string pORDER)
        {
            // A null or empty search dictionary yields an empty filter, so every row is returned.
            return SelectAnyData(pSELECT: null, pWHERE: actFee.GetSearchFilterSQL(pSearchValue), pORDER: pORDER);
        }

        /// <summary>
        /// SELECT 自訂欄位 FROM actFee WHERE 查詢欄位 ORDER BY 自訂排序
        ///  使用預設：
        ///  SELECT A.acmYear, A.acpFeeNo, A.acmNo, A.acpPayYear, A.acpPayNo
        ///          , A.acpPayNoPrv, A.CaseNo, A.formtype, A.Applydate, A.sPersonalNo
        ///          , A.empName, A.empDepCode, A.empDepName, A.sGrade, A.applyextension
        ///          , A.Payway, A.sReason, A.totamount, A.fdate
        ///  WHERE 
        ///  acmYear = pSearchValue["acmYear"]
        ///  acpFeeNo = pSearchValue["acpFeeNo"]
        ///  acmNo = pSearchValue["acmNo"]
        ///  acpPayYear = pSearchValue["acpPayYear"]
        ///  acpPayNo = pSearchValue["acpPayNo"]
        ///  acpPayNoPrv = pSearchValue["acpPayNoPrv"]
        ///  CaseNo = pSearchValue["CaseNo"]
        ///  formtype = pSearchValue["formtype"]
        ///  ApplydateS = pSearchValue["ApplydateS"]
        ///  ApplydateE = pSearchValue["ApplydateE"]
        ///  sPersonalNo = pSearchValue["sPersonalNo"]
        ///  empName = pSearchValue["empName"]
        ///  empDepCode = pSearchValue["empDepCode"]
        ///  empDepName = pSearchValue["empDepName"]
        ///  sGrade = pSearchValue["sGrade"]
        ///  applyextension = pSearchValue["applyextension"]
        ///  Payway = pSearchValue["Payway"]
        ///  sReason = pSearchValue["sReason"]
        ///  totamount = pSearchValue["totamount"]
        ///  fdateS = pSearchValue["fdateS"]
        ///  fdateE = pSearchValue["fdateE"]
        ///  ORDER BY A.acmYear, A.acpFeeNo DESC
        /// </summary>
        /// <param name="pSearchValue">查詢欄位對應值的字典集合，若為 null 或 Count <= 0，則全部查詢</param>
        /// <returns>資料集</returns>
        public static DataTable SelectDataWithSearch(Dictionary<string, string> pSearchValue)
        {
            // The default order is acmYear ascending, then acpFeeNo descending. DESC applies only
            // to acpFeeNo.
            return SelectDataWithSearch(pSearchValue, "A.acmYear, A.acpFeeNo DESC");
        }

        /// <summary>
        /// SELECT 自訂欄位 FROM actFee WHERE 查詢欄位 ORDER BY 自訂排序
        ///  使用預設：
        ///  SELECT A.acmYear, A.acpFeeNo, A.acmNo, A.acpPayYear, A.acpPayNo
        ///          , A.acpPayNoPrv, A.CaseNo, A.formtype, A.Applydate, A.sPersonalNo
        ///          , A.empName, A.empDepCode, A.empDepName, A.sGrade, A.applyextension
        ///          , A.Payway, A.sReason, A.totamount, A.fdate
        ///  WHERE 
        ///  acmYear = pSearchValue["acmYear"]
        ///  acpFeeNo = pSearchValue["acpFeeNo"]
        ///  acmNo = pSearchValue["acmNo"]
        ///  acpPayYear = pSearchValue["acpPayYear"]
        ///  acpPayNo = pSearchValue["acpPayNo"]
        ///  acpPayNoPrv = pSearchValue["acpPayNoPrv"]
        ///  CaseNo = pSearchValue["CaseNo"]
        ///  formtype = pSearchValue["formtype"]
        ///  ApplydateS = pSearchValue["ApplydateS"]
        ///  ApplydateE = pSearchValue["ApplydateE"]
        ///  sPersonalNo = pSearchValue["sPersonalNo"]
        ///  empName = pSearchValue["empName"]
        ///  empDepCode = pSearchValue["empDepCode"]
        ///  empDepName = pSearchValue["empDepName"]
        ///  sGrade = pSearchValue["sGrade"]
        ///  applyextension = pSearchValue["applyextension"]
        ///  Payway = pSearchValue["Payway"]
        ///  sReason = pSearchValue["sReason"]
        ///  totamount = pSearchValue["totamount"]
        ///  fdateS = pSearchValue["fdateS"]
        ///  fdateE = pSearchValue["fdateE"]
        ///  ORDER BY 自訂排序
        /// </summary>
        /// <param name="pSearchValue">查詢欄位對應值的字典集合，若為 null 或 Count <= 0，則全部查詢</param>
        /// <param name="pORDER">自訂排序(不包含ORDER BY本身)</param>
        /// <param name="pPageIndex">查詢頁數</param>
        /// <param name="pPageSize">查詢頁數筆數</param>
        /// <returns>資料集</returns>
        public static DataTable SelectDataWithSearchByPage(Dictionary<string, string> pSearchValue, string pORDER, int pPageIndex, int pPageSize)
        {
            // The filter is built once here and handed unchanged to whichever paging method the
            // server version selects.
            return actFee.SelectPageDataByAuto(pSELECT: null, pWHERE: actFee.GetSearchFilterSQL(pSearchValue), pORDER: pORDER, pPageIndex: pPageIndex, pPageSize: pPageSize);
        }

        /// <summary>
        /// SELECT 自訂欄位 FROM actFee WHERE 查詢欄位 ORDER BY 自訂排序
        ///  使用預設：
        ///  SELECT A.acmYear, A.acpFeeNo, A.acmNo, A.acpPayYear, A.acpPayNo
        ///          , A.acpPayNoPrv, A.CaseNo, A.formtype, A.Applydate, A.sPersonalNo
        ///          , A.empName, A.empDepCode, A.empDepName, A.sGrade, A.applyextension
        ///          , A.Payway, A.sReason, A.totamount, A.fdate
        ///  WHERE 
        ///  acmYear = pSearchValue["acmYear"]
        ///  acpFeeNo = pSearchValue["acpFeeNo"]
        ///  acmNo = pSearchValue["acmNo"]
        ///  acpPayYear = pSearchValue["acpPayYear"]
        ///  acpPayNo = pSearchValue["acpPayNo"]
        ///  acpPayNoPrv = pSearchValue["acpPayNoPrv"]
        ///  CaseNo = pSearchValue["CaseNo"]
        ///  formtype = pSearchValue["formtype"]
        ///  ApplydateS = pSearchValue["ApplydateS"]
        ///  ApplydateE = pSearchValue["ApplydateE"]
        ///  sPersonalNo = pSearchValue["sPersonalNo"]
        ///  empName = pSearchValue["empName"]
        ///  empDepCode = pSearchValue["empDepCode"]
        ///  empDepName = pSearchValue["empDepName"]
        ///  sGrade = pSearchValue["sGrade"]
        ///  applyextension = pSearchValue["applyextension"]
        ///  Payway = pSearchValue["Payway"]
        ///  sReason = pSearchValue["sReason"]
        ///  totamount = pSearchValue["totamount"]
        ///  fdateS = pSearchValue["fdateS"]
        ///  fdateE = pSearchValue["fdateE"]
        ///  ORDER BY A.acmYear, A.acpFeeNo DESC
        /// </summary>
        /// <param name="pSearchValue">查詢欄位對應值的字典集合，若為 null 或 Count <= 0，則全部查詢</param>
        /// <param name="pPageIndex">查詢頁數</param>
        /// <param name="pPageSize">查詢頁數筆數</param>
        /// <returns>資料集</returns>
        public static DataTable SelectDataWithSearchByPage(Dictionary<string, string> pSearchValue, int pPageIndex, int pPageSize)
        {
            // Same default ordering as the non-paged search. Paging needs a stable order, so
            // changing it changes which rows fall on each page.
            return SelectDataWithSearchByPage(pSearchValue, "A.acmYear, A.acpFeeNo DESC", pPageIndex, pPageSize);
        }
        
        /// <summary>
        /// 依 SearchKey/SearchValue 回傳過濾 SQL語法
        /// </summary>
        /// <param name="pSearchValue">查詢欄位對應值的字典集合，若為 null 或 Count <= 0，則全部查詢</param>
        /// <returns>回傳過濾 SQL語法</returns>
        private static string GetSearchFilterSQL(Dictionary<string, string> pSearchValue)
        {
            // An empty result means no filter at all. Each condition that is added starts with
            // "AND" and ends with a newline, so conditions can be concatenated in any number.
            string _strWHERE = "";
            string _strKey = "";

            // A null dictionary or one with no entries returns "". A key that is present but has a
            // null or empty value is also skipped, so it never narrows the search.
            if (pSearchValue != null && pSearchValue.Count > 0)
            {                
                // "acmYear" takes priority over "default_Year".
                _strKey = "acmYear";
                if (pSearchValue.ContainsKey(_strKey) 
                    && !string.IsNullOrEmpty(pSearchValue[_strKey]))
                {
                    // Numeric keys go through ToSqlNumber. A value that is not a number produces
                    // "= NULL", which matches no row when ANSI_NULLS is on, instead of being
                    // ignored.
                    _strWHERE += "AND A.acmYear = " + ToSqlNumber(pSearchValue[_strKey]) + " " + System.Environment.NewLine;
                }
                else
                {
                    // "default_Year" is used only when "acmYear" is absent or empty, so the two
                    // never add two year conditions at once.
                    _strKey = "default_Year";
                    if (pSearchValue.ContainsKey(_strKey) 
                        && !string.IsNullOrEmpty(pSearchValue[_strKey]))
                    {
                        _strWHERE += "AND A.acmYear = " + ToSqlNumber(pSearchValue[_strKey]) + " " + System.Environment.NewLine;
                    }
                }
                
                _strKey = "acpFeeNo";
                if (pSearchValue.ContainsKey(_strKey) 
                    && !string.IsNullOrEmpty(pSearchValue[_strKey]))
                {
                    // An exact match. Example: "12" gives "AND A.acpFeeNo = 12".
                    _strWHERE += "AND A.acpFeeNo = " + ToSqlNumber(pSearchValue[_strKey]) + " " + System.Environment.NewLine;
                }
                
                _strKey = "acmNo";
                if (pSearchValue.ContainsKey(_strKey) 
                    && !string.IsNullOrEmpty(pSearchValue[_strKey]))
                {
                    _strWHERE += "AND A.acmNo = " + ToSqlNumber(pSearchValue[_strKey]) + " " + System.Environment.NewLine;
                }
                
                _strKey = "acpPayYear";
                if (pSearchValue.ContainsKey(_strKey) 
                    && !string.IsNullOrEmpty(pSearchValue[_strKey]))
                {
                    _strWHERE += "AND A.acpPayYear = " + ToSqlNumber(pSearchValue[_strKey]) + " " + System.Environment.NewLine;
                }
                
                _strKey = "acpPayNo";
                if (pSearchValue.ContainsKey(_strKey) 
                    && !string.IsNullOrEmpty(pSearchValue[_strKey]))
                {
                    _strWHERE += "AND A.acpPayNo = " + ToSqlNumber(pSearchValue[_strKey]) + " " + System.Environment.NewLine;
                }
                
                _strKey = "acpPayNoPrv";
                if (pSearchValue.ContainsKey(_strKey) 
                    && !string.IsNullOrEmpty(pSearchValue[_strKey]))
                {
                    _strWHERE += "AND A.acpPayNoPrv = " + ToSqlNumber(pSearchValue[_strKey]) + " " + System.Environment.NewLine;
                }
                
                _strKey = "CaseNo";
                if (pSearchValue.ContainsKey(_strKey) 
                    && !string.IsNullOrEmpty(pSearchValue[_strKey]))
                {
                    // A substring match. The value is wrapped in % on both sides, so "12" matches
                    // "A12B". Any % or _ typed by the user also acts as a LIKE wildcard, because
                    // ToSqlText only doubles single quotes.
                    _strWHERE += "AND A.CaseNo LIKE '%" + ToSqlText(pSearchValue[_strKey]) + "%' " + System.Environment.NewLine;
                }
                
                _strKey = "formtype";
                if (pSearchValue.ContainsKey(_strKey) 
                    && !string.IsNullOrEmpty(pSearchValue[_strKey]))
                {
                    // A NULL formtype is compared as '0', so searching for "0" also finds rows
                    // where formtype was never set.
                    _strWHERE += "AND ISNULL(A.formtype, '0') = '" + ToSqlText(pSearchValue[_strKey]) + "' " + System.Environment.NewLine;
                }
                
                _strKey = "ApplydateS";
                if (pSearchValue.ContainsKey(_strKey) 
                    && !string.IsNullOrEmpty(pSearchValue[_strKey]))
                {
                    // The date string is converted by WebDateFun.StrToDate and placed between
                    // single quotes. The bound is inclusive.
                    _strWHERE += "AND A.Applydate >= '" + WebDateFun.StrToDate(pSearchValue[_strKey], 0) + "' " + System.Environment.NewLine;
                }
                
                _strKey = "ApplydateE";
                if (pSearchValue.ContainsKey(_strKey) 
                    && !string.IsNullOrEmpty(pSearchValue[_strKey]))
                {
                    // The upper bound is also inclusive. ApplydateS and ApplydateE are
                    // independent, so either one alone gives an open-ended range.
                    _strWHERE += "AND A.Applydate <= '" + WebDateFun.StrToDate(pSearchValue[_strKey], 0) + "' " + System.Environment.NewLine;
                }
                
                _strKey = "sPersonalNo";
                if (pSearchValue.ContainsKey(_strKey) 
                    && !string.IsNullOrEmpty(pSearchValue[_strKey]))
                {
                    // Like the other text keys, this is a contains-match rather than an equality
                    // match.
                    _strWHERE += "AND A.sPersonalNo LIKE '%" + ToSqlText(pSearchValue[_strKey]) + "%' " + System.Environment.NewLine;
                }
                
                _strKey = "empName";
                if (pSearchValue.ContainsKey(_strKey) 
                    && !string.IsNullOrEmpty(pSearchValue[_strKey]))
                {
                    _strWHERE += "AND A.empName LIKE '%" + ToSqlText(pSearchValue[_strKey]) + "%' " + System.Environment.NewLine;
                }
                
                _strKey = "empDepCode";
                if (pSearchValue.ContainsKey(_strKey) 
                    && !string.IsNullOrEmpty(pSearchValue[_strKey]))
                {
                    _strWHERE += "AND A.empDepCode LIKE '%" + ToSqlText(pSearchValue[_strKey]) + "%' " + System.Environment.NewLine;
                }
                
                _strKey = "empDepName";
                if (pSearchValue.ContainsKey(_strKey) 
                    && !string.IsNullOrEmpty(pSearchValue[_strKey]))
                {
                    _strWHERE += "AND A.empDepName LIKE '%" + ToSqlText(pSearchValue[_strKey]) + "%' " + System.Environment.NewLine;
                }
                
                _strKey = "sGrade";
                if (pSearchValue.ContainsKey(_strKey) 
                    && !string.IsNullOrEmpty(pSearchValue[_strKey]))
                {
                    _strWHERE += "AND A.sGrade LIKE '%" + ToSqlText(pSearchValue[_strKey]) + "%' " + System.Environment.NewLine;
                }
                
                _strKey = "applyextension";
                if (pSearchValue.ContainsKey(_strKey) 
                    && !string.IsNullOrEmpty(pSearchValue[_strKey]))
                {
                    _strWHERE += "AND A.applyextension LIKE '%" + ToSqlText(pSearchValue[_strKey]) + "%' " + System.Environment.NewLine;
                }
                
                _strKey = "Payway";
                if (pSearchValue.ContainsKey(_strKey) 
                    && !string.IsNullOrEmpty(pSearchValue[_strKey]))
                {
                    _strWHERE += "AND A.Payway LIKE '%" + ToSqlText(pSearchValue[_strKey]) + "%' " + System.Environment.NewLine;
                }
                
                _strKey = "sReason";
                if (pSearchValue.ContainsKey(_strKey) 
                    && !string.IsNullOrEmpty(pSearchValue[_strKey]))
                {
                    _strWHERE += "AND A.sReason LIKE '%" + ToSqlText(pSearchValue[_strKey]) + "%' " + System.Environment.NewLine;
                }
                
                _strKey = "totamount";
                if (pSearchValue.ContainsKey(_strKey) 
                    && !string.IsNullOrEmpty(pSearchValue[_strKey]))
                {
                    // totamount is matched with LIKE against text, so "50" also matches 150 or
                    // 500.
                    _strWHERE += "AND A.totamount LIKE '%" + ToSqlText(pSearchValue[_strKey]) + "%' " + System.Environment.NewLine;
                }
                
                _strKey = "fdateS";
                if (pSearchValue.ContainsKey(_strKey) 
                    && !string.IsNullOrEmpty(pSearchValue[_strKey]))
                {
                    // fdateS and fdateE follow the same inclusive, independent-bound rule as
                    // ApplydateS and ApplydateE.
                    _strWHERE += "AND A.fdate >= '" + WebDateFun.StrToDate(pSearchValue[_strKey], 0) + "' " + System.Environment.NewLine;
                }
                
                _strKey = "fdateE";
                if (pSearchValue.ContainsKey(_strKey) 
                    && !string.IsNullOrEmpty(pSearchValue[_strKey]))
                {
                    _strWHERE += "AND A.fdate <= '" + WebDateFun.StrToDate(pSearchValue[_strKey], 0) + "' " + System.Environment.NewLine;
                }
                
            }

            // The result is appended directly after the base condition by the data layer, so it
            // must keep the leading "AND" form.
            return _strWHERE;            
        }

        /// <summary>
        /// 將字串值轉為可置於 SQL 字串常值內的內容
        /// </summary>
        /// <param name="pValue">字串值</param>
        /// <returns>單引號已跳脫的字串</returns>
        private static string ToSqlText(string pValue)
        {
            // Doubling single quotes keeps the value inside its string literal. Example: O'Neil
            // becomes O''Neil. Null becomes an empty string.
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

            // NumberStyles.Number accepts a sign, surrounding whitespace, a decimal point and
            // thousands separators. With the invariant culture, " 1,234.5 " parses to 1234.5.
            if (decimal.TryParse(pValue, NumberStyles.Number, CultureInfo.InvariantCulture, out _decValue))
            {
                // The output is written with the invariant culture, so the decimal separator is
                // always "." regardless of the server's locale. Example: "007" becomes "7".
                return _decValue.ToString(CultureInfo.InvariantCulture);
            }

            // Null, empty or non-numeric input, for example "12a", returns the literal NULL.
            return "NULL";
        }
        
        /// <summary>
        /// 依 DataTable 新增資料
        /// </summary>
        /// <param name="pDt">DataTable </param>
        /// <returns>異動的筆數</returns>
        public static int InsertData(DataTable pDt)
        {
            // All rows are inserted in one scope. If any row fails, Complete is never reached, and
            // every insert from this call is rolled back when the scope is disposed.
            using (TransactionScope _myTx = new TransactionScope())
            {
                int _intRet = 0;

                try
                {
                    // A null table inserts nothing, returns 0 and still completes the scope.
                    if (pDt != null)
                    {
                        foreach (DataRow _dr in pDt.Rows)
                        {
                            // The return value is the sum of the counts reported by the data layer
                            // for each row.
                            _intRet += DB.Act.DAT.SQL.actFee.InsertData(pDr: _dr);
                        }
                    }

                    // Complete must stay after the loop. Moving it earlier would commit a partial
                    // batch.
                    _myTx.Complete();
                }
                catch(Exception)
                {
                    // The exception is rethrown without being wrapped, so the scope disposes
                    // uncommitted and the caller sees the original error.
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
                    // A null row is a no-op that returns 0.
                    if (pDr != null)
                    {
                        _intRet += DB.Act.DAT.SQL.actFee.InsertData(pDr: pDr);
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
        /// DELETE FROM actFee WHERE 自訂條件
        /// 依 自訂條件 刪除資料
        /// </summary>
        /// <param name="pWHERE">自訂條件(不包含WHERE本身)</param>
        /// <param name="pParameters">SQL語法中變數資訊集合</param>
        /// <param name="pMoneyField">錢的欄位字串陣列</param>
        /// <returns>異動的筆數</returns>
        private static int DeleteAnyData(string pWHERE, Dictionary<string, object> pParameters, string[] pMoneyField)
        {
            // Callers of this method already hold their own scope. This inner scope joins theirs,
            // so nothing commits until the outermost scope completes.
            using (TransactionScope _myTx = new TransactionScope())
            {
                int _intRet = 0;

                try
                {
                    // Unlike the search filters, the condition here uses named parameters from
                    // pParameters rather than inlined values.
                    _intRet = DB.Act.DAT.SQL.actFee.DeleteData(pWHERE: pWHERE, pParameters: pParameters, pMoneyField: pMoneyField);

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
        /// DELETE FROM actFee (ByPrimaryKey)
        /// 依主鍵刪除資料
        /// </summary>
        /// <param name="pacmYear">acmYear</param>
        /// <param name="pacpFeeNo">acpFeeNo</param>
        /// <returns>異動的筆數</returns>
        public static int DeleteData(int pacmYear, int pacpFeeNo)
        {
            using (TransactionScope _myTx = new TransactionScope())
            {
                int _intRet = 0;

                try
                {
                    // Deletes the single record identified by the composite key acmYear +
                    // acpFeeNo.
                    _intRet = DB.Act.DAT.SQL.actFee.DeleteData(pacmYear: pacmYear, pacpFeeNo: pacpFeeNo);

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
        /// DELETE FROM actFee WHERE (acmYear)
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
                    // Removes every actFee row of the given year in one statement, inside one
                    // transaction.
                    _intRet = DB.Act.DAT.SQL.actFee.DeleteData(pacmYear: pacmYear);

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
        /// UPDATE actFee SET 自訂更新欄位 WHERE 自訂條件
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
                    // The SET and WHERE text reach the data layer as given. Values are expected to
                    // arrive through pParameters.
                    _intRet = DB.Act.DAT.SQL.actFee.UpdateData(pSET: pSET, pWHERE: pWHERE, pParameters: pParameters, pMoneyField: pMoneyField);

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
            // The per-row updates are all-or-nothing, following the same rules as
            // InsertData(DataTable).
            using (TransactionScope _myTx = new TransactionScope())
            {
                int _intRet = 0;

                try
                {
                    if (pDt != null)
                    {
                        foreach (DataRow _dr in pDt.Rows)
                        {
                            // Each row's count is added, so a row that matched nothing contributes
                            // 0 without raising an error.
                            _intRet += DB.Act.DAT.SQL.actFee.UpdateData(pDr: _dr);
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
                        _intRet += DB.Act.DAT.SQL.actFee.UpdateData(pDr: pDr);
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
        /// SELECT 自訂欄位 FROM actFee WHERE 依ACT年度序號查詢
        /// 依對應資料欄位 acmYear(會計年度)=pacmYear 
        ///  對應資料欄位 acmNo(會計編號)=pacmNo查詢所有資料
        /// </summary>
        /// <param name="pacmYear">會計年度</param>
        /// <param name="pacmNo">會計編號</param>
        /// <returns>資料集</returns>
        public static DataTable SelectExtDataByActKey(int pacmYear, int pacmNo)
        {
            // The year and number are ints, so only digits and an optional sign are concatenated
            // into the SQL text. These conditions use unqualified column names, unlike the "A."
            // prefixed ones in the search filter.
            return SelectExtAnyData(pSELECT: null, pWHERE: "" 
                                                     + " AND acmYear=" + pacmYear + System.Environment.NewLine 
                                                     + " AND acmNo=" + pacmNo + System.Environment.NewLine, pORDER: null);
        }

        /// <summary>
        /// SELECT 自訂欄位 FROM actFee WHERE 自訂條件 ORDER BY 自訂排序
        /// </summary>
        /// <param name="pSELECT">自訂欄位(不包含SELECT本身)</param>
        /// <param name="pWHERE">自訂條件(不包含WHERE本身)</param>
        /// <param name="pORDER">自訂排序(不包含ORDER BY本身)</param>
        /// <returns>資料集</returns>
        private static DataTable SelectExtAnyData(string pSELECT, string pWHERE, string pORDER)
        {
            // The Ext variants read through SelectExtData in the data layer and take the same
            // fragment conventions: no SELECT, WHERE or ORDER BY keywords, and a WHERE text
            // starting with "AND".
            return DB.Act.DAT.SQL.actFee.SelectExtData(pSELECT: pSELECT, pWHERE: pWHERE, pORDER: pORDER);
        }
        
        /// <summary>
        /// SELECT 自訂欄位 FROM actFee WHERE 自訂條件 ORDER BY 自訂排序
        ///  使用預設：
        ///  acmYear => A.acmYear
        ///  acpFeeNo => A.acpFeeNo
        /// </summary>
        /// <param name="pacmYear">acmYear</param>
        /// <param name="pacpFeeNo">acpFeeNo</param>
        /// <returns>資料集</returns>
        public static DataTable SelectExtData(int pacmYear, int pacpFeeNo)
        {
            return DB.Act.DAT.SQL.actFee.SelectExtData(pacmYear: pacmYear, pacpFeeNo: pacpFeeNo);
        }

        /// <summary>
        /// SELECT 自訂欄位 FROM actFee WHERE 自訂條件 ORDER BY 自訂排序
        ///  使用預設：
        ///  acmYear => A.acmYear
        /// </summary>
        /// <param name="pacmYear">acmYear</param>
        /// <returns>資料集</returns>
        public static DataTable SelectExtData(int pacmYear)
        {
            return DB.Act.DAT.SQL.actFee.SelectExtData(pacmYear: pacmYear);
        }

        /// <summary>
        /// SELECT 自訂欄位 FROM actFee WHERE 自訂條件 ORDER BY 自訂排序
        /// </summary>
        /// <returns>資料集</returns>
        public static DataTable SelectExtData()
        {
            return DB.Act.DAT.SQL.actFee.SelectExtData();
        }

        /// <summary>
        /// 回傳空的DataTable
        /// </summary>
        /// <returns>空的DataTable</returns>
        public static DataTable SelectExtEmptyData()
        {
            // As with SelectEmptyData, this returns the schema only, here the schema of the Ext
            // query.
            return SelectExtAnyData(pSELECT: null, pWHERE: "AND 1=2", pORDER: null);
        }

        /// <summary>
        /// 回傳空的DataTable，且所有欄位都是string型態
        /// </summary>
        /// <returns>空的DataTable，且所有欄位都是string型態</returns>
        public static DataTable SelectExtEmptyDataByStringType()
        {
            // Retyping is allowed only because the table is empty.
            DataTable _rtnDataTableFormat = SelectExtEmptyData();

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
        public static DataTable SelectExtPageDataByAuto(string pSELECT, string pWHERE, string pORDER, int pPageIndex, int pPageSize)
        {
            // The version rule is the same as SelectPageDataByAuto: 8 uses the temp table,
            // anything else uses ROW_NUMBER().
            int _intSQLVersion = DataBaseExt.GetSqlServerVersion();

            if (_intSQLVersion == 8)
            {
                return SelectExtPageDataByTempTable(pSELECT, pWHERE, pORDER, pPageIndex, pPageSize);
            }
            else
            {
                return SelectExtPageDataByRowNumber(pSELECT, pWHERE, pORDER, pPageIndex, pPageSize);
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
        public static DataTable SelectExtPageDataByTempTable(string pSELECT, string pWHERE, string pORDER, int pPageIndex, int pPageSize)
        {
            return DB.Act.DAT.SQL.actFee.SelectExtPageDataByTempTable(pSELECT, pWHERE, pORDER, pPageIndex, pPageSize);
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
        public static DataTable SelectExtPageDataByRowNumber(string pSELECT, string pWHERE, string pORDER, int pPageIndex, int pPageSize)
        {
            return DB.Act.DAT.SQL.actFee.SelectExtPageDataByRowNumber(pSELECT, pWHERE, pORDER, pPageIndex, pPageSize);
        }

        /// <summary>
        /// SELECT 自訂欄位 FROM actFee WHERE 查詢欄位 ORDER BY 自訂排序
        ///  使用預設：
        ///  SELECT A.acmYear, A.acpFeeNo, A.acmNo, A.acpPayYear, A.acpPayNo
        ///          , A.acpPayNoPrv, A.CaseNo, A.formtype, A.Applydate, A.sPersonalNo
        ///          , A.empName, A.empDepCode, A.empDepName, A.sGrade, A.applyextension
        ///          , A.Payway, A.sReason, A.totamount, A.fdate
        ///  WHERE 
        ///  acmYear = pSearchValue["acmYear"]
        ///  acpFeeNo = pSearchValue["acpFeeNo"]
        ///  acmNo = pSearchValue["acmNo"]
        ///  acpPayYear = pSearchValue["acpPayYear"]
        ///  acpPayNo = pSearchValue["acpPayNo"]
        ///  acpPayNoPrv = pSearchValue["acpPayNoPrv"]
        ///  CaseNo = pSearchValue["CaseNo"]
        ///  formtype = pSearchValue["formtype"]
        ///  ApplydateS = pSearchValue["ApplydateS"]
        ///  ApplydateE = pSearchValue["ApplydateE"]
        ///  sPersonalNo = pSearchValue["sPersonalNo"]
        ///  empName = pSearchValue["empName"]
        ///  empDepCode = pSearchValue["empDepCode"]
        ///  empDepName = pSearchValue["empDepName"]
        ///  sGrade = pSearchValue["sGrade"]
        ///  applyextension = pSearchValue["applyextension"]
        ///  Payway = pSearchValue["Payway"]
        ///  sReason = pSearchValue["sReason"]
        ///  totamount = pSearchValue["totamount"]
        ///  fdateS = pSearchValue["fdateS"]
        ///  fdateE = pSearchValue["fdateE"]
        /// </summary>
        /// <param name="pSearchValue">查詢欄位對應值的字典集合，若為 null 或 Count <= 0，則全部查詢</param>
        /// <param name="pORDER">自訂排序(不包含ORDER BY本身)</param>
        /// <returns>資料集</returns>
        public static DataTable SelectExtDataWithSearch(Dictionary<string, string> pSearchValue, string pORDER)
        {
            // The same filter builder as the plain search, so the Ext query must expose the
            // filtered columns under alias A.
            return SelectExtAnyData(pSELECT: null, pWHERE: actFee.GetSearchFilterSQL(pSearchValue), pORDER: pORDER);
        }

        /// <summary>
        /// SELECT 自訂欄位 FROM actFee WHERE 查詢欄位 ORDER BY 自訂排序
        ///  使用預設：
        ///  SELECT A.acmYear, A.acpFeeNo, A.acmNo, A.acpPayYear, A.acpPayNo
        ///          , A.acpPayNoPrv, A.CaseNo, A.formtype, A.Applydate, A.sPersonalNo
        ///          , A.empName, A.empDepCode, A.empDepName, A.sGrade, A.applyextension
        ///          , A.Payway, A.sReason, A.totamount, A.fdate
        ///  WHERE 
        ///  acmYear = pSearchValue["acmYear"]
        ///  acpFeeNo = pSearchValue["acpFeeNo"]
        ///  acmNo = pSearchValue["acmNo"]
        ///  acpPayYear = pSearchValue["acpPayYear"]
        ///  acpPayNo = pSearchValue["acpPayNo"]
        ///  acpPayNoPrv = pSearchValue["acpPayNoPrv"]
        ///  CaseNo = pSearchValue["CaseNo"]
        ///  formtype = pSearchValue["formtype"]
        ///  ApplydateS = pSearchValue["ApplydateS"]
        ///  ApplydateE = pSearchValue["ApplydateE"]
        ///  sPersonalNo = pSearchValue["sPersonalNo"]
        ///  empName = pSearchValue["empName"]
        ///  empDepCode = pSearchValue["empDepCode"]
        ///  empDepName = pSearchValue["empDepName"]
        ///  sGrade = pSearchValue["sGrade"]
        ///  applyextension = pSearchValue["applyextension"]
        ///  Payway = pSearchValue["Payway"]
        ///  sReason = pSearchValue["sReason"]
        ///  totamount = pSearchValue["totamount"]
        ///  fdateS = pSearchValue["fdateS"]
        ///  fdateE = pSearchValue["fdateE"]
        ///  ORDER BY A.acmYear, A.acpFeeNo DESC
        /// </summary>
        /// <param name="pSearchValue">查詢欄位對應值的字典集合，若為 null 或 Count <= 0，則全部查詢</param>
        /// <returns>資料集</returns>
        public static DataTable SelectExtDataWithSearch(Dictionary<string, string> pSearchValue)
        {
            return SelectExtDataWithSearch(pSearchValue, "A.acmYear, A.acpFeeNo DESC");
        }

        /// <summary>
        /// SELECT 自訂欄位 FROM actFee WHERE 查詢欄位 ORDER BY 自訂排序
        ///  使用預設：
        ///  SELECT A.acmYear, A.acpFeeNo, A.acmNo, A.acpPayYear, A.acpPayNo
        ///          , A.acpPayNoPrv, A.CaseNo, A.formtype, A.Applydate, A.sPersonalNo
        ///          , A.empName, A.empDepCode, A.empDepName, A.sGrade, A.applyextension
        ///          , A.Payway, A.sReason, A.totamount, A.fdate
        ///  WHERE 
        ///  acmYear = pSearchValue["acmYear"]
        ///  acpFeeNo = pSearchValue["acpFeeNo"]
        ///  acmNo = pSearchValue["acmNo"]
        ///  acpPayYear = pSearchValue["acpPayYear"]
        ///  acpPayNo = pSearchValue["acpPayNo"]
        ///  acpPayNoPrv = pSearchValue["acpPayNoPrv"]
        ///  CaseNo = pSearchValue["CaseNo"]
        ///  formtype = pSearchValue["formtype"]
        ///  ApplydateS = pSearchValue["ApplydateS"]
        ///  ApplydateE = pSearchValue["ApplydateE"]
        ///  sPersonalNo = pSearchValue["sPersonalNo"]
        ///  empName = pSearchValue["empName"]
        ///  empDepCode = pSearchValue["empDepCode"]
        ///  empDepName = pSearchValue["empDepName"]
        ///  sGrade = pSearchValue["sGrade"]
        ///  applyextension = pSearchValue["applyextension"]
        ///  Payway = pSearchValue["Payway"]
        ///  sReason = pSearchValue["sReason"]
        ///  totamount = pSearchValue["totamount"]
        ///  fdateS = pSearchValue["fdateS"]
        ///  fdateE = pSearchValue["fdateE"]
        ///  ORDER BY 自訂排序
        /// </summary>
        /// <param name="pSearchValue">查詢欄位對應值的字典集合，若為 null 或 Count <= 0，則全部查詢</param>
        /// <param name="pORDER">自訂排序(不包含ORDER BY本身)</param>
        /// <param name="pPageIndex">查詢頁數</param>
        /// <param name="pPageSize">查詢頁數筆數</param>
        /// <returns>資料集</returns>
        public static DataTable SelectExtDataWithSearchByPage(Dictionary<string, string> pSearchValue, string pORDER, int pPageIndex, int pPageSize)
        {
            // The filter is built from the same keys as the plain paged search.
            return actFee.SelectExtPageDataByAuto(pSELECT: null, pWHERE: actFee.GetSearchFilterSQL(pSearchValue), pORDER: pORDER, pPageIndex: pPageIndex, pPageSize: pPageSize);
        }

        /// <summary>
        /// SELECT 自訂欄位 FROM actFee WHERE 查詢欄位 ORDER BY 自訂排序
        ///  使用預設：
        ///  SELECT A.acmYear, A.acpFeeNo, A.acmNo, A.acpPayYear, A.acpPayNo
        ///          , A.acpPayNoPrv, A.CaseNo, A.formtype, A.Applydate, A.sPersonalNo
        ///          , A.empName, A.empDepCode, A.empDepName, A.sGrade, A.applyextension
        ///          , A.Payway, A.sReason, A.totamount, A.fdate
        ///  WHERE 
        ///  acmYear = pSearchValue["acmYear"]
        ///  acpFeeNo = pSearchValue["acpFeeNo"]
        ///  acmNo = pSearchValue["acmNo"]
        ///  acpPayYear = pSearchValue["acpPayYear"]
        ///  acpPayNo = pSearchValue["acpPayNo"]
        ///  acpPayNoPrv = pSearchValue["acpPayNoPrv"]
        ///  CaseNo = pSearchValue["CaseNo"]
        ///  formtype = pSearchValue["formtype"]
        ///  ApplydateS = pSearchValue["ApplydateS"]
        ///  ApplydateE = pSearchValue["ApplydateE"]
        ///  sPersonalNo = pSearchValue["sPersonalNo"]
        ///  empName = pSearchValue["empName"]
        ///  empDepCode = pSearchValue["empDepCode"]
        ///  empDepName = pSearchValue["empDepName"]
        ///  sGrade = pSearchValue["sGrade"]
        ///  applyextension = pSearchValue["applyextension"]
        ///  Payway = pSearchValue["Payway"]
        ///  sReason = pSearchValue["sReason"]
        ///  totamount = pSearchValue["totamount"]
        ///  fdateS = pSearchValue["fdateS"]
        ///  fdateE = pSearchValue["fdateE"]
        ///  ORDER BY A.acmYear, A.acpFeeNo DESC
        /// </summary>
        /// <param name="pSearchValue">查詢欄位對應值的字典集合，若為 null 或 Count <= 0，則全部查詢</param>
        /// <param name="pPageIndex">查詢頁數</param>
        /// <param name="pPageSize">查詢頁數筆數</param>
        /// <returns>資料集</returns>
        public static DataTable SelectExtDataWithSearchByPage(Dictionary<string, string> pSearchValue, int pPageIndex, int pPageSize)
        {
            return SelectExtDataWithSearchByPage(pSearchValue, "A.acmYear, A.acpFeeNo DESC", pPageIndex, pPageSize);
        }
        
        /// <summary>
        /// DELETE FROM actFee WHERE acmYear(會計年度) = pacmYear and acmNo(會計編號) = pacmNo
        /// 依 ACT年度序號 刪除資料
        /// </summary>
        /// <param name="pacmYear">會計年度</param>
        /// <param name="pacmNo">會計編號</param>
        /// <returns>異動的筆數</returns>
        public static int DeleteDataByActKey(int pacmYear, int pacmNo)
        {
            using (TransactionScope _myTx = new TransactionScope())
            {
                int _intRet = 0;

                try
                {
                    // The keys are given without "@", yet the SQL refers to @acmYear and @acmNo,
                    // so the data layer is expected to map one to the other.
                    Dictionary<string, object> _dicParameters = new Dictionary<string, object>();
                    
                    _dicParameters.Add("acmYear", pacmYear);
                    _dicParameters.Add("acmNo", pacmNo);
                    // The "OR @x IS NULL" branches are never taken from here, because both values
                    // are non-nullable ints. The delete always matches on both year and number.
                    _intRet = DeleteAnyData(pWHERE: "\r\n"
                             + "   AND (A.acmYear = @acmYear OR @acmYear IS NULL)\r\n"
                             + "   AND (A.acmNo = @acmNo OR @acmNo IS NULL)\r\n", pParameters: _dicParameters
                             , pMoneyField: null);

                    // The outer scope also commits the inner DeleteAnyData scope. Both complete
                    // only if the delete returns normally.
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
        /// DELETE FROM actFee WHERE (acmYear)
        /// 依年度刪除資料
        /// </summary>
        /// <param name="pacmYear">acmYear</param>
        /// <returns>異動的筆數</returns>
        public static int DeleteDataByActKey(int pacmYear)
        {
            using (TransactionScope _myTx = new TransactionScope())
            {
                int _intRet = 0;

                try
                {
                    // Despite the name, this deletes by year alone, exactly as DeleteData(int)
                    // does.
                    _intRet = DB.Act.DAT.SQL.actFee.DeleteData(pacmYear: pacmYear);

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
