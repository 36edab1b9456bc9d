/*
 * Reads and writes the codOutlayCode table, keyed by codCodeVer and oulOutlayCode, through the
 * DB.SQL.codOutlayCode data layer. Key arguments go in fixed positions with null in the rest,
 * free-form SELECT, WHERE and ORDER fragments go through SelectAnyData, and each write runs inside
 * a TransactionScope. GetSearchFilterSQL turns a search dictionary into AND-prefixed conditions,
 * with a default_Year fallback for the version and inclusive date ranges. GetLevelConcatName takes
 * the rows from SelectAllLevelData and joins the oulOutlayName of chosen levels into one string.
 * In its level list, negative numbers count back from the last row, and 99 adds every level beyond
 * the last listed one.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Transactions;



namespace BL.Act.WS.CRUD
{
    using DB = DB.Act.DAT;

    // 科目代號主檔
    // Table: codOutlayCode
    public class codOutlayCode
    {

        #region WS

        #region 通用程式區

        #region SelectAnyData

        /// <summary>
        /// Leaves both key positions null, so filtering comes only from pWHERE.
        /// </summary>
        private static DataTable SelectAnyData(string pSELECT, string pWHERE, string pORDER)
        {
            return DB.SQL.codOutlayCode.SelectData(pSELECT, pWHERE, pORDER
                                                             , null, null
                                                             , null);

        }

        #endregion

        #region SqlEscape

        private static string SqlEscape(string pValue)
        {
            // Doubles single quotes so a value stays inside its quoted literal; null stays null.
            return pValue == null ? null : pValue.Replace("'", "''");
        }

        #endregion

        #endregion

        #region 以PK為條件 - SelectData

        /// <summary>
        /// 以PK為條件 - SelectData
        /// </summary>
        /// <param name="pcodCodeVer">codCodeVer</param>
        /// <param name="poulOutlayCode">oulOutlayCode</param>
        /// <returns>DataTable</returns>
        public static DataTable SelectData(
              int pcodCodeVer
            , string poulOutlayCode
            )
        {
            // Both key parts are passed after the three null SQL fragments.
            return DB.SQL.codOutlayCode.SelectData(null, null, null, pcodCodeVer, poulOutlayCode
                                                             , null);
        }

        /// <summary>
        /// 以PK為條件 - SelectData
        /// </summary>
        /// <param name="pcodCodeVer">codCodeVer</param>
        /// <returns>DataTable</returns>
        public static DataTable SelectData(
              int pcodCodeVer
            )
        {
            // Only the version is passed; the code position is null.
            return DB.SQL.codOutlayCode.SelectData(null, null, null, pcodCodeVer, null
                                                             , null);
        }

        #endregion

        #region SelectData

        public static DataTable SelectData()
        {
            // All arguments are null; no fragment or key part is given.
            return DB.SQL.codOutlayCode.SelectData(null, null, null, null, null
                                                             , null);
        }

        #endregion

        #region SelectEmptyData

        public static DataTable SelectEmptyData()
        {
            // 1=2 never holds, so the result is the column schema with zero rows.
            return SelectAnyData(null, "AND 1=2", null);
        }

        #endregion

        #region SelectEmptyDataByStringType

        public static DataTable SelectEmptyDataByStringType()
        {
            DataTable dt = SelectEmptyData();

            // DataType can only be changed on a column with no data; the zero-row table from
            // SelectEmptyData allows the switch to String.
            foreach (DataColumn col in dt.Columns)
            {
                col.DataType = typeof(String);
            }

            return dt;
        }

        #endregion

        #region SelectPageDataByAuto

        /// <summary>
        /// 自動依版本=>SelectPageDataByRowNumber/SelectPageDataByTempTable
        /// </summary>
        public static DataTable SelectPageDataByAuto(string pSELECT, string pWHERE, string pORDER, int pPageIndex, int pPageSize)
        {
            int version = MyLibrary.DataBaseExt.GetSqlServerVersion();

            // Version 8 pages through a temp table; any other value uses the row-number query.
            if (version == 8)
            {
                return SelectPageDataByTempTable(pSELECT, pWHERE, pORDER, pPageIndex, pPageSize);
            }
            else
            {
                return SelectPageDataByRowNumber(pSELECT, pWHERE, pORDER, pPageIndex, pPageSize);
            }
        }

        #endregion

        #region SelectPageDataByTempTable

        public static DataTable SelectPageDataByTempTable(string pSELECT, string pWHERE, string pORDER
                                                         , int pPageIndex, int pPageSize)
        {
            return DB.SQL.codOutlayCode.SelectPageDataByTempTable(pSELECT, pWHERE, pORDER
                                                                            , pPageIndex, pPageSize
                                                                            , null);

        }

        #endregion

        #region SelectPageDataByRowNumber

        public static DataTable SelectPageDataByRowNumber(string pSELECT, string pWHERE, string pORDER
                                                         , int pPageIndex, int pPageSize)
        {
            return DB.SQL.codOutlayCode.SelectPageDataByRowNumber(pSELECT, pWHERE, pORDER
                                                                            , pPageIndex, pPageSize
                                                                            , null);

        }

        #endregion







        #region SelectDataWithSearch

        public static DataTable SelectDataWithSearch(Dictionary<string, string> pSearchValue, string pORDER)
        {
            // A null or empty dictionary gives an empty filter, so this call adds no condition.
            return SelectAnyData(null, GetSearchFilterSQL(pSearchValue), pORDER);
        }

        #endregion

        #region SelectDataWithSearch(預設排序)

        public static DataTable SelectDataWithSearch(Dictionary<string, string> pSearchValue)
        {
            // DESC binds only to oulOutlayCode; codCodeVer sorts ascending.
            return SelectDataWithSearch(pSearchValue, "A.codCodeVer, A.oulOutlayCode DESC");
        }

        #endregion

        #region SelectDataWithSearchByPage

        public static DataTable SelectDataWithSearchByPage(Dictionary<string, string> pSearchValue
                                                            , string pORDER
                                                            , int pPageIndex, int pPageSize)
        {
            // Uses the same filter, routed through the version check for paging.
            return SelectPageDataByAuto(null, GetSearchFilterSQL(pSearchValue), pORDER
                                               , pPageIndex, pPageSize);
        }

        #endregion

        #region SelectDataWithSearchByPage(預設排序)

        public static DataTable SelectDataWithSearchByPage(Dictionary<string, string> pSearchValue
                                                           , int pPageIndex, int pPageSize)
        {
            // Uses the same default order as the unpaged search.
            return SelectDataWithSearchByPage(pSearchValue, "A.codCodeVer, A.oulOutlayCode DESC"
                                                            , pPageIndex, pPageSize);
        }

        #endregion










        #region GetSearchFilterSQL

        private static string GetSearchFilterSQL(Dictionary<string, string> pSearchValue)
        {
            // Starts empty, so a null or empty dictionary produces "".
            string strFilter = "";
            string strColumnName = "";

            if (pSearchValue != null && pSearchValue.Count > 0)
            {
                // codCodeVer
                strColumnName = "codCodeVer";
                if (pSearchValue.ContainsKey(strColumnName) && !string.IsNullOrEmpty(pSearchValue[strColumnName]))
                {
                    // The version is matched exactly, as a quoted literal.
                    strFilter += "AND A.codCodeVer = '" + SqlEscape(pSearchValue[strColumnName]) + "' " + Environment.NewLine;
                }
                else
                {
                    // default_Year is read only when codCodeVer is absent or empty, and it filters
                    // the same column, so at most one of the two applies. For example,
                    // {"default_Year":"5"} gives AND A.codCodeVer = '5'.
                    strColumnName = "default_Year";
                    if (pSearchValue.ContainsKey(strColumnName) && !string.IsNullOrEmpty(pSearchValue[strColumnName]))
                    {
                        strFilter += "AND A.codCodeVer = '" + SqlEscape(pSearchValue[strColumnName]) + "' " + Environment.NewLine;
                    }
                }

                // oulOutlayCode
                strColumnName = "oulOutlayCode";
                if (pSearchValue.ContainsKey(strColumnName) && !string.IsNullOrEmpty(pSearchValue[strColumnName]))
                {
                    // Containment: a value of 51 matches any code that contains 51.
                    strFilter += "AND A.oulOutlayCode LIKE '%" + SqlEscape(pSearchValue[strColumnName]) + "%' " + Environment.NewLine;
                }

                // oulOutlayName
                strColumnName = "oulOutlayName";
                if (pSearchValue.ContainsKey(strColumnName) && !string.IsNullOrEmpty(pSearchValue[strColumnName]))
                {
                    strFilter += "AND A.oulOutlayName LIKE '%" + SqlEscape(pSearchValue[strColumnName]) + "%' " + Environment.NewLine;
                }

                // oulLevel
                strColumnName = "oulLevel";
                if (pSearchValue.ContainsKey(strColumnName) && !string.IsNullOrEmpty(pSearchValue[strColumnName]))
                {
                    // oulLevel is an exact match; a level range would need both oulLevel and
                    // oulLevelEnd given as exact values.
                    strFilter += "AND A.oulLevel = '" + SqlEscape(pSearchValue[strColumnName]) + "' " + Environment.NewLine;
                }


                // oulLevelEnd
                strColumnName = "oulLevelEnd";
                if (pSearchValue.ContainsKey(strColumnName) && !string.IsNullOrEmpty(pSearchValue[strColumnName]))
                {
                    strFilter += "AND A.oulLevelEnd = '" + SqlEscape(pSearchValue[strColumnName]) + "' " + Environment.NewLine;
                }
                // oulAccKind
                strColumnName = "oulAccKind";
                if (pSearchValue.ContainsKey(strColumnName) && !string.IsNullOrEmpty(pSearchValue[strColumnName]))
                {
                    // ISNULL turns NULL into '0', so searching for 0 also returns rows whose
                    // oulAccKind is NULL.
                    strFilter += "AND ISNULL(A.oulAccKind, '0') = '" + SqlEscape(pSearchValue[strColumnName]) + "' " + Environment.NewLine;
                }


                // oulCodeKind
                strColumnName = "oulCodeKind";
                if (pSearchValue.ContainsKey(strColumnName) && !string.IsNullOrEmpty(pSearchValue[strColumnName]))
                {
                    // oulCodeKind uses LIKE containment, unlike the exact ISNULL test on
                    // oulAccKind.
                    strFilter += "AND A.oulCodeKind LIKE '%" + SqlEscape(pSearchValue[strColumnName]) + "%' " + Environment.NewLine;
                }


                // oulCodeFinal
                strColumnName = "oulCodeFinal";
                if (pSearchValue.ContainsKey(strColumnName) && !string.IsNullOrEmpty(pSearchValue[strColumnName]))
                {
                    // Treats NULL as '0', as for oulAccKind.
                    strFilter += "AND ISNULL(A.oulCodeFinal, '0') = '" + SqlEscape(pSearchValue[strColumnName]) + "' " + Environment.NewLine;
                }


                // oulMapMainCode
                strColumnName = "oulMapMainCode";
                if (pSearchValue.ContainsKey(strColumnName) && !string.IsNullOrEmpty(pSearchValue[strColumnName]))
                {
                    // The three oulMap columns each match by containment and join with AND, so
                    // giving several narrows the result.
                    strFilter += "AND A.oulMapMainCode LIKE '%" + SqlEscape(pSearchValue[strColumnName]) + "%' " + Environment.NewLine;
                }


                // oulMapPlanCode
                strColumnName = "oulMapPlanCode";
                if (pSearchValue.ContainsKey(strColumnName) && !string.IsNullOrEmpty(pSearchValue[strColumnName]))
                {
                    strFilter += "AND A.oulMapPlanCode LIKE '%" + SqlEscape(pSearchValue[strColumnName]) + "%' " + Environment.NewLine;
                }


                // oulMapWorkCode
                strColumnName = "oulMapWorkCode";
                if (pSearchValue.ContainsKey(strColumnName) && !string.IsNullOrEmpty(pSearchValue[strColumnName]))
                {
                    strFilter += "AND A.oulMapWorkCode LIKE '%" + SqlEscape(pSearchValue[strColumnName]) + "%' " + Environment.NewLine;
                }


                // oulCheckNo
                strColumnName = "oulCheckNo";
                if (pSearchValue.ContainsKey(strColumnName) && !string.IsNullOrEmpty(pSearchValue[strColumnName]))
                {
                    // Treats a NULL oulCheckNo as '0'.
                    strFilter += "AND ISNULL(A.oulCheckNo, '0') = '" + SqlEscape(pSearchValue[strColumnName]) + "' " + Environment.NewLine;
                }


                // oulAliasNo
                strColumnName = "oulAliasNo";
                if (pSearchValue.ContainsKey(strColumnName) && !string.IsNullOrEmpty(pSearchValue[strColumnName]))
                {
                    // Alias number and alias name both match by containment.
                    strFilter += "AND A.oulAliasNo LIKE '%" + SqlEscape(pSearchValue[strColumnName]) + "%' " + Environment.NewLine;
                }


                // oulAliasName
                strColumnName = "oulAliasName";
                if (pSearchValue.ContainsKey(strColumnName) && !string.IsNullOrEmpty(pSearchValue[strColumnName]))
                {
                    strFilter += "AND A.oulAliasName LIKE '%" + SqlEscape(pSearchValue[strColumnName]) + "%' " + Environment.NewLine;
                }


                // oulCreateDate (起)
                strColumnName = "oulCreateDateS";
                if (pSearchValue.ContainsKey(strColumnName) && !string.IsNullOrEmpty(pSearchValue[strColumnName]))
                {
                    // The S and E keys bound oulCreateDate inclusively, with >= and <=. Either
                    // bound can be given alone for an open-ended range. The raw text is converted
                    // by ToolsFun.WebDateFun.StrToDate and the result is quoted.
                    strFilter += "AND A.oulCreateDate >= '" + ToolsFun.WebDateFun.StrToDate(pSearchValue[strColumnName]) + "' " + Environment.NewLine;
                }

                // oulCreateDate (迄)
                strColumnName = "oulCreateDateE";
                if (pSearchValue.ContainsKey(strColumnName) && !string.IsNullOrEmpty(pSearchValue[strColumnName]))
                {
                    strFilter += "AND A.oulCreateDate <= '" + ToolsFun.WebDateFun.StrToDate(pSearchValue[strColumnName]) + "' " + Environment.NewLine;
                }


                // oulStopFlag
                strColumnName = "oulStopFlag";
                if (pSearchValue.ContainsKey(strColumnName) && !string.IsNullOrEmpty(pSearchValue[strColumnName]))
                {
                    // Treats a NULL stop flag as '0', so a search for 0 includes rows where the
                    // flag was never set.
                    strFilter += "AND ISNULL(A.oulStopFlag, '0') = '" + SqlEscape(pSearchValue[strColumnName]) + "' " + Environment.NewLine;
                }


                // oulStopDate (起)
                strColumnName = "oulStopDateS";
                if (pSearchValue.ContainsKey(strColumnName) && !string.IsNullOrEmpty(pSearchValue[strColumnName]))
                {
                    // The oulStopDate range works like the create-date range: inclusive, and each
                    // bound is optional.
                    strFilter += "AND A.oulStopDate >= '" + ToolsFun.WebDateFun.StrToDate(pSearchValue[strColumnName]) + "' " + Environment.NewLine;
                }

                // oulStopDate (迄)
                strColumnName = "oulStopDateE";
                if (pSearchValue.ContainsKey(strColumnName) && !string.IsNullOrEmpty(pSearchValue[strColumnName]))
                {
                    strFilter += "AND A.oulStopDate <= '" + ToolsFun.WebDateFun.StrToDate(pSearchValue[strColumnName]) + "' " + Environment.NewLine;
                }


                // oulChildCnt
                strColumnName = "oulChildCnt";
                if (pSearchValue.ContainsKey(strColumnName) && !string.IsNullOrEmpty(pSearchValue[strColumnName]))
                {
                    // The child count is compared as a quoted literal for equality.
                    strFilter += "AND A.oulChildCnt = '" + SqlEscape(pSearchValue[strColumnName]) + "' " + Environment.NewLine;
                }

                // oulAbateKind
                strColumnName = "oulAbateKind";
                if (pSearchValue.ContainsKey(strColumnName) && !string.IsNullOrEmpty(pSearchValue[strColumnName]))
                {
                    // Treats a NULL oulAbateKind as '0'.
                    strFilter += "AND ISNULL(A.oulAbateKind, '0') = '" + SqlEscape(pSearchValue[strColumnName]) + "' " + Environment.NewLine;
                }

                // oulCategory
                strColumnName = "oulCategory";
                if (pSearchValue.ContainsKey(strColumnName) && !string.IsNullOrEmpty(pSearchValue[strColumnName]))
                {
                    // Category matches by containment.
                    strFilter += "AND A.oulCategory LIKE '%" + SqlEscape(pSearchValue[strColumnName]) + "%' " + Environment.NewLine;
                }
            }

            return strFilter;
        }


        #endregion










        #region SelectDDLData - codCodeVer

        public static DataTable SelectDDLData(int pcodCodeVer)
        {
            // Value is the version and code joined by a colon; text is the code, a space and the
            // name. The version is placed in the text as an integer. ORDER is null, so no sort
            // order is requested here.
            return SelectAnyData("CAST(codCodeVer AS NVARCHAR) + ':' + oulOutlayCode AS value, oulOutlayCode + ' ' + oulOutlayName AS text"
                                , "AND codCodeVer=" + pcodCodeVer
                                , null);
        }

        #endregion

        #region SelectDDLData

        public static DataTable SelectDDLData()
        {
            // No WHERE, so codes from every version are listed.
            return SelectAnyData("CAST(codCodeVer AS NVARCHAR) + ':' + oulOutlayCode AS value, oulOutlayCode + ' ' + oulOutlayName AS text"
                                , null
                                , null);
        }

        #endregion










        #region InsertData

        public static int InsertData(DataTable pDt)
        {

            // A single scope covers all row inserts. A throw on any row skips Complete, and the
            // enlisted work is rolled back when the scope is disposed.
            using (TransactionScope ts = new TransactionScope())
            {
                Int32 intReturn = 0;

                try
                {
                    // A null table inserts nothing and returns 0.
                    if (pDt != null)
                    {
                        foreach (DataRow dr in pDt.Rows)
                        {
                            intReturn += DB.SQL.codOutlayCode.InsertData(dr);
                        }
                    }

                    ts.Complete();
                }
                catch (Exception)
                {
                    // Rethrows unchanged, before Complete can run.
                    throw;
                }

                return intReturn;
            }
        }

        #endregion

        #region InsertData

        public static int InsertData(DataRow pDr)
        {

            using (TransactionScope ts = new TransactionScope())
            {
                Int32 intReturn = 0;

                try
                {
                    if (pDr != null)
                    {
                        // Returns the data layer's count for the one row; a null row gives 0.
                        intReturn += DB.SQL.codOutlayCode.InsertData(pDr);
                    }

                    ts.Complete();
                }
                catch (Exception)
                {
                    throw;
                }

                return intReturn;
            }
        }

        #endregion









        #region DeleteAnyData

        private static int DeleteAnyData(string pWHERE, Dictionary<string, object> pParameters, string[] pMoneyField)
        {
            using (TransactionScope ts = new TransactionScope())
            {
                int intReturn = 0;

                try
                {
                    // Forwards the caller's WHERE, parameters and money fields in one scope; both
                    // key positions are null.
                    intReturn = DB.SQL.codOutlayCode.DeleteData(pWHERE, pParameters, pMoneyField
                                                                          , null, null
                                                                          , null);

                    ts.Complete();
                }
                catch (Exception)
                {
                    throw;
                }

                return intReturn;
            }
        }

        #endregion

        #region DeleteData

        public static int DeleteData(
              int pcodCodeVer
            , string poulOutlayCode
            )
        {
            using (TransactionScope ts = new TransactionScope())
            {
                int intReturn = 0;

                try
                {
                    // Deletes by the full key and returns the reported count.
                    intReturn = DB.SQL.codOutlayCode.DeleteData(null, null, null, pcodCodeVer, poulOutlayCode
                                                                          , null);

                    ts.Complete();
                }
                catch (Exception)
                {
                    throw;
                }

                return intReturn;
            }
        }

        #endregion

        #region DeleteData

        public static int DeleteData(
              int pcodCodeVer
            )
        {
            using (TransactionScope ts = new TransactionScope())
            {
                int intReturn = 0;

                try
                {
                    // Only the version is passed, so the code position is null.
                    intReturn = DB.SQL.codOutlayCode.DeleteData(null, null, null, pcodCodeVer, null
                                                                          , null);

                    ts.Complete();
                }
                catch (Exception)
                {
                    throw;
                }

                return intReturn;
            }
        }

        #endregion



        #region UpdateAnyData

        private static int UpdateAnyData(string pSET, string pWHERE, Dictionary<string, object> pParameters, string[] pMoneyField)
        {
            using (TransactionScope ts = new TransactionScope())
            {
                int intReturn = 0;

                try
                {
                    // Forwards the SET and WHERE texts with parameters inside a scope.
                    intReturn = DB.SQL.codOutlayCode.UpdateData(pSET, pWHERE, pParameters, pMoneyField
                                                                         , null, null);

                    ts.Complete();
                }
                catch (Exception)
                {
                    throw;
                }

                return intReturn;
            }
        }

        #endregion



        #region UpdateData

        public static int UpdateData(DataTable pDt)
        {
            using (TransactionScope ts = new TransactionScope())
            {
                Int32 intReturn = 0;

                try
                {
                    if (pDt != null)
                    {
                        foreach (DataRow dr in pDt.Rows)
                        {
                            // Each row is the sole input, with the fragment positions null; the
                            // counts are summed under one scope.
                            intReturn += DB.SQL.codOutlayCode.UpdateData(null, null, null, null
                                                                               , dr);
                        }
                    }

                    ts.Complete();
                }
                catch (Exception)
                {
                    throw;
                }

                return intReturn;
            }
        }

        #endregion

        #region UpdateData

        public static int UpdateData(DataRow pDr)
        {
            using (TransactionScope ts = new TransactionScope())
            {
                Int32 intReturn = 0;

                try
                {
                    if (pDr != null)
                    {
                        // A null row skips the update and returns 0.
                        intReturn += DB.SQL.codOutlayCode.UpdateData(null, null, null, null
                                                                           , pDr);
                    }

                    ts.Complete();
                }
                catch (Exception)
                {
                    throw;
                }

                return intReturn;
            }
        }

        #endregion

        #region SelectAllLevelData
        /// <summary>
        /// SelectAllLevelData(找出該科目代號的所有科目階層資料)
        /// </summary>
        public static DataTable SelectAllLevelData(
              int pcodCodeVer
            , string poulOutlayCode
            )
        {
            // Passes the key to the data layer's level query. GetLevelConcatName reads row i of
            // the result as level i+1.
            return DB.SQL.codOutlayCode.SelectAllLevelData(null, null, null, pcodCodeVer, poulOutlayCode
                                                             , null);
        }
        #endregion

        #region GetLevelConcatName

        /// <summary>
        /// 取得該科目及上層科目代號組成的的Concat名稱
        /// </summary>
        public static string GetLevelConcatName(
              int pcodCodeVer
            , string poulOutlayCode
            , List<int> pLevel
            , string pSeperator
            )
        {
            string strReturn = string.Empty;

            // A null or empty separator falls back to "-".
            pSeperator = !string.IsNullOrEmpty(pSeperator) ? pSeperator : "-";

            // Because row i is read as level i+1, the order of the returned rows decides which
            // name belongs to which level.
            DataTable dt = SelectAllLevelData(pcodCodeVer, poulOutlayCode);

            // Stays -1 when pLevel is null. Every row index is then above it, so all names are
            // joined; names A, B and C give A-B-C.
            int intMaxNoShowLevel = -1;

            if (pLevel != null)
            {
                // Works on a copy, so the caller's list stays as given.
                pLevel = new List<int>(pLevel);
                // Iterates over this snapshot because pLevel is assigned into inside the loop.
                // Setting a List<T> item while a foreach runs over that same list invalidates its
                // enumerator.
                List<int> _intLevelCopy = pLevel.Take(pLevel.Count).ToList();

                if (pLevel.Count > 0)
                {
                    foreach (int ele in _intLevelCopy)
                    {
                        if (ele < 0)
                        {
                            // Negative entries count back from the last row: with 4 rows, -1
                            // becomes 4 and -2 becomes 3. Results below 0 are clamped to 0, which
                            // matches no row because levels start at 1. IndexOf replaces the first
                            // occurrence not yet converted, so duplicate negatives are each
                            // converted.
                            pLevel[pLevel.IndexOf(ele)] = dt.Rows.Count + ele + 1 < 0 ? 0 : dt.Rows.Count + ele + 1;
                        }
                    }
                }
               
                // After sorting, the entry just before 99 is the highest listed level below 99.
                pLevel.Sort();

                // A 99 in the list means every level after the previous listed one is shown as
                // well.
                var pLevelEnd99 = from xInt in pLevel where xInt == 99 select xInt;

                if (pLevelEnd99.Count() > 0)
                {
                    int intindex = pLevel.IndexOf(pLevelEnd99.First());

                    if (pLevel.Count > 1)
                    {
                        // The threshold is the entry before 99. With 5 rows and {1, 3, 99}, it is
                        // 3, lowered below to 2, so indexes 3 and 4 (levels 4 and 5) are added to
                        // levels 1 and 3.
                        intMaxNoShowLevel = pLevel[intindex - 1];
                    }
                    else
                    {
                        // A lone 99 gives 0, lowered to -1, so every level is shown.
                        intMaxNoShowLevel = 0;
                    }
                }
                else
                {
                    // Without 99 the threshold becomes 98, so at indexes up to 98 only the listed
                    // levels appear.
                    intMaxNoShowLevel = 99;
                }

                // Turns the one-based level threshold into a zero-based row index.
                intMaxNoShowLevel -= 1;
            }

            for (int i = 0; i < dt.Rows.Count; i++)
            {
                // A row is kept when its level is listed or its index lies past the threshold.
                if ((pLevel != null && pLevel.Contains(i + 1)) || i > intMaxNoShowLevel)
                {
                    // The separator goes only between names. For example, {-1} with 4 rows yields
                    // just the level-4 name.
                    strReturn += (!string.IsNullOrEmpty(strReturn) ? pSeperator : string.Empty) + dt.Rows[i]["oulOutlayName"].ToString();
                }
            }

            return strReturn;
        }

        public static string GetLevelConcatName(
              int pcodCodeVer
            , string poulOutlayCode
            , List<int> pLevel)
        {
            // Passes a null separator, so "-" is used.
            return GetLevelConcatName(pcodCodeVer, poulOutlayCode, pLevel, null);
        }

        public static string GetLevelConcatName(
              int pcodCodeVer
            , string poulOutlayCode)
        {
            // With no level list and no separator, every level's name is joined with "-".
            return GetLevelConcatName(pcodCodeVer, poulOutlayCode, null, null);
        }


        #endregion


        #endregion

    }
}
