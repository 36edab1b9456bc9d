/*
 * Thin business-layer wrappers around the data-layer class aliased as basEmpRPData_SQL, for
 * employee evaluation records. Each public method fills in that class's positional arguments, and
 * null stands for a filter that is not applied. Read methods return the DataTable unchanged.
 * Search methods first build an AND-prefixed condition string from a dictionary of field values.
 * Write methods run inside a TransactionScope, so a batch overload that wraps its per-row calls in
 * its own scope commits or rolls back all rows together. UpdateEmailFlagData(DataTable) has no
 * outer scope and commits row by row.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using DB.Emp.DAT;
using System.Transactions;
using MyLibrary;

using DB.Emp.DAT.SQL;
using basEmpRPData_SQL = DB.Emp.DAT.SQL.basEmpRPData;
using BL.Emp.BIZ.DataModel;

namespace BL.Emp.BIZ.CRUD
{
    /// <summary>
    /// basEmpRPData_BIZ
    /// </summary>
    public class basEmpRPData
    {
        /// <summary>
        /// 依照员工代号、考核日期、考核分类，获取员工考核记录的人事数据-分组
        /// </summary>
        /// <param name="pempCode"></param>
        /// <param name="pRPDate"></param>
        /// <param name="pRPGroupNo"></param>
        /// <returns>DataTable</returns>
        public static DataTable SelectGroupData(string pempCode, DateTime pRPDate, string pRPGroupNo)
        {
            // Uses the same six-slot shape as SelectData in SelectAnyData: three leading nulls for
            // the select, where and order text, then employee code, date and group number.
            return basEmpRPData_SQL.SelectGroupData(null, null, null, pempCode, pRPDate, pRPGroupNo);
        }
        /// <summary>
        /// 獎懲統計報表
        /// </summary>
        /// <param name="pempCode"></param>
        /// <param name="pRPDate"></param>
        /// <returns></returns>
        public static DataTable SelectGroupData(string pempCode, DateTime pRPDate)
        {
            // Same call as the three-key overload, except the group-number slot is null, so only
            // employee code and date are passed.
            return basEmpRPData_SQL.SelectGroupData(null, null, null, pempCode, pRPDate, null);
        }

        /// <summary>
        /// 報表刪除條件
        /// </summary>
        /// <param name="pempCode"></param>
        /// <returns></returns>
        public static DataTable SelectGroupData(string pempCode)
        {
            // Only the employee code is passed; the date and group slots stay null.
            return basEmpRPData_SQL.SelectGroupData(null, null, null, pempCode, null, null);
        }

        /// <summary>
        /// 依照Join的条件，获取相对应的人事数据-分组
        /// </summary>
        /// <returns>DataTable</returns>
        public static DataTable SelectGroupData()
        {
            // Every slot is null, so no key value reaches the data layer.
            return basEmpRPData_SQL.SelectGroupData(null, null, null, null, null, null);
        }

        /// <summary>
        /// 依照员工代号、考核分类，获取员工考核记录及考核类别代号关联档的人事数据
        /// </summary>
        /// <param name="pempCode"></param>
        /// <param name="pRPGroupNo"></param>
        /// <returns>DataTable</returns>
        public static DataTable SelectCodExtData(string pempCode, string pRPGroupNo)
        {
            // Five slots here: three leading nulls, then employee code and group number.
            return basEmpRPData_SQL.SelectCodExtData(null, null, null, pempCode, pRPGroupNo);
        }
        /// <summary>
        /// 依照Join的条件，获取员工考核记录及考核类别代号关联档的人事数据
        /// </summary>
        /// <returns>DataTable</returns>
        public static DataTable SelectCodExtData()
        {
            return basEmpRPData_SQL.SelectCodExtData(null, null, null, null, null);
        }

        /// <summary>
        /// 郵件傳送清單
        /// </summary>
        /// <returns></returns>
        public static DataTable SelectSendMailListData()
        {
            // Parameterless data-layer overload; any default filtering happens there.
            return basEmpRPData_SQL.SelectSendMailListData();
        }

        /// <summary>
        /// 郵件傳送清單
        /// </summary>
        /// <returns></returns>
        public static DataTable SelectSendMailListData(string empNum, string empName,
            string dptCode, string RPCode, string leaveFlag)
        {
            // The five filter strings are forwarded as received, with no escaping or empty-string
            // handling in this layer.
            return basEmpRPData_SQL.SelectSendMailListData(empNum, empName, dptCode, RPCode, leaveFlag);
        }

        /// <summary>
        /// 獲取郵件狀態下拉資料清單
        /// </summary>
        /// <returns></returns>
        public static DataTable SelectDDLcodClassData()
        {
            // Three nulls, so no condition text is supplied for the drop-down source.
            return basEmpRPData_SQL.SelectDDLcodClassData(null, null, null);
        }

        /// <summary>
        /// 依照Key，存入考績人事資料
        /// </summary>
        /// <param name="pDt"></param>
        /// <returns>int</returns>
        public static int UpdateEmailFlagData(DataTable pDt)
        {

            // Accumulates only the results of rows whose update returned normally; skipped rows
            // add nothing.
            int count = 0;

            try
            {
                // A null table returns 0 without touching the database.
                if (pDt != null)
                {
                    foreach (DataRow item in pDt.Rows)
                    {
                        try
                        {
                            // No TransactionScope surrounds this loop, so each row's own scope
                            // commits on its own. A later failing row does not undo rows already
                            // written.
                            count += UpdateEmailFlagData(item);
                        }
                        catch (System.Data.SqlClient.SqlException sqle)
                        {
                            // A 3609 error drops just that row and the loop moves on to the next
                            // one; any other SqlException number stops the loop and propagates.
                            if (sqle.Number == 3609)//3609表示Transaction Expect，即查无此资料故Update不成功
                            {
                            }
                            else
                            {
                                throw;
                            }
                        }


                    }
                }

                return count;
            }
            catch (Exception ex)
            {
                // Rethrows with the original stack trace intact, so callers see the data-layer
                // exception unchanged.
                throw;
            }
        }


        /// <summary>
        /// 依照Key，存入考績人事資料
        /// </summary>
        /// <param name="pDr"></param>
        /// <returns>int</returns>
        public static int UpdateEmailFlagData(DataRow pDr)
        {
            // UpdateAnyData opens its own scope with the default Required option, so it joins this
            // ambient transaction rather than starting a separate one.
            using (TransactionScope scope = new TransactionScope())
            {
                int count = 0;
                try
                {
                    if (pDr != null)
                    {
                        //先DataRowToModel转DataModel
                        DataModel.basEmpRPData objbasEmpRPData = new DataModel.basEmpRPData();
                        // Copies the row's column values into the data model, and the model then
                        // becomes the source of the parameter dictionary.
                        objbasEmpRPData.SetValue(pDr);

                        //调用Update（Dictionary）来进行
                        Dictionary<string, object> parameters = new Dictionary<string, object>();
                        // Fills the parameter dictionary from the model's properties; the
                        // @RPEmailFlag placeholder in the SET text must find its value here.
                        parameters.SetValue(objbasEmpRPData, true);

                        string[] moneyField = null;

                        // Only RPEmailFlag is named in the SET clause, so other row values reach
                        // the data layer only as parameters. The WHERE text and money-field list
                        // are passed as null.
                        count += UpdateAnyData("RPEmailFlag=@RPEmailFlag", null, parameters, moneyField);
                    }
                    // Reached only when no exception was thrown. A null row still completes the
                    // empty scope and returns 0.
                    scope.Complete();
                }
                catch (Exception ex)
                {
                    throw;
                }
                return count;
            }
        }
        /// <summary>
        /// 依SQL参数获取SQL命令接收的部分
        /// </summary>
        /// <param name="pSELECT"></param>
        /// <param name="pWHERE"></param>
        /// <param name="pORDER"></param>
        /// <returns>DataTable</returns>
        static DataTable SelectAnyData(string pSELECT, string pWHERE, string pORDER)
        {
            // Fills the three text slots and leaves all key slots null, so the caller's WHERE and
            // ORDER strings are the only filters.
            return basEmpRPData_SQL.SelectData(pSELECT, pWHERE, pORDER, null, null, null);
        }
        /// <summary>
        /// 依照員工代號、考核日期及考核代號，獲取員工考核記錄的人事數據
        /// </summary>
        /// <param name="pempCode"></param>
        /// <param name="pRPDate"></param>
        /// <param name="pRPCode"></param>
        /// <returns>DataTable</returns>
        public static DataTable SelectData(string pempCode, DateTime pRPDate, string pRPCode)
        {
            // All three key slots are filled, which gives the narrowest match of the SelectData
            // overloads.
            return basEmpRPData_SQL.SelectData(null, null, null, pempCode, pRPDate, pRPCode);
        }
        /// <summary>
        /// 依照Join的条件，获取员工考核记录的人事数据
        /// </summary>
        /// <param name="pempCode"></param>
        /// <param name="pRPDate"></param>
        /// <returns>DataTable</returns>
        public static DataTable SelectData(string pempCode, DateTime pRPDate)
        {
            // The code slot is null, so only employee code and date are supplied.
            return basEmpRPData_SQL.SelectData(null, null, null, pempCode, pRPDate, null);
        }

        /// <summary>
        /// 依照Join的条件，获取员工考核记录的人事数据
        /// </summary>
        /// <param name="pempCode"></param>
        /// <returns>DataTable</returns>
        public static DataTable SelectData(string pempCode)
        {
            // Only the employee code is supplied.
            return basEmpRPData_SQL.SelectData(null, null, null, pempCode, null, null);
        }

        /// <summary>
        /// 依照Join的条件，获取员工考核记录的人事数据
        /// </summary>
        /// <returns>DataTable</returns>
        public static DataTable SelectData()
        {
            // Every slot is null; no key or condition text is supplied.
            return basEmpRPData_SQL.SelectData(null, null, null, null, null, null);
        }

        /// <summary>
        /// 获取员工考核记录的空数据，可用来当作新增时预设的DataTable，或是Update时要更新的栏位。
        /// 要预设值的话不可以设Unique，Key，约束条件，以及主键，否则会发生错误。
        /// <para>透過資料庫獲取資料的結構，但沒有任何資料</para>
        /// <para>若資料有Key值，則要特別把他排除，否則會發生存取異常失敗</para>
        /// </summary>
        /// <returns>DataTable</returns>
        public static DataTable SelectEmptyData()
        {
            // The condition 1=2 is never true, so the query returns the table's columns with zero
            // rows.
            return SelectAnyData(null, "AND 1=2", null);
        }

        /// <summary>
        /// 获取员工考核记录的空数据，可用来当作新增时预设的DataTable，并把栏位类型换成String Type。
        /// <para>透過資料庫獲取資料的結構，但沒有任何資料</para>
        /// <para>與 basEmpRPData.SelectEmptyData()的差別在於，此類型可以把資料結構轉換成字串的類型，用於存放如身份證字號、0開頭的數字內容</para>
        /// <para>若資料有Key值，則要特別把他排除，否則會發生存取異常失敗</para>
        /// </summary>
        /// <returns>DataTable</returns>
        public static DataTable SelectEmptyDataByStringType()
        {
            DataTable dt = SelectEmptyData();
            // DataColumn.DataType can only be changed while the column holds no data. Because
            // SelectEmptyData returns no rows, each column can be switched.
            foreach (DataColumn column in dt.Columns)
            {
                // After this, values such as numbers with leading zeros keep their exact text when
                // added to the table.
                column.DataType = typeof(string);
            }
            return dt;
        }

        /// <summary>
        /// Search for basEmpRPData
        /// </summary>
        /// <param name="pSearchValue">Search values keyed by field name</param>
        /// <returns>basEmpRPData DataTable</returns>
        public static DataTable SelectDataWithSearch(Dictionary<string, string> pSearchValue)
        {
            // DESC binds only to A.RPCode, so results sort by employee code and date ascending,
            // then code descending within the same employee and date.
            return SelectAnyData(null, GetSearchFilterSQL(pSearchValue), "A.empCode, A.RPDate, A.RPCode DESC");
        }

        /// <summary>
        /// 将字串中的单引号转义，用于SQL字串常量
        /// </summary>
        /// <param name="pValue"></param>
        /// <returns></returns>
        static string EscapeSqlValue(string pValue)
        {
            // Doubles every single quote so the value stays inside its quoted literal; for example
            // O'N becomes O''N. A null value is returned as null.
            return pValue == null ? pValue : pValue.Replace("'", "''");
        }

        /// <summary>
        /// SQL condition
        /// </summary>
        /// <param name="pSearchValue"></param>
        /// <returns></returns>
        static string GetSearchFilterSQL(Dictionary<string, string> pSearchValue)
        {
            // Keeps the same AND-prefixed fragment form as the "AND 1=2" string in
            // SelectEmptyData, since both reach the same pWHERE slot of SelectData.
            string wheresql = "";
            string searchKey = "";
            // A null or empty dictionary yields an empty string, so SelectDataWithSearch then
            // applies no extra condition.
            if (pSearchValue != null && pSearchValue.Count > 0)
            {//pSearchValue
                #region

                searchKey = "empCode";
                // Keys absent from the dictionary and keys with null or empty values are both
                // skipped. Keys not listed in this method are ignored.
                if (pSearchValue.ContainsKey(searchKey) && !string.IsNullOrEmpty(pSearchValue[searchKey]))
                {//1
                    // Text fields use a contains match: empCode O'N produces "AND A.empCode LIKE
                    // '%O''N%' " followed by a newline.
                    wheresql += "AND A.empCode LIKE '%" + EscapeSqlValue(pSearchValue[searchKey]) + "%' " + Environment.NewLine;
                }
                searchKey = "RPDateS";
                if (pSearchValue.ContainsKey(searchKey) && !string.IsNullOrEmpty(pSearchValue[searchKey]))
                {//1
                    // Keys ending in S and E form an inclusive range. S adds >= and E adds <=, and
                    // either bound can be given alone.
                    wheresql += "AND A.RPDate >= '" + EscapeSqlValue(pSearchValue[searchKey]) + "' " + Environment.NewLine;
                }
                searchKey = "RPDateE";
                if (pSearchValue.ContainsKey(searchKey) && !string.IsNullOrEmpty(pSearchValue[searchKey]))
                {//1
                    // The value is compared as a quoted literal exactly as entered; no date
                    // parsing or format check happens in this layer.
                    wheresql += "AND A.RPDate <= '" + EscapeSqlValue(pSearchValue[searchKey]) + "' " + Environment.NewLine;
                }
                searchKey = "RPCode";
                if (pSearchValue.ContainsKey(searchKey) && !string.IsNullOrEmpty(pSearchValue[searchKey]))
                {//1
                    wheresql += "AND A.RPCode LIKE '%" + EscapeSqlValue(pSearchValue[searchKey]) + "%' " + Environment.NewLine;
                }
                searchKey = "RPKind";
                if (pSearchValue.ContainsKey(searchKey) && !string.IsNullOrEmpty(pSearchValue[searchKey]))
                {//1
                    wheresql += "AND A.RPKind LIKE '%" + EscapeSqlValue(pSearchValue[searchKey]) + "%' " + Environment.NewLine;
                }
                searchKey = "RPGroupNo";
                if (pSearchValue.ContainsKey(searchKey) && !string.IsNullOrEmpty(pSearchValue[searchKey]))
                {//1
                    // Numeric-looking fields such as RPMoney and RPCount below also use LIKE, so a
                    // value matches anywhere in the field, not by equality.
                    wheresql += "AND A.RPGroupNo LIKE '%" + EscapeSqlValue(pSearchValue[searchKey]) + "%' " + Environment.NewLine;
                }
                searchKey = "RPMoney";
                if (pSearchValue.ContainsKey(searchKey) && !string.IsNullOrEmpty(pSearchValue[searchKey]))
                {//1
                    wheresql += "AND A.RPMoney LIKE '%" + EscapeSqlValue(pSearchValue[searchKey]) + "%' " + Environment.NewLine;
                }
                searchKey = "RPMemo";
                if (pSearchValue.ContainsKey(searchKey) && !string.IsNullOrEmpty(pSearchValue[searchKey]))
                {//1
                    wheresql += "AND A.RPMemo LIKE '%" + EscapeSqlValue(pSearchValue[searchKey]) + "%' " + Environment.NewLine;
                }
                searchKey = "RPCount";
                if (pSearchValue.ContainsKey(searchKey) && !string.IsNullOrEmpty(pSearchValue[searchKey]))
                {//1
                    wheresql += "AND A.RPCount LIKE '%" + EscapeSqlValue(pSearchValue[searchKey]) + "%' " + Environment.NewLine;
                }
                searchKey = "RPDay";
                if (pSearchValue.ContainsKey(searchKey) && !string.IsNullOrEmpty(pSearchValue[searchKey]))
                {//1
                    wheresql += "AND A.RPDay LIKE '%" + EscapeSqlValue(pSearchValue[searchKey]) + "%' " + Environment.NewLine;
                }
                searchKey = "RPClassCode";
                if (pSearchValue.ContainsKey(searchKey) && !string.IsNullOrEmpty(pSearchValue[searchKey]))
                {//1
                    wheresql += "AND A.RPClassCode LIKE '%" + EscapeSqlValue(pSearchValue[searchKey]) + "%' " + Environment.NewLine;
                }
                searchKey = "RPPay";
                if (pSearchValue.ContainsKey(searchKey) && !string.IsNullOrEmpty(pSearchValue[searchKey]))
                {//1
                    wheresql += "AND A.RPPay LIKE '%" + EscapeSqlValue(pSearchValue[searchKey]) + "%' " + Environment.NewLine;
                }
                searchKey = "RPMagPay";
                if (pSearchValue.ContainsKey(searchKey) && !string.IsNullOrEmpty(pSearchValue[searchKey]))
                {//1
                    wheresql += "AND A.RPMagPay LIKE '%" + EscapeSqlValue(pSearchValue[searchKey]) + "%' " + Environment.NewLine;
                }
                searchKey = "RPEmailFlag";
                if (pSearchValue.ContainsKey(searchKey) && !string.IsNullOrEmpty(pSearchValue[searchKey]))
                {//1
                    wheresql += "AND A.RPEmailFlag LIKE '%" + EscapeSqlValue(pSearchValue[searchKey]) + "%' " + Environment.NewLine;
                }
                searchKey = "empYearMon";
                if (pSearchValue.ContainsKey(searchKey) && !string.IsNullOrEmpty(pSearchValue[searchKey]))
                {//1
                    wheresql += "AND A.empYearMon LIKE '%" + EscapeSqlValue(pSearchValue[searchKey]) + "%' " + Environment.NewLine;
                }
                searchKey = "SalaryCode";
                if (pSearchValue.ContainsKey(searchKey) && !string.IsNullOrEmpty(pSearchValue[searchKey]))
                {//1
                    wheresql += "AND A.SalaryCode LIKE '%" + EscapeSqlValue(pSearchValue[searchKey]) + "%' " + Environment.NewLine;
                }
                searchKey = "empRemitDateS";
                if (pSearchValue.ContainsKey(searchKey) && !string.IsNullOrEmpty(pSearchValue[searchKey]))
                {//1
                    // Remit-date bounds follow the same S/E pattern as RPDate, against the
                    // empRemitDate column.
                    wheresql += "AND A.empRemitDate >= '" + EscapeSqlValue(pSearchValue[searchKey]) + "' " + Environment.NewLine;
                }
                searchKey = "empRemitDateE";
                if (pSearchValue.ContainsKey(searchKey) && !string.IsNullOrEmpty(pSearchValue[searchKey]))
                {//1
                    wheresql += "AND A.empRemitDate <= '" + EscapeSqlValue(pSearchValue[searchKey]) + "' " + Environment.NewLine;
                }
                searchKey = "empRemitNo";
                if (pSearchValue.ContainsKey(searchKey) && !string.IsNullOrEmpty(pSearchValue[searchKey]))
                {//1
                    wheresql += "AND A.empRemitNo LIKE '%" + EscapeSqlValue(pSearchValue[searchKey]) + "%' " + Environment.NewLine;
                }
                searchKey = "empRemitbat";
                if (pSearchValue.ContainsKey(searchKey) && !string.IsNullOrEmpty(pSearchValue[searchKey]))
                {//1
                    wheresql += "AND A.empRemitbat LIKE '%" + EscapeSqlValue(pSearchValue[searchKey]) + "%' " + Environment.NewLine;
                }
                searchKey = "ModifyDTimeS";
                if (pSearchValue.ContainsKey(searchKey) && !string.IsNullOrEmpty(pSearchValue[searchKey]))
                {//1
                    // Modification-time bounds use the same S/E pattern against ModifyDTime.
                    wheresql += "AND A.ModifyDTime >= '" + EscapeSqlValue(pSearchValue[searchKey]) + "' " + Environment.NewLine;
                }
                searchKey = "ModifyDTimeE";
                if (pSearchValue.ContainsKey(searchKey) && !string.IsNullOrEmpty(pSearchValue[searchKey]))
                {//1
                    wheresql += "AND A.ModifyDTime <= '" + EscapeSqlValue(pSearchValue[searchKey]) + "' " + Environment.NewLine;
                }
                searchKey = "ModifyUser";
                if (pSearchValue.ContainsKey(searchKey) && !string.IsNullOrEmpty(pSearchValue[searchKey]))
                {//1
                    wheresql += "AND A.ModifyUser LIKE '%" + EscapeSqlValue(pSearchValue[searchKey]) + "%' " + Environment.NewLine;
                }
                #endregion
            }

            // Fragments are joined in the fixed order of the checks above, each ending in a
            // newline, whatever order the dictionary holds them in.
            return wheresql;
        }

        /// <summary>
        /// 依照Key，存入员工考核记录的人事数据
        /// </summary>
        /// <param name="pDt"></param>
        /// <returns>int</returns>
        public static int InsertData(DataTable pDt)
        {
            // Every row's insert runs in one transaction, so a failure on any row rolls back all
            // rows inserted before it.
            using (TransactionScope scope = new TransactionScope())
            {
                int count = 0;
                try
                {
                    if (pDt != null)
                    {
                        foreach (DataRow item in pDt.Rows)
                        {
                            // The row goes to the data layer unchanged; the return value is summed
                            // to give the method's count.
                            count += basEmpRPData_SQL.InsertData(item);
                        }
                    }
                    // Completion marks the transaction to commit when the scope is disposed. It is
                    // skipped whenever an exception leaves the try block.
                    scope.Complete();
                }
                catch (Exception ex)
                {
                    // An exception escapes before Complete, so disposing the scope rolls back the
                    // work.
                    throw;
                }
                return count;
            }
        }

        /// <summary>
        /// 依照Key，存入员工考核记录的人事数据
        /// </summary>
        /// <param name="pDr"></param>
        /// <returns>int</returns>
        public static int InsertData(DataRow pDr)
        {
            using (TransactionScope scope = new TransactionScope())
            {
                int count = 0;
                try
                {
                    if (pDr != null)
                    {
                        // A null row skips the insert and returns 0, while the empty scope still
                        // completes.
                        count += basEmpRPData_SQL.InsertData(pDr);
                    }
                    scope.Complete();
                }
                catch (Exception ex)
                {
                    throw;
                }
                return count;
            }
        }

        /// <summary>
        /// 依SQL参数删除SQL命令接收的部分
        /// </summary>
        /// <param name="pWHERE"></param>
        /// <param name="pParameters"></param>
        /// <param name="pMoneyField"></param>
        /// <returns>int</returns>
        static int DeleteAnyData(string pWHERE, Dictionary<string, object> pParameters, string[] pMoneyField)
        {
            using (TransactionScope scope = new TransactionScope())
            {
                int count = 0;
                try
                {
                    // The caller's condition text, parameters and money-field list fill the first
                    // three slots; the key slots stay null.
                    count = basEmpRPData_SQL.DeleteData(pWHERE, pParameters, pMoneyField, null, null, null);
                    scope.Complete();
                }
                catch (Exception ex)
                {
                    throw;
                }
                return count;
            }
        }

        /// <summary>
        /// 依照员工代号、考核日期及考核代号，刪除员工考核记录的人事数据
        /// </summary>
        /// <param name="pempCode"></param>
        /// <param name="pRPDate"></param>
        /// <param name="pRPCode"></param>
        /// <returns>int</returns>
        public static int DeleteData(string pempCode, DateTime pRPDate, string pRPCode)
        {
            using (TransactionScope scope = new TransactionScope())
            {
                int count = 0;
                try
                {
                    // All three key values are supplied. Only the slots filled differ between the
                    // DeleteData overloads.
                    count = basEmpRPData_SQL.DeleteData(null, null, null, pempCode, pRPDate, pRPCode);
                    scope.Complete();
                }
                catch (Exception ex)
                {
                    throw;
                }
                return count;
            }
        }
        /// <summary>
        /// 依照Join的条件，删除员工考核记录的人事数据
        /// </summary>
        /// <param name="pempCode"></param>
        /// <param name="pRPDate"></param>
        /// <returns>int</returns>
        public static int DeleteData(string pempCode, DateTime pRPDate)
        {
            using (TransactionScope scope = new TransactionScope())
            {
                int count = 0;
                try
                {
                    // The code slot is null, so only employee code and date are passed for the
                    // delete.
                    count = basEmpRPData_SQL.DeleteData(null, null, null, pempCode, pRPDate, null);
                    scope.Complete();
                }
                catch (Exception ex)
                {
                    throw;
                }
                return count;
            }
        }
        /// <summary>
        /// 删除人事信息
        /// </summary>
        /// <param name="pempCode"></param>
        /// <returns>int</returns>
        public static int DeleteData(string pempCode)
        {
            using (TransactionScope scope = new TransactionScope())
            {
                int count = 0;
                try
                {
                    // Only the employee code is passed; the date and code slots are null.
                    count = basEmpRPData_SQL.DeleteData(null, null, null, pempCode, null, null);
                    scope.Complete();
                }
                catch (Exception ex)
                {
                    throw;
                }
                return count;
            }
        }
        /// <summary>
        /// 依SQL参数更新SQL命令接收的部分
        /// </summary>
        /// <param name="pSET"></param>
        /// <param name="pWHERE"></param>
        /// <param name="pParameters"></param>
        /// <param name="pMoneyField"></param>
        /// <returns>int，若为-1的话表示没有栏位需要更新</returns>
        static int UpdateAnyData(string pSET, string pWHERE, Dictionary<string, object> pParameters, string[] pMoneyField)
        {
            using (TransactionScope scope = new TransactionScope())
            {
                int count = 0;
                try
                {
                    // Text-based form of the data-layer update: SET, WHERE, parameters and money
                    // fields, with the row slot null. Callers pass -1 through unchanged.
                    count = basEmpRPData_SQL.UpdateData(pSET, pWHERE, pParameters, pMoneyField, null);
                    scope.Complete();
                }
                catch (Exception ex)
                {
                    throw;
                }
                return count;
            }
        }

        /// <summary>
        /// 依照Key，存入员工考核记录的人事数据
        /// </summary>
        /// <param name="pDt"></param>
        /// <returns>int</returns>
        public static int UpdateData(DataTable pDt)
        {
            using (TransactionScope scope = new TransactionScope())
            {
                int count = 0;
                try
                {
                    if (pDt != null)
                    {
                        foreach (DataRow item in pDt.Rows)
                        {
                            // Row-based form: the four text slots are null and the row is passed
                            // last. All rows share this method's transaction.
                            count += basEmpRPData_SQL.UpdateData(null, null, null, null, item);
                        }
                    }

                    scope.Complete();
                }
                catch (Exception ex)
                {
                    throw;
                }
                return count;
            }
        }
        /// <summary>
        /// 依照Key，存入员工考核记录的人事数据
        /// </summary>
        /// <param name="pDr"></param>
        /// <returns>int，若为0的话表示没有栏位需要更新</returns>
        public static int UpdateData(DataRow pDr)
        {
            using (TransactionScope scope = new TransactionScope())
            {
                int count = 0;
                try
                {
                    if (pDr != null)
                    {
                        // The data layer's result is returned as is; per the summary, 0 means it
                        // found no column to update.
                        count += basEmpRPData_SQL.UpdateData(null, null, null, null, pDr);
                    }
                    scope.Complete();
                }
                catch (Exception ex)
                {
                    throw;
                }
                return count;
            }
        }

        /// <summary>
        /// 批次更新汇出日期
        /// </summary>
        /// <param name="dt"></param>
        public static int UpdateRemitData(DataTable dt)
        {
            // The per-row UpdateRemitData calls open scopes that join this one. An exception on
            // any row rolls back the remit values of every row in the table.
            using (TransactionScope scope = new TransactionScope())
            {
                int count = 0;
                try
                {
                    if (dt != null)
                    {
                        foreach (DataRow dr in dt.Rows)
                        {
                            // Each result is added to the batch total.
                            count += UpdateRemitData(dr);
                        }
                    }
                    scope.Complete();
                }
                catch (Exception ex)
                {
                    throw;
                }
                return count;
            }
        }

        /// <summary>
        /// 批次更新汇出日期
        /// </summary>
        /// <param name="dr"></param>
        public static int UpdateRemitData(DataRow dr)
        {
            using (TransactionScope scope = new TransactionScope())
            {
                int count = 0;
                try
                {
                    if (dr != null)
                    {
                        // The column must exist in the row's table or the indexer throws. A DBNull
                        // value becomes an empty string through ToString.
                        string empYearMon = dr["empYearMon"].ToString();
                        string SalaryCode = dr["SalaryCode"].ToString();
                        string empCode = dr["empCode"].ToString();
                        string RPCode = dr["RPCode"].ToString();
                        // Unlike the string columns, a DBNull remit date makes Convert.ToDateTime
                        // throw InvalidCastException, which aborts the row and the enclosing
                        // transaction.
                        DateTime empRemitdate = Convert.ToDateTime( dr["empRemitdate"]);
                        // The lookups by "empRemitdate" and "empRemitNO" also resolve columns
                        // whose names differ only in letter case, because DataColumnCollection
                        // falls back to a case-insensitive match.
                        string empRemitNO = dr["empRemitNO"].ToString();
                        string empRemitbat = dr["empRemitbat"].ToString();
                        string ModifyUser = dr["ModifyUser"].ToString();

                        // The data-layer order is empYearMon, empCode, RPCode, SalaryCode, which
                        // differs from the order the values were read above.
                        count += basEmpRPData_SQL.UpdateRemitData(empYearMon, empCode, RPCode, SalaryCode, empRemitdate, empRemitNO, empRemitbat,ModifyUser);
                    }
                    scope.Complete();
                }
                catch (Exception ex)
                {
                    throw;
                }
                return count;
            }
        }

        /// <summary>
        /// 取消汇出日期
        /// </summary>
        /// <param name="empYearMon"></param>
        /// <param name="salaryCode"></param>
        /// <param name="empCode"></param>
        /// <param name="RPCode"></param>
        /// <param name="modifyUser"></param>
        public static int CancelRemit(string empYearMon, string salaryCode, string empCode, string RPCode,string modifyUser)
        {
            using (TransactionScope scope = new TransactionScope())
            {
                int count = 0;
                try
                {
                    // The five arguments are forwarded in their received order, and the call runs
                    // inside its own transaction, or the caller's ambient one if a scope is
                    // already open.
                    count += basEmpRPData_SQL.CancelRemit( empYearMon,  salaryCode,  empCode,  RPCode,  modifyUser);
                    scope.Complete();
                }
                catch (Exception ex)
                {
                    throw;
                }
                return count;
            }
        }
    }
}
