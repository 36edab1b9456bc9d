/*
 * Reads and writes rows of the codActKidOutlayCode table by forwarding every call to the
 * DB.SQL.codActKidOutlayCode data layer. The table is keyed by acmKidNum, SubKid, acvOutlayYear
 * and acvOutlayCode. Key-based reads and deletes put the key parts they take into fixed argument
 * positions and pass null in the rest. Free-form reads go through SelectAnyData with SELECT, WHERE
 * and ORDER fragments. Search dictionaries become an AND-prefixed WHERE fragment in
 * GetSearchFilterSQL, with quotes doubled by SqlEscape, and then run whole or paged through
 * SelectPageDataByAuto. Every write runs inside its own TransactionScope, which joins the caller's
 * ambient transaction when one exists.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Transactions;



namespace BL.Act.WS.CRUD
{
    using DB = DB.Act.DAT;

    // 孩童匯款科目對應主檔
    // Table: codActKidOutlayCode
    public class codActKidOutlayCode
    {

        #region WS

        #region 通用程式區

        #region SelectAnyData

        /// <summary>
        /// Passes the three SQL fragments through and leaves every key position null, so all
        /// filtering comes from pWHERE. Every WHERE text built in this class begins each condition
        /// with AND, so pWHERE is written in that form here.
        /// </summary>
        private static DataTable SelectAnyData(string pSELECT, string pWHERE, string pORDER)
        {
            // The trailing null fills the data layer's last positional argument, as in every other
            // call in this class.
            return DB.SQL.codActKidOutlayCode.SelectData(pSELECT, pWHERE, pORDER
                                                             , null, null, null, null
                                                             , null);

        }

        #endregion

        #region SqlEscape

        /// <summary>
        /// Doubles each single quote so a value can sit inside a quoted SQL literal without ending
        /// it; for example a'b becomes a''b. Null stays null, and when C# concatenates a null
        /// string it adds nothing.
        /// </summary>
        private static string SqlEscape(string pValue)
        {
            return pValue == null ? null : pValue.Replace("'", "''");
        }

        #endregion

        #endregion

        #region 以PK為條件 - SelectData

        /// <summary>
        /// 以PK為條件 - SelectData
        /// </summary>
        /// <param name="pacmKidNum">acmKidNum</param>
        /// <param name="pSubKid">SubKid</param>
        /// <param name="pacvOutlayYear">acvOutlayYear</param>
        /// <param name="pacvOutlayCode">acvOutlayCode</param>
        /// <returns>DataTable</returns>
        public static DataTable SelectData(
              string pacmKidNum
            , string pSubKid
            , int pacvOutlayYear
            , string pacvOutlayCode
            )
        {
            // All four key parts go into the data layer's key positions, after the three null SQL
            // fragments.
            return DB.SQL.codActKidOutlayCode.SelectData(null, null, null, pacmKidNum, pSubKid, pacvOutlayYear, pacvOutlayCode
                                                             , null);
        }

        /// <summary>
        /// 以PK為條件 - SelectData
        /// </summary>
        /// <param name="pacmKidNum">acmKidNum</param>
        /// <param name="pSubKid">SubKid</param>
        /// <param name="pacvOutlayYear">acvOutlayYear</param>
        /// <returns>DataTable</returns>
        public static DataTable SelectData(
              string pacmKidNum
            , string pSubKid
            , int pacvOutlayYear
            )
        {
            // Same call with acvOutlayCode left null; only kid, sub-kid and year are passed.
            return DB.SQL.codActKidOutlayCode.SelectData(null, null, null, pacmKidNum, pSubKid, pacvOutlayYear, null
                                                             , null);
        }

        #endregion

        #region 以FK為條件 - SelectData

        /// <summary>
        /// 以FK為條件 - SelectData - codActKid
        /// </summary>
        /// <param name="pacmKidNum">acmKidNum</param>
        /// <param name="pSubKid">SubKid</param>
        /// <returns>DataTable</returns>
        public static DataTable SelectData(
              string pacmKidNum
            , string pSubKid
            )
        {
            // Looks up by the parent pair acmKidNum and SubKid; the year and code positions are
            // null.
            return DB.SQL.codActKidOutlayCode.SelectData(null, null, null, pacmKidNum, pSubKid, null, null
                                                             , null);
        }

        /// <summary>
        /// 以FK為條件 - SelectData - codActKid
        /// </summary>
        /// <param name="pacmKidNum">acmKidNum</param>
        /// <returns>DataTable</returns>
        public static DataTable SelectData(
              string pacmKidNum
            )
        {
            // Only acmKidNum is passed; all other key positions are null.
            return DB.SQL.codActKidOutlayCode.SelectData(null, null, null, pacmKidNum, null, null, null
                                                             , null);
        }

        #endregion

        #region SelectData

        public static DataTable SelectData()
        {
            // Every argument is null, so neither a fragment nor a key part reaches the data layer.
            return DB.SQL.codActKidOutlayCode.SelectData(null, null, null, null, null, null, null
                                                             , null);
        }

        #endregion

        #region SelectCount

        public static int SelectCount(
              string pacmKidNum
            , int pacvOutlayYear
            )
        {
            // A null or empty kid number returns 0 without running a query.
            if (string.IsNullOrEmpty(pacmKidNum)) return 0;

            // Replaces the select list with COUNT(*) aliased as count and passes only kid and
            // year; the SubKid and code positions are null.
            DataTable dt = DB.SQL.codActKidOutlayCode.SelectData("COUNT(*) count", null, null, pacmKidNum, null, pacvOutlayYear, null
                                                             , null);

            int intCount = 0;
            // If the count cell is DBNull, intCount stays 0. TryParse also writes 0 when the text
            // does not parse, so a bad value reads as a count of 0.
            if (dt != null && DBNull.Value.Equals(dt.Rows[0]["count"]) == false)
            {
                int.TryParse(dt.Rows[0]["count"].ToString(),out intCount);
            }

            return intCount;
        }

        #endregion

        #region SelectEmptyData

        public static DataTable SelectEmptyData()
        {
            // The condition 1=2 is never true, so the result carries the table's columns with no
            // rows. It serves as a blank schema for building new rows.
            return SelectAnyData(null, "AND 1=2", null);
        }

        #endregion

        #region SelectEmptyDataByStringType

        public static DataTable SelectEmptyDataByStringType()
        {
            // A DataColumn's DataType can only be changed while the column holds no data. The
            // empty table from SelectEmptyData is what allows every column to be switched to
            // String below.
            DataTable dt = SelectEmptyData();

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
            // Gets the server's major version number from MyLibrary.DataBaseExt before each paged
            // query.
            int version = MyLibrary.DataBaseExt.GetSqlServerVersion();

            // Only version 8 takes the temp-table path; every other value, higher versions
            // included, uses SelectPageDataByRowNumber.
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
            // Page index and size pass through unchanged; the paging query itself is built in the
            // data layer.
            return DB.SQL.codActKidOutlayCode.SelectPageDataByTempTable(pSELECT, pWHERE, pORDER
                                                                            , pPageIndex, pPageSize
                                                                            , null);

        }

        #endregion

        #region SelectPageDataByRowNumber

        public static DataTable SelectPageDataByRowNumber(string pSELECT, string pWHERE, string pORDER
                                                         , int pPageIndex, int pPageSize)
        {
            return DB.SQL.codActKidOutlayCode.SelectPageDataByRowNumber(pSELECT, pWHERE, pORDER
                                                                            , pPageIndex, pPageSize
                                                                            , null);

        }

        #endregion







        #region SelectDataWithSearch

        public static DataTable SelectDataWithSearch(Dictionary<string, string> pSearchValue, string pORDER)
        {
            // With a null or empty dictionary, GetSearchFilterSQL returns an empty string, so this
            // call adds no condition of its own.
            return SelectAnyData(null, GetSearchFilterSQL(pSearchValue), pORDER);
        }

        #endregion

        #region SelectDataWithSearch(預設排序)

        public static DataTable SelectDataWithSearch(Dictionary<string, string> pSearchValue)
        {
            // In this default order DESC binds only to acvOutlayCode, so kid, sub-kid and year
            // sort ascending and codes within them descending.
            return SelectDataWithSearch(pSearchValue, "A.acmKidNum, A.SubKid, A.acvOutlayYear, A.acvOutlayCode DESC");
        }

        #endregion

        #region SelectDataWithSearchByPage

        public static DataTable SelectDataWithSearchByPage(Dictionary<string, string> pSearchValue
                                                            , string pORDER
                                                            , int pPageIndex, int pPageSize)
        {
            // Uses the same filter as the unpaged search, but routes it through the version check
            // in SelectPageDataByAuto.
            return SelectPageDataByAuto(null, GetSearchFilterSQL(pSearchValue), pORDER
                                               , pPageIndex, pPageSize);
        }

        #endregion

        #region SelectDataWithSearchByPage(預設排序)

        public static DataTable SelectDataWithSearchByPage(Dictionary<string, string> pSearchValue
                                                           , int pPageIndex, int pPageSize)
        {
            // Uses the same default order as the unpaged overload, so paged and unpaged results
            // list rows in the same sequence.
            return SelectDataWithSearchByPage(pSearchValue, "A.acmKidNum, A.SubKid, A.acvOutlayYear, A.acvOutlayCode DESC"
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
                // acmKidNum
                strColumnName = "acmKidNum";
                // A key that is absent, or whose value is null or empty, is skipped. Each value
                // that is present adds one line that starts with AND and ends in a newline, so the
                // lines can follow one another in any combination.
                if (pSearchValue.ContainsKey(strColumnName) && !string.IsNullOrEmpty(pSearchValue[strColumnName]))
                {
                    // Text keys match by containment. A value of A1 gives AND A.acmKidNum LIKE
                    // '%A1%', which also matches XA12.
                    strFilter += "AND A.acmKidNum LIKE '%" + SqlEscape(pSearchValue[strColumnName]) + "%' " + Environment.NewLine;
                }

                // SubKid
                strColumnName = "SubKid";
                if (pSearchValue.ContainsKey(strColumnName) && !string.IsNullOrEmpty(pSearchValue[strColumnName]))
                {
                    strFilter += "AND A.SubKid LIKE '%" + SqlEscape(pSearchValue[strColumnName]) + "%' " + Environment.NewLine;
                }

                // acvOutlayYear
                strColumnName = "acvOutlayYear";
                if (pSearchValue.ContainsKey(strColumnName) && !string.IsNullOrEmpty(pSearchValue[strColumnName]))
                {
                    // The year is matched exactly, as a quoted literal. For example,
                    // {"acmKidNum":"A1","acvOutlayYear":"2020"} gives the acmKidNum LIKE line
                    // followed by AND A.acvOutlayYear = '2020'.
                    strFilter += "AND A.acvOutlayYear = '" + SqlEscape(pSearchValue[strColumnName]) + "' " + Environment.NewLine;
                }

                // acvOutlayCode
                strColumnName = "acvOutlayCode";
                if (pSearchValue.ContainsKey(strColumnName) && !string.IsNullOrEmpty(pSearchValue[strColumnName]))
                {
                    // The code uses containment like the other text keys, so a search for 51 also
                    // finds 5101.
                    strFilter += "AND A.acvOutlayCode LIKE '%" + SqlEscape(pSearchValue[strColumnName]) + "%' " + Environment.NewLine;
                }

                // acvOutlayName
                strColumnName = "acvOutlayName";
                if (pSearchValue.ContainsKey(strColumnName) && !string.IsNullOrEmpty(pSearchValue[strColumnName]))
                {
                    // acvOutlayName can be searched even though it is not part of the key or the
                    // default order.
                    strFilter += "AND A.acvOutlayName LIKE '%" + SqlEscape(pSearchValue[strColumnName]) + "%' " + Environment.NewLine;
                }
            }

            return strFilter;
        }

        #endregion










        #region InsertData

        public static int InsertData(DataTable pDt)
        {

            // One scope covers the whole loop. If the insert of any row throws, Complete is never
            // reached, and the scope is disposed uncommitted, which rolls back the work enlisted
            // in it.
            using (TransactionScope ts = new TransactionScope())
            {
                Int32 intReturn = 0;

                try
                {
                    // A null table inserts nothing, still completes the scope and returns 0.
                    if (pDt != null)
                    {
                        foreach (DataRow dr in pDt.Rows)
                        {
                            // The counts returned for each row are added up, so the result is the
                            // total the data layer reports.
                            intReturn += DB.SQL.codActKidOutlayCode.InsertData(dr);
                        }
                    }

                    ts.Complete();
                }
                catch (Exception)
                {
                    // Rethrows the same exception with its stack intact; it only passes through
                    // before Complete could run.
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
                    // A null row is a no-op that completes the scope and returns 0.
                    if (pDr != null)
                    {
                        intReturn += DB.SQL.codActKidOutlayCode.InsertData(pDr);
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

        /// <summary>
        /// Forwards a WHERE text built by the caller, with its parameter dictionary and pMoneyField
        /// list, inside one transaction; the four key positions are null.
        /// </summary>
        private static int DeleteAnyData(string pWHERE, Dictionary<string, object> pParameters, string[] pMoneyField)
        {
            using (TransactionScope ts = new TransactionScope())
            {
                int intReturn = 0;

                try
                {
                    intReturn = DB.SQL.codActKidOutlayCode.DeleteData(pWHERE, pParameters, pMoneyField
                                                                          , null, null, null, null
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
              string pacmKidNum
            , string pSubKid
            , int pacvOutlayYear
            , string pacvOutlayCode
            )
        {
            using (TransactionScope ts = new TransactionScope())
            {
                int intReturn = 0;

                try
                {
                    // Deletes by the full key in its own scope and returns the count the data
                    // layer reports.
                    intReturn = DB.SQL.codActKidOutlayCode.DeleteData(null, null, null, pacmKidNum, pSubKid, pacvOutlayYear, pacvOutlayCode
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
              string pacmKidNum
            , string pSubKid
            , int pacvOutlayYear
            )
        {
            using (TransactionScope ts = new TransactionScope())
            {
                int intReturn = 0;

                try
                {
                    // Only kid, sub-kid and year are passed; acvOutlayCode is null.
                    intReturn = DB.SQL.codActKidOutlayCode.DeleteData(null, null, null, pacmKidNum, pSubKid, pacvOutlayYear, null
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

        #region DeleteData - codActKid

        /// <summary>
        /// 刪除卡 - 以FK為條件 - codActKid
        /// </summary>
        /// <param name="pacmKidNum">acmKidNum</param>
        /// <param name="pSubKid">SubKid</param>
        /// <returns>刪除該筆數</returns>
        public static int DeleteData(
              string pacmKidNum
            , string pSubKid
            )
        {
            using (TransactionScope ts = new TransactionScope())
            {
                int intReturn = 0;

                try
                {
                    // Deletes by the parent pair; the year and code positions are null.
                    intReturn = DB.SQL.codActKidOutlayCode.DeleteData(null, null, null, pacmKidNum, pSubKid, null, null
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

        #region DeleteData - FK

        /// <summary>
        /// 刪除卡 - 以FK為條件 - codActKid
        /// </summary>
        /// <param name="pacmKidNum">acmKidNum</param>
        /// <returns>刪除該筆數</returns>
        public static int DeleteData(
              string pacmKidNum
            )
        {
            using (TransactionScope ts = new TransactionScope())
            {
                int intReturn = 0;

                try
                {
                    // Only acmKidNum is passed to the delete.
                    intReturn = DB.SQL.codActKidOutlayCode.DeleteData(null, null, null, pacmKidNum, null, null, null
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

        /// <summary>
        /// Forwards SET and WHERE texts with their parameters and money-field list inside a
        /// transaction; both trailing positions are null.
        /// </summary>
        private static int UpdateAnyData(string pSET, string pWHERE, Dictionary<string, object> pParameters, string[] pMoneyField)
        {
            using (TransactionScope ts = new TransactionScope())
            {
                int intReturn = 0;

                try
                {
                    intReturn = DB.SQL.codActKidOutlayCode.UpdateData(pSET, pWHERE, pParameters, pMoneyField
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
                            // Each row goes in as the last argument, with the SET, WHERE,
                            // parameter and money-field positions null, so the row is the only
                            // input. The counts are summed under one scope, as in InsertData.
                            intReturn += DB.SQL.codActKidOutlayCode.UpdateData(null, null, null, null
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
                        // A null row skips the call and returns 0.
                        intReturn += DB.SQL.codActKidOutlayCode.UpdateData(null, null, null, null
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

        #region SelectDDLData
        /// <summary>
        /// SelectDDLData - codActKidOutlayCode
        /// </summary>
        /// <param name="pacmKidNum">acmKidNum</param>
        /// <param name="pSubKid">SubKid</param>
        /// <param name="pacvOutlayYear">acvOutlayYear</param>
        /// <returns>用於DropDownList的DataTable</returns>
        public static DataTable SelectDDLData(List<string> pacmKidNum, string pSubKid, int pacvOutlayYear)
        {
            // Value is the year and code joined by a colon, for example 2020:5101, and text is the
            // code, a space and the name. Rows sort by value as strings, so 2020:10 comes before
            // 2020:9. The kid list becomes an IN list: ["K1","K2"] gives IN ('K1', 'K2'), and the
            // list must not be null. When pSubKid is empty or null, '' = '' is true and any SubKid
            // matches. The year is placed in the text as an integer.
            return SelectAnyData("CAST(acvOutlayYear AS NVARCHAR) + ':' + acvOutlayCode AS value, acvOutlayCode + ' ' + acvOutlayName AS text, acvOutlayYear, acvOutlayCode, acvOutlayName"
                                , " AND acmKidNum IN ('" + string.Join("', '", pacmKidNum.Select(SqlEscape).ToArray()) + "') " + Environment.NewLine
                                 +  " AND (SubKid='" + SqlEscape(pSubKid) + "' OR '" + SqlEscape(pSubKid) + "'='') " + Environment.NewLine
                                 +  " AND acvOutlayYear=" + pacvOutlayYear + " " + Environment.NewLine
                                ,"value");
        }

        /// <summary>
        /// SelectDDLData - codActKidOutlayCode
        /// </summary>
        /// <param name="pacmKidNum">acmKidNum</param>
        /// <param name="pSubKid">SubKid</param>
        /// <param name="pacvOutlayYear">acvOutlayYear</param>
        /// <returns>用於DropDownList的DataTable</returns>
        public static DataTable SelectDDLData(string pacmKidNum, string pSubKid, int pacvOutlayYear)
        {
            // Wraps the single kid number in a one-element list, giving IN ('K1').
            return SelectDDLData(new List<string>() { pacmKidNum }, pSubKid, pacvOutlayYear);
        }

        /// <summary>
        /// SelectDDLData - codActKidOutlayCode
        /// </summary>
        /// <param name="pacmKidNum">acmKidNum</param>
        /// <param name="pacvOutlayYear">acvOutlayYear</param>
        /// <returns>用於DropDownList的DataTable</returns>
        public static DataTable SelectDDLData(List<string> pacmKidNum, int pacvOutlayYear)
        {
            // string.Empty makes the SubKid test '' = '' true, so sub-kid does not narrow the
            // result.
            return SelectDDLData(pacmKidNum, string.Empty, pacvOutlayYear);
        }

        /// <summary>
        /// SelectDDLData - codActKidOutlayCode
        /// </summary>
        /// <param name="pacmKidNum">acmKidNum</param>
        /// <param name="pacvOutlayYear">acvOutlayYear</param>
        /// <returns>用於DropDownList的DataTable</returns>
        public static DataTable SelectDDLData(string pacmKidNum, int pacvOutlayYear)
        {
            // Goes through the single-string overload and then the list overload, with the same
            // empty SubKid.
            return SelectDDLData(pacmKidNum, string.Empty, pacvOutlayYear);
        }
        #endregion


        #endregion
    }
}
