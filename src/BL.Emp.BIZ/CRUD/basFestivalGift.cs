/*
 * Wraps the SQL.basFestivalGift data-access calls for festival-gift rows, which are keyed by
 * formYearMon, empCode, fgfKind and empBoundYear. The read methods pass either leading parts of
 * that key or a free-form WHERE fragment. SelectDataWithSearch turns a dictionary of search fields
 * into such a fragment through GetSearchFilterSQL. Every insert, update and delete runs inside its
 * own TransactionScope and returns the summed counts reported by the data layer.
 * UpdateEmailFlagData copies a row into the DataModel type, turns it into named parameters, and
 * changes only the fgfEmailFlag column.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Transactions;
using DB.Emp.DAT;
using MyLibrary;
using BL.Emp.BIZ.DataModel;

namespace BL.Emp.BIZ.CRUD
{
    /// <summary>
    /// Holds no fields, so every member is static and no state carries over between calls.
    /// </summary>
    public class basFestivalGift
    {
        #region SelectData
        /// <summary>
        /// Passes the caller's SELECT, WHERE and ORDER fragments and null for all four key
        /// arguments. The shown callers use it only for the empty-schema query and the dictionary
        /// search.
        /// </summary>
        private static DataTable SelectAnyData(string pSELECT, string pWHERE, string pORDER)
        {
            return SQL.basFestivalGift.SelectData(pSELECT, pWHERE, pORDER, null, null, null, null);
        }

        /// <summary>
        /// 取得資料(Primary Key)
        /// </summary>
        public static DataTable SelectData(string pformYearMon,string pempCode,string pfgfKind,string pempBoundYear)
        {
            // The key arguments always go into the last four positions, in this order, with the
            // three fragment arguments left null.
            return SQL.basFestivalGift.SelectData(null, null, null, pformYearMon, pempCode, pfgfKind, pempBoundYear);
        }

        /// <summary>
        /// 取得資料(Primary Key,不含主鍵
        /// </summary>
        public static DataTable SelectData(string pformYearMon,string pempCode,string pfgfKind)
        {
            // Same as the full-key overload but with empBoundYear passed as null. Whether null
            // narrows or widens the match is decided by the data layer.
            return SQL.basFestivalGift.SelectData(null, null, null, pformYearMon, pempCode, pfgfKind, null);
        }

        /// <summary>
        /// 取得資料(Primary Key,不含主鍵
        /// </summary>
        public static DataTable SelectData(string pformYearMon,string pempCode)
        {
            // Passes only the first two key parts; fgfKind and empBoundYear go in as null.
            return SQL.basFestivalGift.SelectData(null, null, null, pformYearMon, pempCode, null, null);
        }

        /// <summary>
        /// 取得資料(Primary Key)
        /// </summary>
        public static DataTable SelectData(string pformYearMon)
        {
            // Passes only formYearMon and nulls for the other three key parts.
            return SQL.basFestivalGift.SelectData(null, null, null, pformYearMon, null, null, null);
        }

        /// <summary>
        /// 取得資料(All)
        /// </summary>
        public static DataTable SelectData()
        {
            // Passes null for every argument, so no fragment or key is supplied.
            return SQL.basFestivalGift.SelectData(null, null, null, null, null,null, null);
        }

        public static DataTable SelectEmptyData()
        {
            // "1=2" is never true, so the table comes back with the query's columns and no rows.
            // The fragment starts with "AND", in the same way as each condition GetSearchFilterSQL
            // builds.
            return SelectAnyData(null, "AND 1=2", null);
        }

        public static DataTable SelectEmptyDataByStringType()
        {
            DataTable lvDt = SelectEmptyData();
            foreach (DataColumn item in lvDt.Columns)
            {
                // ADO.NET allows a column's DataType to change only while the table holds no data,
                // so this works only because SelectEmptyData returns no rows.
                item.DataType = typeof(String);
            }
            return lvDt;
        }

        public static DataTable SelectDataWithSearch(Dictionary<string, string> pSearchValue)
        {
            // DESC applies only to empBoundYear; the first three sort columns stay ascending.
            return SelectAnyData(null, GetSearchFilterSQL(pSearchValue), "A.formYearMon, A.empCode, A.fgfKind, A.empBoundYear DESC");
        }

        private static string GetSafeValue(string pValue)
        {
            // Doubles each single quote, so ab'c becomes ab''c inside the quoted SQL literal it is
            // pasted into. A null value is returned unchanged.
            return pValue == null ? pValue : pValue.Replace("'", "''");
        }

        /// <summary>
        /// Returns "" when the dictionary is null or empty. Otherwise it returns one "AND ..." line
        /// per recognised key whose value is non-empty. Keys it does not list are ignored, and a
        /// key with a null or "" value adds nothing.
        /// </summary>
        private static string GetSearchFilterSQL(Dictionary<string, string> pSearchValue)
        {
            string lvSQL = "";
            string lvColumnName = "";

            if (pSearchValue != null && pSearchValue.Count > 0)
            {
                lvColumnName = "formYearMon";
                if (pSearchValue.ContainsKey(lvColumnName) && !string.IsNullOrEmpty(pSearchValue[lvColumnName]))
                {
                    // Exact match, unlike most of the text fields below, which use LIKE.
                    lvSQL += "AND A.formYearMon = '" + GetSafeValue(pSearchValue[lvColumnName]) + "' " + Environment.NewLine;
                }
                else
                {
                    // default_Year is read only when formYearMon is missing or empty. For example,
                    // {"formYearMon":"", "default_Year":"X"} yields "AND A.formYearMon = 'X'".
                    // When both are set, default_Year is ignored.
                    lvColumnName = "default_Year";
                    if (pSearchValue.ContainsKey(lvColumnName) && !string.IsNullOrEmpty(pSearchValue[lvColumnName]))
                    {
                        lvSQL += "AND A.formYearMon = '" + GetSafeValue(pSearchValue[lvColumnName]) + "' " + Environment.NewLine;
                    }
                }

                lvColumnName = "empCode";
                if (pSearchValue.ContainsKey(lvColumnName) && !string.IsNullOrEmpty(pSearchValue[lvColumnName]))
                {
                    // Substring match: the value "12" matches any empCode containing 12.
                    // GetSafeValue escapes only quotes, so any % or _ in the value keeps its LIKE
                    // meaning.
                    lvSQL += "AND A.empCode LIKE '%" + GetSafeValue(pSearchValue[lvColumnName]) + "%' " + Environment.NewLine;
                }

                lvColumnName = "fgfKind";
                if (pSearchValue.ContainsKey(lvColumnName) && !string.IsNullOrEmpty(pSearchValue[lvColumnName]))
                {
                    // ISNULL maps a NULL fgfKind to '0', so searching for '0' also returns rows
                    // that have no kind.
                    lvSQL += "AND ISNULL(A.fgfKind, '0') = '" + GetSafeValue(pSearchValue[lvColumnName]) + "' " + Environment.NewLine;
                }

                lvColumnName = "fgfMoney";
                if (pSearchValue.ContainsKey(lvColumnName) && !string.IsNullOrEmpty(pSearchValue[lvColumnName]))
                {
                    // The value is matched as a text pattern, so a search of "5" matches every
                    // amount containing the digit 5.
                    lvSQL += "AND A.fgfMoney LIKE '%" + GetSafeValue(pSearchValue[lvColumnName]) + "%' " + Environment.NewLine;
                }

                lvColumnName = "fgfTax";
                if (pSearchValue.ContainsKey(lvColumnName) && !string.IsNullOrEmpty(pSearchValue[lvColumnName]))
                {
                    lvSQL += "AND A.fgfTax LIKE '%" + GetSafeValue(pSearchValue[lvColumnName]) + "%' " + Environment.NewLine;
                }

                lvColumnName = "fgfMemo";
                if (pSearchValue.ContainsKey(lvColumnName) && !string.IsNullOrEmpty(pSearchValue[lvColumnName]))
                {
                    lvSQL += "AND A.fgfMemo LIKE '%" + GetSafeValue(pSearchValue[lvColumnName]) + "%' " + Environment.NewLine;
                }

                lvColumnName = "empBoundYear";
                if (pSearchValue.ContainsKey(lvColumnName) && !string.IsNullOrEmpty(pSearchValue[lvColumnName]))
                {
                    lvSQL += "AND A.empBoundYear LIKE '%" + GetSafeValue(pSearchValue[lvColumnName]) + "%' " + Environment.NewLine;
                }

                lvColumnName = "empYearMon";
                if (pSearchValue.ContainsKey(lvColumnName) && !string.IsNullOrEmpty(pSearchValue[lvColumnName]))
                {
                    lvSQL += "AND A.empYearMon LIKE '%" + GetSafeValue(pSearchValue[lvColumnName]) + "%' " + Environment.NewLine;
                }

                lvColumnName = "SalaryCode";
                if (pSearchValue.ContainsKey(lvColumnName) && !string.IsNullOrEmpty(pSearchValue[lvColumnName]))
                {
                    lvSQL += "AND A.SalaryCode LIKE '%" + GetSafeValue(pSearchValue[lvColumnName]) + "%' " + Environment.NewLine;
                }

                // The S and E keys form an inclusive range on empRemitDate. Either bound can be
                // given alone, and the value is sent as a quoted literal for the server to
                // convert.
                lvColumnName = "empRemitDateS";
                if (pSearchValue.ContainsKey(lvColumnName) && !string.IsNullOrEmpty(pSearchValue[lvColumnName]))
                {
                    lvSQL += "AND A.empRemitDate >= '" + GetSafeValue(pSearchValue[lvColumnName]) + "' " + Environment.NewLine;
                }

                lvColumnName = "empRemitDateE";
                if (pSearchValue.ContainsKey(lvColumnName) && !string.IsNullOrEmpty(pSearchValue[lvColumnName]))
                {
                    lvSQL += "AND A.empRemitDate <= '" + GetSafeValue(pSearchValue[lvColumnName]) + "' " + Environment.NewLine;
                }

                lvColumnName = "empRemitNo";
                if (pSearchValue.ContainsKey(lvColumnName) && !string.IsNullOrEmpty(pSearchValue[lvColumnName]))
                {
                    lvSQL += "AND A.empRemitNo LIKE '%" + GetSafeValue(pSearchValue[lvColumnName]) + "%' " + Environment.NewLine;
                }

                lvColumnName = "empRemitbat";
                if (pSearchValue.ContainsKey(lvColumnName) && !string.IsNullOrEmpty(pSearchValue[lvColumnName]))
                {
                    lvSQL += "AND A.empRemitbat LIKE '%" + GetSafeValue(pSearchValue[lvColumnName]) + "%' " + Environment.NewLine;
                }

                lvColumnName = "fgfEmailFlag";
                if (pSearchValue.ContainsKey(lvColumnName) && !string.IsNullOrEmpty(pSearchValue[lvColumnName]))
                {
                    // Same NULL-as-'0' rule as fgfKind, so searching '0' includes rows whose flag
                    // was never set.
                    lvSQL += "AND ISNULL(A.fgfEmailFlag, '0') = '" + GetSafeValue(pSearchValue[lvColumnName]) + "' " + Environment.NewLine;
                }
                
                // CreateDTimeS and CreateDTimeE give an inclusive range on CreateDTime; either one
                // alone leaves that side open.
                lvColumnName = "CreateDTimeS";
                if (pSearchValue.ContainsKey(lvColumnName) && !string.IsNullOrEmpty(pSearchValue[lvColumnName]))
                {
                    lvSQL += "AND A.CreateDTime >= '" + GetSafeValue(pSearchValue[lvColumnName]) + "' " + Environment.NewLine;
                }

                lvColumnName = "CreateDTimeE";
                if (pSearchValue.ContainsKey(lvColumnName) && !string.IsNullOrEmpty(pSearchValue[lvColumnName]))
                {
                    lvSQL += "AND A.CreateDTime <= '" + GetSafeValue(pSearchValue[lvColumnName]) + "' " + Environment.NewLine;
                }

                lvColumnName = "CreateUser";
                if (pSearchValue.ContainsKey(lvColumnName) && !string.IsNullOrEmpty(pSearchValue[lvColumnName]))
                {
                    lvSQL += "AND A.CreateUser LIKE '%" + GetSafeValue(pSearchValue[lvColumnName]) + "%' " + Environment.NewLine;
                }

                // Same inclusive S/E range pattern, applied to ModifyDTime.
                lvColumnName = "ModifyDTimeS";
                if (pSearchValue.ContainsKey(lvColumnName) && !string.IsNullOrEmpty(pSearchValue[lvColumnName]))
                {
                    lvSQL += "AND A.ModifyDTime >= '" + GetSafeValue(pSearchValue[lvColumnName]) + "' " + Environment.NewLine;
                }

                lvColumnName = "ModifyDTimeE";
                if (pSearchValue.ContainsKey(lvColumnName) && !string.IsNullOrEmpty(pSearchValue[lvColumnName]))
                {
                    lvSQL += "AND A.ModifyDTime <= '" + GetSafeValue(pSearchValue[lvColumnName]) + "' " + Environment.NewLine;
                }

                lvColumnName = "ModifyUser";
                if (pSearchValue.ContainsKey(lvColumnName) && !string.IsNullOrEmpty(pSearchValue[lvColumnName]))
                {
                    lvSQL += "AND A.ModifyUser LIKE '%" + GetSafeValue(pSearchValue[lvColumnName]) + "%' " + Environment.NewLine;
                }
            }

            // Conditions are appended in a fixed order, so the same dictionary always gives the
            // same text.
            return lvSQL;
        }
        #endregion

        #region InsertData
        /// <summary>
        /// 新增資料Table
        /// </summary>
        public static int InsertData(DataTable pDt)
        {
            // All rows share one scope. If any insert throws, Complete is never reached and
            // disposing the scope rolls back the earlier rows too. A null table inserts nothing,
            // returns 0 and still completes the scope.
            using (TransactionScope scope = new TransactionScope())
            {
                int number = 0;
                try
                {
                    if (pDt != null)
                    {
                        foreach (DataRow item in pDt.Rows)
                        {
                            // Each call's count is added, so the result is the total across all
                            // rows.
                            number += SQL.basFestivalGift.InsertData(item);
                        }
                    }
                    scope.Complete();
                }
                catch (Exception)
                {
                    // A bare throw rethrows with the original stack trace; the catch adds no
                    // handling of its own.
                    throw;
                }
                return number;
            }
        }

        /// <summary>
        /// 新增資料DataRow
        /// </summary>
        public static int InsertData(DataRow pDr)
        {
            // A new TransactionScope with default options joins any ambient transaction, so
            // calling this from inside another scope makes the insert part of that outer
            // transaction.
            using (TransactionScope scope = new TransactionScope())
            {
                int number = 0;
                try
                {
                    // A null row inserts nothing and returns 0.
                    if (pDr != null)
                    {
                        number += SQL.basFestivalGift.InsertData(pDr);
                    }
                    scope.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
                return number;
            }
        }
        #endregion

        #region DeleteAnyDate
        /// <summary>
        /// Forwards a caller-built WHERE fragment, its named parameters and the money-field list,
        /// with nulls in the four key positions.
        /// </summary>
        private static int DeleteAnyData(string pWHERE, Dictionary<string, object> pParameters, string[] pMoneyField)
        {
            using (TransactionScope scope = new TransactionScope())
            {
                int number = 0;
                try
                {
                    number = SQL.basFestivalGift.DeleteData(pWHERE, pParameters, pMoneyField, null, null, null, null);
                    scope.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
                return number;
            }
        }
        #endregion

        #region DeleteData
        /// <summary>
        /// 依照Primary Key刪除資料
        /// </summary>
        public static int DeleteData(string pformYearMon,string pempCode,string pfgfKind,string pempBoundYear)
        {
            // Deletes by the full four-part key and returns the count the data layer reports. The
            // Primary Key overload for SelectData reads the same key set.
            using (TransactionScope scope = new TransactionScope())
            {
                int number = 0;
                try
                {
                    number = SQL.basFestivalGift.DeleteData(null, null,null, pformYearMon, pempCode,pfgfKind,pempBoundYear);
                    scope.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
                return number;
            }
        }

        /// <summary>
        /// 依照Primary Key刪除資料,不含主鍵
        /// </summary>
        public static int DeleteData(string pformYearMon,string pempCode,string pfgfKind)
        {
            // Leaves empBoundYear null, matching the three-part SelectData overload, so what gets
            // deleted depends on how the data layer treats the null key.
            using (TransactionScope scope = new TransactionScope())
            {
                int number = 0;
                try
                {
                    number = SQL.basFestivalGift.DeleteData(null, null,null, pformYearMon, pempCode,pfgfKind,null);
                    scope.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
                return number;
            }
        }

        /// <summary>
        /// 依照Primary Key刪除資料
        /// </summary>
        public static int DeleteData(string pformYearMon,string pempCode)
        {
            // Only formYearMon and empCode are passed; fgfKind and empBoundYear are null.
            using (TransactionScope scope = new TransactionScope())
            {
                int number = 0;
                try
                {
                    number = SQL.basFestivalGift.DeleteData(null, null,null, pformYearMon, pempCode,null,null);
                    scope.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
                return number;
            }
        }

        /// <summary>
        /// 依照Primary Key刪除資料
        /// </summary>
        public static int DeleteData(string pformYearMon)
        {
            // Only formYearMon is passed, so the range deleted is as wide as the data layer's
            // handling of the three null keys allows.
            using (TransactionScope scope = new TransactionScope())
            {
                int number = 0;
                try
                {
                    number = SQL.basFestivalGift.DeleteData(null, null,null, pformYearMon, null,null,null);
                    scope.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
                return number;
            }
        }

        #endregion

        #region UpdateData
        /// <summary>
        /// The caller supplies the SET fragment; the data row argument is null, so the columns come
        /// from pSET and pParameters.
        /// </summary>
        private static int UpdateAnyData(string pSET, string pWHERE, Dictionary<string, object> pParameters, string[] pMoneyField)
        {
            using (TransactionScope scope = new TransactionScope())
            {
                int number = 0;
                try
                {
                    number = SQL.basFestivalGift.UpdateData(pSET, pWHERE, pParameters, pMoneyField, null);
                    scope.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
                return number;
            }
        }

        /// <summary>
        /// 更新資料DataTable
        /// </summary>
        public static int UpdateData(DataTable pDt)
        {
            // Each row is sent as the last argument with no SET, WHERE or parameters, so the data
            // layer works out the update from the row itself. Every row is committed or none is.
            using (TransactionScope scope = new TransactionScope())
            {
                int number = 0;
                try
                {
                    if (pDt != null)
                    {
                        foreach (DataRow lvDr in pDt.Rows)
                        {
                            number += SQL.basFestivalGift.UpdateData(null, null, null, null, lvDr);
                        }
                    }
                    scope.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
                return number;
            }
        }

        /// <summary>
        /// 更新資料DataRow
        /// </summary>
        public static int UpdateData(DataRow pDr)
        {
            using (TransactionScope scope = new TransactionScope())
            {
                int number = 0;
                try
                {
                    if (pDr != null)
                    {
                        // A null row updates nothing and returns 0.
                        number += SQL.basFestivalGift.UpdateData(null, null, null, null, pDr);
                    }
                    scope.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
                return number;
            }
        }

        #endregion

        public static DataTable SelectSendMailListData()
        {
            // Passes straight through; which rows count as the mail list is decided in the data
            // layer.
            return SQL.basFestivalGift.SelectSendMailListData();
        }

        /// <summary>
        /// Each row goes through the DataRow overload, whose own scope joins this one. If any row
        /// fails, the whole batch rolls back, including rows already flagged.
        /// </summary>
        public static int UpdateEmailFlagData(DataTable pDt)
        {
            using (TransactionScope scope = new TransactionScope())
            {
                int number = 0;
                try
                {
                    if (pDt != null)
                    {
                        foreach (DataRow lvDr in pDt.Rows)
                        {
                            number += UpdateEmailFlagData(lvDr);
                        }
                    }
                    scope.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
                return number;
            }
        }

        public static int UpdateEmailFlagData(DataRow pDr)
        {
            using (TransactionScope scope = new TransactionScope())
            {
                int number = 0;
                try
                {
                    if (pDr != null)
                    {
                        // The row is copied into the data model before any parameters are built,
                        // so the parameter values come from the model, not directly from the row.
                        DataModel.basFestivalGift lvDataModel = new DataModel.basFestivalGift();
                        lvDataModel.SetValue(pDr);
                        Dictionary<string, object> lvParameters = new Dictionary<string, object>();
                        // Extension method that fills the dictionary from the model's values; the
                        // second argument is passed as true here.
                        lvParameters.SetValue(lvDataModel, true);
                        // Only fgfEmailFlag is set. No WHERE fragment is passed, so which row is
                        // changed depends on how the data layer uses the parameters just built.
                        number += UpdateAnyData("fgfEmailFlag=@fgfEmailFlag", null, lvParameters, null);
                    }
                    scope.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
                return number;
            }
        }
    }
}
