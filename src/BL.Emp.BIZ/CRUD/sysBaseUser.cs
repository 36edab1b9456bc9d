/*
 * Business-layer wrapper around the data-access class of the same name for the user table. Reads
 * pass straight through, and a search dictionary becomes SQL filter text in which every condition
 * begins with AND. Every write runs inside a TransactionScope. The select helpers call the
 * data-access SelectData with either free-form SELECT, WHERE and ORDER text or, as the last
 * argument, a key. The DataTable overloads of insert and update loop over the rows inside one
 * scope, so a failure on any row rolls back the rows before it. UpdateLeaveData adds or removes a
 * '$$' wrapper around the stored password on every row that has a given employee code.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Collections.Generic;
using System.Collections;
using System.Transactions;
using DB.Emp.DAT;

namespace BL.Emp.BIZ.CRUD
{
    /// <summary>
    /// Stateless: every member is static and the class keeps no fields, so concurrent callers share
    /// nothing here.
    /// </summary>
    public class sysBaseUser
    {
        /// <summary>
        /// 取得資料
        /// </summary>
        /// <param name="pSELECT">查詢欄位</param>
        /// <param name="pWHERE">搜尋條件</param>
        /// <param name="pORDER">排序</param>
        /// <returns>包含來自資料來源之資料行和資料列的 DataTable。</returns>
        private static DataTable SelectAnyData(string pSELECT, string pWHERE, string pORDER)
        {
            // The key argument is null, so the column list, filter and sort text describe the
            // query. Filters built in this class begin with "AND", so they are written to follow
            // an existing condition.
            return DB.Emp.DAT.SQL.sysBaseUser.SelectData(pSELECT, pWHERE, pORDER, null);
        }

        /// <summary>
        /// 取得Key值的資料 pPK_usrNo (PK_usrNo)
        /// </summary>
        /// <param name="pPK_usrNo">(PK_usrNo)</param>
        /// <returns>包含來自資料來源之資料行和資料列的 DataTable。</returns>
        public static DataTable SelectData(int pPK_usrNo)
        {
            // Only the key argument is set; the three text arguments are null and leave the query
            // shape to the data layer.
            return DB.Emp.DAT.SQL.sysBaseUser.SelectData(null, null, null, pPK_usrNo);
        }
        /// <summary>
        /// 取得所有的資料
        /// </summary>
        /// <returns>包含來自資料來源之資料行和資料列的 DataTable。</returns>
        public static DataTable SelectData()
        {
            // All four arguments are null, so neither a filter nor a key is passed to the data
            // layer.
            return DB.Emp.DAT.SQL.sysBaseUser.SelectData(null, null, null, null);
        }

        /// <summary>
        /// 取得空的資料
        /// </summary>
        /// <returns>包含來自資料來源之資料行和資料列的 DataTable。</returns>
        public static DataTable SelectEmptyData()
        {
            // "AND 1=2" is never true, so no rows come back. The filled DataTable still carries
            // the table's columns and their types, which makes it an empty template to fill in.
            return SelectAnyData(null, "AND 1=2", null);
        }

        /// <summary>
        /// 取得空的資料--所有欄位都是string型態
        /// </summary>
        /// <returns>包含來自資料來源之資料行和資料列的 DataTable。</returns>
        public static DataTable SelectEmptyDataByStringType()
        {
            // Changing DataType is allowed here only because the table has no rows; ADO.NET throws
            // if a column that already holds data has its type changed.
            DataTable dt = SelectEmptyData();
            foreach (DataColumn dc in dt.Columns)
            {
                dc.DataType = typeof(string);
            }

            return dt;
        }

        /// <summary>
        /// 取得搜尋結果的資料
        /// </summary>
        /// <param name="pSearchValue">搜尋條件</param>
        /// <returns>包含來自資料來源之資料行和資料列的 DataTable。</returns>
        public static DataTable SelectDataWithSearch(Dictionary<string, string> pSearchValue)
        {
            // Results are sorted by A.PK_usrNo. A null or empty dictionary yields an empty filter,
            // so no extra condition is added. The alias A used in the filter and the sort must
            // match the alias the data layer gives the user table.
            return SelectAnyData(null, GetSearchFilterSQL(pSearchValue), "A.PK_usrNo");
        }

        /// <summary>
        /// 將字串中的單引號跳脫
        /// </summary>
        /// <param name="pValue">字串</param>
        /// <returns>跳脫後的字串</returns>
        private static string EscapeSqlValue(string pValue)
        {
            // Doubles each single quote so that a value placed between quotes stays one SQL string
            // literal, e.g. O'Neil becomes O''Neil; null stays null.
            return pValue == null ? null : pValue.Replace("'", "''");
        }

        /// <summary>
        /// 將搜尋條件的值跳脫
        /// </summary>
        /// <param name="pSearchValue">搜尋條件</param>
        /// <returns>跳脫後的搜尋條件</returns>
        private static Dictionary<string, string> EscapeSearchValue(Dictionary<string, string> pSearchValue)
        {
            // Builds a new dictionary with the caller's comparer, so key lookups below match the
            // same way (for example case-insensitively) and the caller's dictionary is left
            // unchanged.
            Dictionary<string, string> result = new Dictionary<string, string>(pSearchValue.Comparer);
            foreach (KeyValuePair<string, string> item in pSearchValue)
            { result[item.Key] = EscapeSqlValue(item.Value); }

            return result;
        }

        /// <summary>
        /// 取得搜尋Filter的sql
        /// </summary>
        /// <param name="pSearchValue">搜尋條件</param>
        /// <returns>搜尋Filter的sql</returns>
        private static string GetSearchFilterSQL(Dictionary<string, string> pSearchValue)
        {
            // Each key listed below that has a non-empty value adds one condition line, and all
            // conditions are joined with AND. Keys that are not listed are ignored, and so is any
            // value that is null or "".
            string strSQL = "";

            string field = "";
            if (pSearchValue != null && pSearchValue.Count > 0)
            {
                // Reassigning the parameter to the escaped copy means every value concatenated
                // below has already had its quotes doubled exactly once.
                pSearchValue = EscapeSearchValue(pSearchValue);

                // Text fields use LIKE '%value%', a substring match; e.g. {"usrName":"Lee"} adds
                // the line AND A.usrName LIKE '%Lee%'. An integer key is matched as text the same
                // way, so the value 12 matches 12, 112 and 120. Any % or _ inside a value also
                // acts as a LIKE wildcard.
                field = "PK_usrNo";
                if (pSearchValue.ContainsKey(field) && !string.IsNullOrEmpty(pSearchValue[field]))
                { strSQL += "AND A.PK_usrNo LIKE '%" + pSearchValue[field] + "%' " + Environment.NewLine; }

                field = "usrAlias";
                if (pSearchValue.ContainsKey(field) && !string.IsNullOrEmpty(pSearchValue[field]))
                { strSQL += "AND A.usrAlias LIKE '%" + pSearchValue[field] + "%' " + Environment.NewLine; }

                field = "usrPwd";
                if (pSearchValue.ContainsKey(field) && !string.IsNullOrEmpty(pSearchValue[field]))
                { strSQL += "AND A.usrPwd LIKE '%" + pSearchValue[field] + "%' " + Environment.NewLine; }

                field = "usrName";
                if (pSearchValue.ContainsKey(field) && !string.IsNullOrEmpty(pSearchValue[field]))
                { strSQL += "AND A.usrName LIKE '%" + pSearchValue[field] + "%' " + Environment.NewLine; }

                field = "usrUserID";
                if (pSearchValue.ContainsKey(field) && !string.IsNullOrEmpty(pSearchValue[field]))
                { strSQL += "AND A.usrUserID LIKE '%" + pSearchValue[field] + "%' " + Environment.NewLine; }

                field = "payKind";
                if (pSearchValue.ContainsKey(field) && !string.IsNullOrEmpty(pSearchValue[field]))
                { strSQL += "AND A.payKind LIKE '%" + pSearchValue[field] + "%' " + Environment.NewLine; }

                field = "payCode";
                if (pSearchValue.ContainsKey(field) && !string.IsNullOrEmpty(pSearchValue[field]))
                { strSQL += "AND A.payCode LIKE '%" + pSearchValue[field] + "%' " + Environment.NewLine; }
                
                field = "empCode";
                if (pSearchValue.ContainsKey(field) && !string.IsNullOrEmpty(pSearchValue[field]))
                { strSQL += "AND A.empCode LIKE '%" + pSearchValue[field] + "%' " + Environment.NewLine; }

                field = "usrTel";
                if (pSearchValue.ContainsKey(field) && !string.IsNullOrEmpty(pSearchValue[field]))
                { strSQL += "AND A.usrTel LIKE '%" + pSearchValue[field] + "%' " + Environment.NewLine; }

                field = "usrEmail";
                if (pSearchValue.ContainsKey(field) && !string.IsNullOrEmpty(pSearchValue[field]))
                { strSQL += "AND A.usrEmail LIKE '%" + pSearchValue[field] + "%' " + Environment.NewLine; }
                
                field = "usrGroup";
                if (pSearchValue.ContainsKey(field) && !string.IsNullOrEmpty(pSearchValue[field]))
                { strSQL += "AND A.usrGroup LIKE '%" + pSearchValue[field] + "%' " + Environment.NewLine; }

                field = "usrLevel";
                if (pSearchValue.ContainsKey(field) && !string.IsNullOrEmpty(pSearchValue[field]))
                { strSQL += "AND A.usrLevel LIKE '%" + pSearchValue[field] + "%' " + Environment.NewLine; }
                
                field = "usrLoginDTimeS";
                // A date range arrives as two keys with S and E suffixes mapped onto one column: S
                // gives >= and E gives <=, so both bounds are inclusive. Either bound may be given
                // alone. The value is compared as a quoted string, so its format must be one the
                // database can convert to the column's type.
                if (pSearchValue.ContainsKey(field) && !string.IsNullOrEmpty(pSearchValue[field]))
                { strSQL += "AND A.usrLoginDTime >= '" + pSearchValue[field] + "' " + Environment.NewLine; }
                // If the column holds times, an E value with only a date part compares against
                // midnight, so later times on that day fall outside the range.
                field = "usrLoginDTimeE";
                if (pSearchValue.ContainsKey(field) && !string.IsNullOrEmpty(pSearchValue[field]))
                { strSQL += "AND A.usrLoginDTime <= '" + pSearchValue[field] + "' " + Environment.NewLine; }

                field = "usrLogoutDTimeS";
                if (pSearchValue.ContainsKey(field) && !string.IsNullOrEmpty(pSearchValue[field]))
                { strSQL += "AND A.usrLogoutDTime >= '" + pSearchValue[field] + "' " + Environment.NewLine; }
                field = "usrLogoutDTimeE";
                if (pSearchValue.ContainsKey(field) && !string.IsNullOrEmpty(pSearchValue[field]))
                { strSQL += "AND A.usrLogoutDTime <= '" + pSearchValue[field] + "' " + Environment.NewLine; }

                field = "usrDefYear";
                if (pSearchValue.ContainsKey(field) && !string.IsNullOrEmpty(pSearchValue[field]))
                { strSQL += "AND A.usrDefYear LIKE '%" + pSearchValue[field] + "%' " + Environment.NewLine; }

                field = "usrDefMonth";
                if (pSearchValue.ContainsKey(field) && !string.IsNullOrEmpty(pSearchValue[field]))
                { strSQL += "AND A.usrDefMonth LIKE '%" + pSearchValue[field] + "%' " + Environment.NewLine; }

                field = "usrTeamCode";
                if (pSearchValue.ContainsKey(field) && !string.IsNullOrEmpty(pSearchValue[field]))
                { strSQL += "AND A.usrTeamCode LIKE '%" + pSearchValue[field] + "%' " + Environment.NewLine; }

                field = "usrPrnPath";
                if (pSearchValue.ContainsKey(field) && !string.IsNullOrEmpty(pSearchValue[field]))
                { strSQL += "AND A.usrPrnPath LIKE '%" + pSearchValue[field] + "%' " + Environment.NewLine; }

                field = "usrAgentUsrNo";
                if (pSearchValue.ContainsKey(field) && !string.IsNullOrEmpty(pSearchValue[field]))
                { strSQL += "AND A.usrAgentUsrNo LIKE '%" + pSearchValue[field] + "%' " + Environment.NewLine; }
                
                // usrAgentSDate and usrAgentEDate each have their own S/E pair, so limiting both
                // the start and the end of an agent period to one window takes all four keys.
                field = "usrAgentSDateS";
                if (pSearchValue.ContainsKey(field) && !string.IsNullOrEmpty(pSearchValue[field]))
                { strSQL += "AND A.usrAgentSDate >= '" + pSearchValue[field] + "' " + Environment.NewLine; }
                field = "usrAgentSDateE";
                if (pSearchValue.ContainsKey(field) && !string.IsNullOrEmpty(pSearchValue[field]))
                { strSQL += "AND A.usrAgentSDate <= '" + pSearchValue[field] + "' " + Environment.NewLine; }

                field = "usrAgentEDateS";
                if (pSearchValue.ContainsKey(field) && !string.IsNullOrEmpty(pSearchValue[field]))
                { strSQL += "AND A.usrAgentEDate >= '" + pSearchValue[field] + "' " + Environment.NewLine; }
                field = "usrAgentEDateE";
                if (pSearchValue.ContainsKey(field) && !string.IsNullOrEmpty(pSearchValue[field]))
                { strSQL += "AND A.usrAgentEDate <= '" + pSearchValue[field] + "' " + Environment.NewLine; }

                field = "usrStateKind";
                if (pSearchValue.ContainsKey(field) && !string.IsNullOrEmpty(pSearchValue[field]))
                { strSQL += "AND A.usrStateKind LIKE '%" + pSearchValue[field] + "%' " + Environment.NewLine; }
                
                field = "CreateDTimeS";
                if (pSearchValue.ContainsKey(field) && !string.IsNullOrEmpty(pSearchValue[field]))
                { strSQL += "AND A.CreateDTime >= '" + pSearchValue[field] + "' " + Environment.NewLine; }
                field = "CreateDTimeE";
                if (pSearchValue.ContainsKey(field) && !string.IsNullOrEmpty(pSearchValue[field]))
                { strSQL += "AND A.CreateDTime <= '" + pSearchValue[field] + "' " + Environment.NewLine; }

                field = "CreateUser";
                if (pSearchValue.ContainsKey(field) && !string.IsNullOrEmpty(pSearchValue[field]))
                { strSQL += "AND A.CreateUser LIKE '%" + pSearchValue[field] + "%' " + Environment.NewLine; }
                
                field = "ModifyDTimeS";
                if (pSearchValue.ContainsKey(field) && !string.IsNullOrEmpty(pSearchValue[field]))
                { strSQL += "AND A.ModifyDTime >= '" + pSearchValue[field] + "' " + Environment.NewLine; }
                field = "ModifyDTimeE";
                if (pSearchValue.ContainsKey(field) && !string.IsNullOrEmpty(pSearchValue[field]))
                { strSQL += "AND A.ModifyDTime <= '" + pSearchValue[field] + "' " + Environment.NewLine; }

                field = "ModifyUser";
                if (pSearchValue.ContainsKey(field) && !string.IsNullOrEmpty(pSearchValue[field]))
                { strSQL += "AND A.ModifyUser LIKE '%" + pSearchValue[field] + "%' " + Environment.NewLine; }

                // Adding a search field means adding one more block like these, keyed by the exact
                // dictionary key the caller sends and naming the column with the A. prefix.
                field = "depCode";
                if (pSearchValue.ContainsKey(field) && !string.IsNullOrEmpty(pSearchValue[field]))
                { strSQL += "AND A.depCode LIKE '%" + pSearchValue[field] + "%' " + Environment.NewLine; }

                field = "usrLoginIP";
                if (pSearchValue.ContainsKey(field) && !string.IsNullOrEmpty(pSearchValue[field]))
                { strSQL += "AND A.usrLoginIP LIKE '%" + pSearchValue[field] + "%' " + Environment.NewLine; }
                
                field = "ageAgentNo";
                if (pSearchValue.ContainsKey(field) && !string.IsNullOrEmpty(pSearchValue[field]))
                { strSQL += "AND A.ageAgentNo LIKE '%" + pSearchValue[field] + "%' " + Environment.NewLine; }
                
                field = "usrArgPath";
                if (pSearchValue.ContainsKey(field) && !string.IsNullOrEmpty(pSearchValue[field]))
                { strSQL += "AND A.usrArgPath LIKE '%" + pSearchValue[field] + "%' " + Environment.NewLine; }

                field = "usrExpireRemind";
                if (pSearchValue.ContainsKey(field) && !string.IsNullOrEmpty(pSearchValue[field]))
                { strSQL += "AND A.usrExpireRemind LIKE '%" + pSearchValue[field] + "%' " + Environment.NewLine; }

                field = "ageAgentName";
                if (pSearchValue.ContainsKey(field) && !string.IsNullOrEmpty(pSearchValue[field]))
                { strSQL += "AND A.ageAgentName LIKE '%" + pSearchValue[field] + "%' " + Environment.NewLine; }
            }

            // Returns an empty string, never null, when the dictionary was null or empty or no key
            // produced a condition.
            return strSQL;

        }

        /// <summary>
        /// 取得KeyValue的資料 Key: (PK_usrNo)   Value: (usrAlias)
        /// DDL的KeyValue格式要求為Key值是Value，Value值是Text
        /// </summary>
        /// <param name="pPK_usrNo">(PK_usrNo)</param>
        /// <returns>包含來自資料來源之資料行和資料列的 DataTable。</returns>
        public static DataTable SelectDDLData(int pPK_usrNo)
        {
            // value and text are the column names a drop-down binds to. text joins the number and
            // the alias with a space, e.g. 7 and 'admin' give '7 admin'; under SQL Server's
            // default null handling, a NULL usrAlias makes text NULL. The key is an int, so it is
            // concatenated into the filter without quotes.
            return SelectAnyData("CAST(PK_usrNo AS NVARCHAR) AS value, " + "CAST(PK_usrNo AS NVARCHAR) + ' ' + usrAlias AS text", "AND PK_usrNo=" + pPK_usrNo, null);
        }

        /// <summary>
        /// 取得KeyValue的資料
        /// </summary>
        /// <returns>包含來自資料來源之資料行和資料列的 DataTable。</returns>
        public static DataTable SelectDDLData()
        {
            // Same two columns as the keyed overload, but with no filter and no sort, so the rows
            // come back in whatever order the database returns.
            return SelectAnyData("CAST(PK_usrNo AS NVARCHAR) AS value, " + "CAST(PK_usrNo AS NVARCHAR) + ' ' + usrAlias AS text", null, null);
        }

        /// <summary>
        /// 插入資料
        /// </summary>
        /// <returns>受影響的資料數。</returns>
        public static int InsertData(DataTable pDt)
        {
            // All rows share one ambient transaction. If any row's InsertData throws, Complete is
            // never reached, and disposing the scope rolls back the rows inserted before it.
            using (TransactionScope Tran = new TransactionScope())
            {
                int count = 0;
                try
                {
                    // A null table inserts nothing and returns 0, but the empty scope is still
                    // completed.
                    if (pDt != null)
                    {
                        foreach (DataRow dr in pDt.Rows)
                        {
                            // count is the sum of the per-row results from the data layer.
                            count+= DB.Emp.DAT.SQL.sysBaseUser.InsertData(dr);
                        }
                    }

                    Tran.Complete();
                }
                catch (Exception)
                {
                    // This catch only rethrows; the rollback comes from leaving the using block
                    // without calling Complete.
                    throw;
                }

                // Returning inside the using block still disposes the scope, which commits because
                // Complete has already been called.
                return count;
            }

        }

        /// <summary>
        /// 插入單筆資料
        /// </summary>
        /// <returns>受影響的資料數。</returns>
        public static int InsertData(DataRow pDr)
        {
            // A single row gets its own scope as well. With the default options, a
            // TransactionScope joins any ambient transaction the caller already has, so the real
            // commit then depends on the outer scope.
            using (TransactionScope Tran = new TransactionScope())
            {
                int count = 0;
                try
                {
                    if (pDr != null)
                    {
                        count += DB.Emp.DAT.SQL.sysBaseUser.InsertData(pDr);
                    }

                    Tran.Complete();
                }
                catch (Exception)
                {
                    throw;
                }

                return count;
            }
        }



        /// <summary>
        /// 刪除，刪除條件 pWHERE
        /// </summary>
        /// <param name="pWHERE">刪除條件</param>
        /// <param name="pParameters">
        /// sql參數<para></para>
        /// key就是sql的參數，Value就是參數的值<para></para>
        /// ex:Key=@PK_InsDate, Value="2011-01-01"<para></para>
        /// 使用的時機，當日期時間當參數條件的時候</param>
        /// <returns>受影響的資料數。</returns>
        private static int DeleteAnyData(string pWHERE, Dictionary<string, object> pParameters, string[] pMoneyField)
        {
            // The key argument is null, so only the filter text and its parameters describe which
            // rows are deleted. pMoneyField is passed through unchanged.
            using (TransactionScope Tran = new TransactionScope())
            {
                int count = 0;
                try
                {
                    count=DB.Emp.DAT.SQL.sysBaseUser.DeleteData(pWHERE, pParameters, pMoneyField, null);

                    Tran.Complete();
                }
                catch (Exception)
                {
                    throw;
                }

                return count;
            }
            
        }

        /// <summary>
        /// 刪除Key值的資料 pPK_usrNo (PK_usrNo)
        /// </summary>
        /// <param name="pPK_usrNo">(PK_usrNo)</param>
        /// <returns></returns>
        public static int DeleteData(int pPK_usrNo)
        {
            // Same scope pattern as the inserts: the count is returned only after the scope
            // completes, and an exception leaves the delete uncommitted.
            using (TransactionScope Tran = new TransactionScope())
            {
                int count = 0;
                try
                {
                    // The three filter arguments are null and the key alone carries the condition.
                    count = DB.Emp.DAT.SQL.sysBaseUser.DeleteData(null, null, null, pPK_usrNo);
                    Tran.Complete();
                }
                catch (Exception)
                {
                    throw;
                }

                return count;
            }
        }


        
        /// <summary>
        /// 更新資料 pSET 更新的內容 pWHERE 更新條件
        /// </summary>
        /// <param name="pSET">更新內容</param>
        /// <param name="pWHERE">更新條件</param>
        /// <param name="pParameters">sql參數
        /// <para>key就是sql的參數，Value就是參數的值</para>
        /// ex:Key=@PK_InsDate, Value="2011-01-01"
        /// </param>
        /// <returns></returns>
        private static int UpdateAnyData(string pSET, string pWHERE, Dictionary<string, object> pParameters, string[] pMoneyField)
        {
            // pSET is raw SQL for the SET clause and may refer to current column values, as
            // UpdateLeaveData does. The last argument is null, so no DataRow is passed and the
            // text arguments describe the update.
            using (TransactionScope Tran = new TransactionScope())
            {
                int count = 0;
                try
                {
                    count = DB.Emp.DAT.SQL.sysBaseUser.UpdateData(pSET, pWHERE, pParameters, pMoneyField, null);
                    Tran.Complete();
                }
                catch (Exception)
                {
                    throw;
                }

                return count;
            }
        }

        /// <summary>
        /// 更新資料
        /// </summary>
        /// <param name="pDt">資料</param>
        /// <returns></returns>
        public static int UpdateData(DataTable pDt)
        {
            // Each row is passed as the last argument with the text arguments null, so the data
            // layer works from the row itself. One failing row rolls back every row updated before
            // it in this table.
            using (TransactionScope Tran = new TransactionScope())
            {
                int count = 0;
                try
                {
                    if (pDt != null)
                    {
                        foreach (DataRow dr in pDt.Rows)
                        {
                            count += DB.Emp.DAT.SQL.sysBaseUser.UpdateData(null, null, null, null, dr);
                        }
                    }
                    Tran.Complete();
                }
                catch (Exception)
                {
                    throw;
                }

                return count;
            }
        }

        /// <summary>
        /// 更新資料
        /// </summary>
        /// <param name="pDr">資料</param>
        /// <returns></returns>
        public static int UpdateData(DataRow pDr)
        {
            // Same as the table overload but for one row; a null row updates nothing, returns 0
            // and still completes the scope.
            using (TransactionScope Tran = new TransactionScope())
            {
                int count = 0;
                try
                {
                    if (pDr != null)
                    {
                        count += DB.Emp.DAT.SQL.sysBaseUser.UpdateData(null, null, null, null, pDr);
                    }
                    Tran.Complete();
                }
                catch (Exception)
                {
                    throw;
                }

                return count;
            }
        }


        /// <summary>
        /// 更新離職員工密碼，detail有人亂改密碼，所以這邊多一個離職的判斷
        /// </summary>
        /// <param name="psysBaseUser">資料</param>
        /// <param name="pempLeaveFlag">是否離職</param>
        /// <returns></returns>
        public static int UpdateLeaveData(DataModel.sysBaseUser psysBaseUser, bool pempLeaveFlag)
        {
            using (TransactionScope Tran = new TransactionScope())
            {
                int count = 0;
                try
                {
                    // A null model updates nothing and returns 0. A null empCode is escaped to
                    // null and concatenates as empty text, so the filter becomes empCode=''.
                    if (psysBaseUser != null)
                    {
                        // True wraps the password, e.g. abc becomes $$abc$$. The stored value
                        // grows by four characters, so the column needs room for them. All rows
                        // with this empCode are updated, not just one.
                        if (pempLeaveFlag)
                        {
                            // A password already wrapped (the row saved again) is not wrapped twice.
                            count += UpdateAnyData("usrPwd='$$' + usrPwd + '$$'", "AND empCode='" + EscapeSqlValue(psysBaseUser.empCode) + "'" +
                                                                                                Environment.NewLine
                                                                                                + "AND NOT (SUBSTRING(usrPwd, 1, 2)='$$' AND SUBSTRING(usrPwd, LEN(usrPwd)-1, 2)='$$')", null, null);
                        }
                        else
                        {
                            // False reverses the wrap. SUBSTRING from position 3 with length LEN-4
                            // drops two characters from each end, e.g. $$abc$$ (LEN 7) gives
                            // SUBSTRING(usrPwd, 3, 3) = abc. The WHERE condition limits this to
                            // passwords that start and end with $$, so a password that is not
                            // wrapped is left as it is.
                            count += UpdateAnyData("usrPwd=SUBSTRING(usrPwd, 3, LEN(usrPwd)-4)", "AND empCode='" + EscapeSqlValue(psysBaseUser.empCode) + "'" +
                                                                                                Environment.NewLine
                                                                                                + "AND (SUBSTRING(usrPwd, 1, 2)='$$' AND SUBSTRING(usrPwd, LEN(usrPwd)-1, 2)='$$')", null, null);
                        }
                    }  
                    // Completes even when neither branch ran. count holds the result of at most
                    // one UpdateAnyData call.
                    Tran.Complete();
                }
                catch (Exception)
                {
                    throw;
                }

                return count;
            }
            
        }


    }
}
