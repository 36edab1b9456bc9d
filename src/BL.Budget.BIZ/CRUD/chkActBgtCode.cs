/*
 * Business layer over the data-access class of the same name, turning calls keyed by code version,
 * chsNo and chkNo into DataTable reads and counted writes. Reads pass straight through, either by
 * key or by WHERE fragments built here: GetSearchFilterSQL turns a search dictionary into AND
 * clauses, and SelectDataByUnique builds them from a model object, both quoting values with
 * ToSqlText. Each write method wraps its data-layer calls in a
 * System.Transactions.TransactionScope and reaches Complete only after all of them return, so an
 * exception leaves the scope uncompleted and the ambient transaction rolls back on dispose. The
 * scopes use the default Required option, so DeleteDataByUnique's call to DeleteAnyData joins the
 * outer transaction instead of starting its own. SelectCheckOverBgtData instead runs on a
 * connection and transaction handed in by the caller.
 */
using System;
using System.Collections.Generic;
using MyLibrary;


namespace BL.Budget.BIZ.CRUD
{
    /// <summary>
    /// Holds only static methods and no fields, so no call depends on an earlier one and the
    /// methods can be used in any order.
    /// </summary>
    public class chkActBgtCode
    {

        #region 基本自訂方法

        #region SELECT

        /// <summary>
        /// Hands the SELECT, WHERE and ORDER fragments to the data layer as given. Callers here
        /// always pass null for the column list and, for WHERE, text whose clauses each begin with
        /// AND, such as "AND 1=2" or the output of GetSearchFilterSQL or SelectDataByUnique.
        /// </summary>
        private static System.Data.DataTable SelectAnyData(string pSELECT, string pWHERE, string pORDER)
        {
            return DB.BudgetCS.DAT.SQL.chkActBgtCode.SelectData(pSELECT, pWHERE, pORDER);
        }

        /// <summary>
        /// Lookup by the full three-part key; the overloads below drop key parts from the right,
        /// passing fewer key arguments after the three null fragments.
        /// </summary>
        public static System.Data.DataTable SelectData(int pcodCodeVer, int pchsNo, int pchkNo)
        {
            return DB.BudgetCS.DAT.SQL.chkActBgtCode.SelectData(null, null, null, pcodCodeVer, pchsNo, pchkNo);
        }

        public static System.Data.DataTable SelectData(int pcodCodeVer, int pchsNo)
        {
            return DB.BudgetCS.DAT.SQL.chkActBgtCode.SelectData(null, null, null, pcodCodeVer, pchsNo);
        }

        public static System.Data.DataTable SelectData(int pcodCodeVer)
        {
            return DB.BudgetCS.DAT.SQL.chkActBgtCode.SelectData(null, null, null, pcodCodeVer);
        }

        /// <summary>
        /// Passes only the three null fragments and no key values.
        /// </summary>
        public static System.Data.DataTable SelectData()
        {
            return DB.BudgetCS.DAT.SQL.chkActBgtCode.SelectData(null, null, null);
        }

        /// <summary>
        /// The condition 1=2 is never true, so the result has the query's column schema with zero
        /// rows.
        /// </summary>
        public static System.Data.DataTable SelectEmptyData()
        {
            return SelectAnyData(null, "AND 1=2", null);
        }

        /// <summary>
        /// Returns that empty schema with every column's type set to string, so text of any form
        /// can later be put into its rows without type conversion errors.
        /// </summary>
        public static System.Data.DataTable SelectEmptyDataByStringType()
        {
            var returnEmptyData = SelectEmptyData();

            foreach (System.Data.DataColumn c in returnEmptyData.Columns)
            {
                // Retyping is allowed here only because the table has no rows; DataColumn.DataType
                // cannot be changed once a column holds data, so this must stay on the empty
                // result.
                c.DataType = typeof(string);
            }

            return returnEmptyData;
        }

        /// <summary>
        /// The ORDER clause sorts codCodeVer and chsNo ascending and only chkNo descending, since
        /// DESC binds to the last column alone. A null or empty dictionary yields an empty filter,
        /// so the search then adds no condition.
        /// </summary>
        public static System.Data.DataTable SelectDataWithSearch(Dictionary<string, string> pSearchValue)
        {
            return SelectAnyData(null, GetSearchFilterSQL(pSearchValue), "A.codCodeVer, A.chsNo, A.chkNo DESC");
        }

        #region 糧食收購5


        /// <summary>
        /// Builds one line per recognised, non-empty key, each starting with "AND A.&lt;column&gt;"
        /// and ending in a newline; keys it does not name are ignored. For example
        /// {"default_Year":"5", "chsNo":"3"} gives "AND A.codCodeVer = '5' " and "AND A.chsNo LIKE
        /// '%3%' " on two lines.
        /// </summary>
        private static string GetSearchFilterSQL(Dictionary<string, string> pSearchValue)
        {
            string returnSQL = "";
            string tmpKey = "";

            // A null dictionary is checked before Count is read, so null and empty both return the
            // empty string.
            if ((pSearchValue != null) && (pSearchValue.Count > 0))
            {
                tmpKey = "codCodeVer";
                // codCodeVer is the only key matched by equality; every other key below becomes a
                // substring match.
                if ((pSearchValue.ContainsKey(tmpKey)) && (!String.IsNullOrEmpty(pSearchValue[tmpKey])))
                {
                    returnSQL += "AND A.codCodeVer = '" + ToSqlText(pSearchValue[tmpKey]) + "' " + Environment.NewLine;
                }
                else
                {
                    // default_Year is read only when codCodeVer is missing or empty, and it
                    // filters the same codCodeVer column, so at most one version condition is ever
                    // added.
                    tmpKey = "default_Year";
                    if ((pSearchValue.ContainsKey(tmpKey)) && (!String.IsNullOrEmpty(pSearchValue[tmpKey])))
                    {
                        returnSQL += "AND A.codCodeVer = '" + ToSqlText(pSearchValue[tmpKey]) + "' " + Environment.NewLine;
                    }
                }

                tmpKey = "chsNo";
                if ((pSearchValue.ContainsKey(tmpKey)) && (!String.IsNullOrEmpty(pSearchValue[tmpKey])))
                {
                    // The value is wrapped in % on both sides, so a chsNo of "3" matches stored
                    // values such as 3, 13 or 30.
                    returnSQL += "AND A.chsNo LIKE '%" + ToSqlText(pSearchValue[tmpKey]) + "%' " + Environment.NewLine;
                }

                tmpKey = "chkNo";
                if ((pSearchValue.ContainsKey(tmpKey)) && (!String.IsNullOrEmpty(pSearchValue[tmpKey])))
                {
                    returnSQL += "AND A.chkNo LIKE '%" + ToSqlText(pSearchValue[tmpKey]) + "%' " + Environment.NewLine;
                }

                tmpKey = "chkSourKind";
                if ((pSearchValue.ContainsKey(tmpKey)) && (!String.IsNullOrEmpty(pSearchValue[tmpKey])))
                {
                    returnSQL += "AND A.chkSourKind LIKE '%" + ToSqlText(pSearchValue[tmpKey]) + "%' " + Environment.NewLine;
                }

                tmpKey = "chkAimKind";
                if ((pSearchValue.ContainsKey(tmpKey)) && (!String.IsNullOrEmpty(pSearchValue[tmpKey])))
                {
                    returnSQL += "AND A.chkAimKind LIKE '%" + ToSqlText(pSearchValue[tmpKey]) + "%' " + Environment.NewLine;
                }

                tmpKey = "chkActStage";
                if ((pSearchValue.ContainsKey(tmpKey)) && (!String.IsNullOrEmpty(pSearchValue[tmpKey])))
                {
                    returnSQL += "AND A.chkActStage LIKE '%" + ToSqlText(pSearchValue[tmpKey]) + "%' " + Environment.NewLine;
                }

                tmpKey = "chkSaveFlag";
                if ((pSearchValue.ContainsKey(tmpKey)) && (!String.IsNullOrEmpty(pSearchValue[tmpKey])))
                {
                    returnSQL += "AND A.chkSaveFlag LIKE '%" + ToSqlText(pSearchValue[tmpKey]) + "%' " + Environment.NewLine;
                }

                tmpKey = "chkMsgType";
                if ((pSearchValue.ContainsKey(tmpKey)) && (!String.IsNullOrEmpty(pSearchValue[tmpKey])))
                {
                    returnSQL += "AND A.chkMsgType LIKE '%" + ToSqlText(pSearchValue[tmpKey]) + "%' " + Environment.NewLine;
                }

                tmpKey = "chkTeaCode";
                if ((pSearchValue.ContainsKey(tmpKey)) && (!String.IsNullOrEmpty(pSearchValue[tmpKey])))
                {
                    returnSQL += "AND A.chkTeaCode LIKE '%" + ToSqlText(pSearchValue[tmpKey]) + "%' " + Environment.NewLine;
                }

                tmpKey = "chkBgtUnitNo";
                if ((pSearchValue.ContainsKey(tmpKey)) && (!String.IsNullOrEmpty(pSearchValue[tmpKey])))
                {
                    returnSQL += "AND A.chkBgtUnitNo LIKE '%" + ToSqlText(pSearchValue[tmpKey]) + "%' " + Environment.NewLine;
                }

                tmpKey = "chkWorkUnitNo";
                if ((pSearchValue.ContainsKey(tmpKey)) && (!String.IsNullOrEmpty(pSearchValue[tmpKey])))
                {
                    returnSQL += "AND A.chkWorkUnitNo LIKE '%" + ToSqlText(pSearchValue[tmpKey]) + "%' " + Environment.NewLine;
                }

                tmpKey = "chkWorkUserName";
                if ((pSearchValue.ContainsKey(tmpKey)) && (!String.IsNullOrEmpty(pSearchValue[tmpKey])))
                {
                    returnSQL += "AND A.chkWorkUserName LIKE '%" + ToSqlText(pSearchValue[tmpKey]) + "%' " + Environment.NewLine;
                }

                tmpKey = "chkEmpNo";
                if ((pSearchValue.ContainsKey(tmpKey)) && (!String.IsNullOrEmpty(pSearchValue[tmpKey])))
                {
                    returnSQL += "AND A.chkEmpNo LIKE '%" + ToSqlText(pSearchValue[tmpKey]) + "%' " + Environment.NewLine;
                }

                tmpKey = "chkAccKind";
                if ((pSearchValue.ContainsKey(tmpKey)) && (!String.IsNullOrEmpty(pSearchValue[tmpKey])))
                {
                    returnSQL += "AND A.chkAccKind LIKE '%" + ToSqlText(pSearchValue[tmpKey]) + "%' " + Environment.NewLine;
                }

                tmpKey = "chkBgtSourCode";
                if ((pSearchValue.ContainsKey(tmpKey)) && (!String.IsNullOrEmpty(pSearchValue[tmpKey])))
                {
                    returnSQL += "AND A.chkBgtSourCode LIKE '%" + ToSqlText(pSearchValue[tmpKey]) + "%' " + Environment.NewLine;
                }

                tmpKey = "chkBgtDepCode";
                if ((pSearchValue.ContainsKey(tmpKey)) && (!String.IsNullOrEmpty(pSearchValue[tmpKey])))
                {
                    returnSQL += "AND A.chkBgtDepCode LIKE '%" + ToSqlText(pSearchValue[tmpKey]) + "%' " + Environment.NewLine;
                }

                tmpKey = "chkOulYear";
                if ((pSearchValue.ContainsKey(tmpKey)) && (!String.IsNullOrEmpty(pSearchValue[tmpKey])))
                {
                    returnSQL += "AND A.chkOulYear LIKE '%" + ToSqlText(pSearchValue[tmpKey]) + "%' " + Environment.NewLine;
                }

                tmpKey = "chkBizCode";
                if ((pSearchValue.ContainsKey(tmpKey)) && (!String.IsNullOrEmpty(pSearchValue[tmpKey])))
                {
                    returnSQL += "AND A.chkBizCode LIKE '%" + ToSqlText(pSearchValue[tmpKey]) + "%' " + Environment.NewLine;
                }

                tmpKey = "chkPlanCode";
                if ((pSearchValue.ContainsKey(tmpKey)) && (!String.IsNullOrEmpty(pSearchValue[tmpKey])))
                {
                    returnSQL += "AND A.chkPlanCode LIKE '%" + ToSqlText(pSearchValue[tmpKey]) + "%' " + Environment.NewLine;
                }

                tmpKey = "chkOulCode";
                if ((pSearchValue.ContainsKey(tmpKey)) && (!String.IsNullOrEmpty(pSearchValue[tmpKey])))
                {
                    returnSQL += "AND A.chkOulCode LIKE '%" + ToSqlText(pSearchValue[tmpKey]) + "%' " + Environment.NewLine;
                }

                tmpKey = "chkPlanCodePN";
                if ((pSearchValue.ContainsKey(tmpKey)) && (!String.IsNullOrEmpty(pSearchValue[tmpKey])))
                {
                    returnSQL += "AND A.chkPlanCodePN LIKE '%" + ToSqlText(pSearchValue[tmpKey]) + "%' " + Environment.NewLine;
                }

                tmpKey = "chkOulCodePN";
                if ((pSearchValue.ContainsKey(tmpKey)) && (!String.IsNullOrEmpty(pSearchValue[tmpKey])))
                {
                    returnSQL += "AND A.chkOulCodePN LIKE '%" + ToSqlText(pSearchValue[tmpKey]) + "%' " + Environment.NewLine;
                }

                tmpKey = "chkPercent";
                if ((pSearchValue.ContainsKey(tmpKey)) && (!String.IsNullOrEmpty(pSearchValue[tmpKey])))
                {
                    returnSQL += "AND A.chkPercent LIKE '%" + ToSqlText(pSearchValue[tmpKey]) + "%' " + Environment.NewLine;
                }

                tmpKey = "chkMoney";
                if ((pSearchValue.ContainsKey(tmpKey)) && (!String.IsNullOrEmpty(pSearchValue[tmpKey])))
                {
                    returnSQL += "AND A.chkMoney LIKE '%" + ToSqlText(pSearchValue[tmpKey]) + "%' " + Environment.NewLine;
                }

                tmpKey = "chkGroupNo";
                if ((pSearchValue.ContainsKey(tmpKey)) && (!String.IsNullOrEmpty(pSearchValue[tmpKey])))
                {
                    returnSQL += "AND A.chkGroupNo LIKE '%" + ToSqlText(pSearchValue[tmpKey]) + "%' " + Environment.NewLine;
                }

                tmpKey = "chkMoneyKind";
                if ((pSearchValue.ContainsKey(tmpKey)) && (!String.IsNullOrEmpty(pSearchValue[tmpKey])))
                {
                    returnSQL += "AND A.chkMoneyKind LIKE '%" + ToSqlText(pSearchValue[tmpKey]) + "%' " + Environment.NewLine;
                }

                tmpKey = "chkDataKind";
                if ((pSearchValue.ContainsKey(tmpKey)) && (!String.IsNullOrEmpty(pSearchValue[tmpKey])))
                {
                    returnSQL += "AND A.chkDataKind LIKE '%" + ToSqlText(pSearchValue[tmpKey]) + "%' " + Environment.NewLine;
                }

                tmpKey = "chkDateKind";
                if ((pSearchValue.ContainsKey(tmpKey)) && (!String.IsNullOrEmpty(pSearchValue[tmpKey])))
                {
                    returnSQL += "AND A.chkDateKind LIKE '%" + ToSqlText(pSearchValue[tmpKey]) + "%' " + Environment.NewLine;
                }
                //--檢查代碼表增加欄位:收購_生產等級_區域  動態新增b
                tmpKey = "acmProdLevelKind";
                if ((pSearchValue.ContainsKey(tmpKey)) && (!String.IsNullOrEmpty(pSearchValue[tmpKey])))
                {
                    returnSQL += "AND A.acmProdLevelKind LIKE '%" + ToSqlText(pSearchValue[tmpKey]) + "%' " + Environment.NewLine;
                }

                tmpKey = "acmProdVisaKind";
                if ((pSearchValue.ContainsKey(tmpKey)) && (!String.IsNullOrEmpty(pSearchValue[tmpKey])))
                {
                    returnSQL += "AND A.acmProdVisaKind LIKE '%" + ToSqlText(pSearchValue[tmpKey]) + "%' " + Environment.NewLine;
                }

                tmpKey = "acmProdKind";
                if ((pSearchValue.ContainsKey(tmpKey)) && (!String.IsNullOrEmpty(pSearchValue[tmpKey])))
                {
                    returnSQL += "AND A.acmProdKind LIKE '%" + ToSqlText(pSearchValue[tmpKey]) + "%' " + Environment.NewLine;
                }
                //--檢查代碼表增加欄位:收購_生產等級_區域  動態新增e
                tmpKey = "chkAutoSaveFlag";
                if ((pSearchValue.ContainsKey(tmpKey)) && (!String.IsNullOrEmpty(pSearchValue[tmpKey])))
                {
                    returnSQL += "AND A.chkAutoSaveFlag LIKE '%" + ToSqlText(pSearchValue[tmpKey]) + "%' " + Environment.NewLine;
                }
            }

            // Returns "" when no key produced a clause, which leaves the caller's query
            // unfiltered.
            return returnSQL;
        }

        /// <summary>
        /// Converts the value to text and doubles each single quote, so "a'b" becomes "a''b" and
        /// stays inside the quoted SQL literal. A null value becomes the empty string through
        /// Convert.ToString, which in SelectDataByUnique turns that criterion into a match-all.
        /// </summary>
        private static string ToSqlText(object pValue)
        {
            return Convert.ToString(pValue).Replace("'", "''");
        }

        #endregion

        #endregion

        #region INSERT 
        /// <summary>
        /// Inserts every row of the table inside one transaction scope and returns the sum of the
        /// per-row counts from the data layer.
        /// </summary>
        public static int InsertData(System.Data.DataTable pDt)
        {
            using (System.Transactions.TransactionScope sysTran = new System.Transactions.TransactionScope())
            {
                int r = 0;
                try
                {
                    // A null table inserts nothing but still completes the scope and returns 0.
                    if (pDt != null)
                    {
                        foreach (System.Data.DataRow dr in pDt.Rows)
                        {
                            r += DB.BudgetCS.DAT.SQL.chkActBgtCode.InsertData(dr);
                        }
                    }
                    // Reached only when every row's insert returned; if any row throws, the
                    // earlier rows' work in the ambient transaction is rolled back with it.
                    sysTran.Complete();
                }
                catch (Exception ex)
                {
                    //丟出錯誤，讓外部知道有產生Exception，進行後續處理
                    throw;
                }
                return r;

            }
        }

        /// <summary>
        /// Single-row form of InsertData; a null row returns 0 without calling the data layer.
        /// </summary>
        public static int InsertData(System.Data.DataRow pDr)
        {
            using (System.Transactions.TransactionScope sysTran = new System.Transactions.TransactionScope())
            {
                int r = 0;
                try
                {
                    if (pDr != null)
                    {
                        r += DB.BudgetCS.DAT.SQL.chkActBgtCode.InsertData(pDr);
                    }
                    sysTran.Complete();
                }
                catch (Exception ex)
                {
                    //丟出錯誤，讓外部知道有產生Exception，進行後續處理
                    throw;
                }
                return r;

            }
        }
        #endregion

        #region DELETE

        /// <summary>
        /// Deletes with a caller-built WHERE text plus its named parameters and money-field list,
        /// passing null for all three key values so only the WHERE text and parameters drive the
        /// delete.
        /// </summary>
        private static int DeleteAnyData(string pWHERE, System.Collections.Generic.Dictionary<string, object> pParameters, string[] pMoneyField)
        {
            using (System.Transactions.TransactionScope sysTran = new System.Transactions.TransactionScope())
            {
                int r = 0;
                try
                {

                    // Returns the count reported by the data layer; the scope completes only if
                    // this call does not throw.
                    r = DB.BudgetCS.DAT.SQL.chkActBgtCode.DeleteData(pWHERE, pParameters, pMoneyField, null, null, null);

                    sysTran.Complete();
                }
                catch (Exception ex)
                {
                    //丟出錯誤，讓外部知道有產生Exception，進行後續處理
                    throw;
                }
                return r;
            }
        }

        /// <summary>
        /// Deletes by the full three-part key inside its own transaction scope and returns the data
        /// layer's count.
        /// </summary>
        public static int DeleteData(int pcodCodeVer, int pchsNo, int pchkNo)
        {
            using (System.Transactions.TransactionScope sysTran = new System.Transactions.TransactionScope())
            {
                int r = 0;
                try
                {

                    r = DB.BudgetCS.DAT.SQL.chkActBgtCode.DeleteData(null, null, null, pcodCodeVer, pchsNo, pchkNo);

                    sysTran.Complete();
                }
                catch (Exception ex)
                {
                    //丟出錯誤，讓外部知道有產生Exception，進行後續處理
                    throw;
                }
                return r;
            }
        }

        public static int DeleteData(int pcodCodeVer, int pchsNo)
        {
            using (System.Transactions.TransactionScope sysTran = new System.Transactions.TransactionScope())
            {
                int r = 0;
                try
                {

                    // The shorter overloads pass null for the key parts they omit, here chkNo, and
                    // below both chsNo and chkNo.
                    r = DB.BudgetCS.DAT.SQL.chkActBgtCode.DeleteData(null, null, null, pcodCodeVer, pchsNo, null);

                    sysTran.Complete();
                }
                catch (Exception ex)
                {
                    //丟出錯誤，讓外部知道有產生Exception，進行後續處理
                    throw;
                }
                return r;
            }
        }

        public static int DeleteData(int pcodCodeVer)
        {
            using (System.Transactions.TransactionScope sysTran = new System.Transactions.TransactionScope())
            {
                int r = 0;
                try
                {

                    r = DB.BudgetCS.DAT.SQL.chkActBgtCode.DeleteData(null, null, null, pcodCodeVer, null, null);

                    sysTran.Complete();
                }
                catch (Exception ex)
                {
                    //丟出錯誤，讓外部知道有產生Exception，進行後續處理
                    throw;
                }
                return r;
            }
        }
        #endregion

        #region UPDATE
        /// <summary>
        /// Update counterpart of DeleteAnyData, taking raw SET and WHERE text with parameters and a
        /// money-field list, and passing null where the row-based overloads pass a DataRow.
        /// </summary>
        private static int UpdateAnyData(string pSET, string pWHERE, System.Collections.Generic.Dictionary<string, object> pParameters, string[] pMoneyField)
        {
            using (System.Transactions.TransactionScope sysTran = new System.Transactions.TransactionScope())
            {
                int r = 0;
                try
                {
                    r = DB.BudgetCS.DAT.SQL.chkActBgtCode.UpdateData(pSET, pWHERE, pParameters, pMoneyField, null);

                    sysTran.Complete();
                }
                catch (Exception ex)
                {
                    //丟出錯誤，讓外部知道有產生Exception，進行後續處理
                    throw;
                }
                return r;


            }
        }

        /// <summary>
        /// Updates each row of the table within one scope and returns the summed counts; a null
        /// table returns 0 and still completes.
        /// </summary>
        public static int UpdateData(System.Data.DataTable pDt)
        {
            using (System.Transactions.TransactionScope sysTran = new System.Transactions.TransactionScope())
            {
                int r = 0;
                try
                {
                    if (pDt != null)
                    {
                        foreach (System.Data.DataRow dr in pDt.Rows)
                        {

                            // Passes only the row, with SET, WHERE, parameters and money fields
                            // all null, leaving the data layer to build the statement from the
                            // row.
                            r += DB.BudgetCS.DAT.SQL.chkActBgtCode.UpdateData(null, null, null, null, dr);
                        }
                    }
                    // Not reached if any row's update throws, so the rows already updated in this
                    // scope are rolled back together.
                    sysTran.Complete();
                }
                catch (Exception ex)
                {
                    //丟出錯誤，讓外部知道有產生Exception，進行後續處理
                    throw;
                }
                return r;

            }
        }

        /// <summary>
        /// Single-row form of UpdateData; a null row returns 0 without calling the data layer.
        /// </summary>
        public static int UpdateData(System.Data.DataRow pDr)
        {
            using (System.Transactions.TransactionScope sysTran = new System.Transactions.TransactionScope())
            {
                int r = 0;
                try
                {
                    if (pDr != null)
                    {
                        r += DB.BudgetCS.DAT.SQL.chkActBgtCode.UpdateData(null, null, null, null, pDr);
                    }
                    sysTran.Complete();
                }
                catch (Exception ex)
                {
                    //丟出錯誤，讓外部知道有產生Exception，進行後續處理
                    throw;
                }
                return r;

            }
        }
        #endregion

        #endregion

        #region 自訂擴充方法

        #region 檢查項目計畫代碼

        /// <summary>
        /// Passes the code version with null fragments to the data layer's outlay-code initial
        /// query and returns its table unchanged.
        /// </summary>
        public static System.Data.DataTable SelectInitialByOutlayCodeData(int pcodCodeVer)
        {
            return DB.BudgetCS.DAT.SQL.chkActBgtCode.SelectInitialByOutlayCodeData(null, null, null, pcodCodeVer);
        }

        #endregion

        #region 檢查項目計畫代碼_備案

        /// <summary>
        /// Same wrapper as SelectInitialByOutlayCodeData, calling the data layer's PN variant of
        /// the query.
        /// </summary>
        public static System.Data.DataTable SelectInitialByOutlayCodePNData(int pcodCodeVer)
        {
            return DB.BudgetCS.DAT.SQL.chkActBgtCode.SelectInitialByOutlayCodePNData(null, null, null, pcodCodeVer);
        }

        #endregion
        #region 檢查項目計畫代碼

        /// <summary>
        /// Finds rows matching a model object's key fields. codCodeVer and chkOulYear are always
        /// required; each text field of pKey narrows the result only when it is non-empty. A null
        /// pKey throws NullReferenceException when its first field is read.
        /// </summary>
        public static System.Data.DataTable SelectDataByUnique(BL.Budget.BIZ.DataModel.chkActBgtCode pKey)
        {
            // codCodeVer and chkOulYear go in without quotes. Each text criterion has the form
            // (col='v' OR 'v'=''): with chkPlanCode "X" the clause needs A.chkPlanCode='X', while
            // with chkPlanCode null or "" the right side ''='' is true and the column is not
            // checked. chkAutoSaveFlag has no such escape: a NULL in the table counts as '0', and
            // an empty key value matches only rows holding ''.
            string tmpWhere = @" AND A.codCodeVer=" + pKey.codCodeVer + Environment.NewLine +
                              @" AND A.chkOulYear=" + pKey.chkOulYear + Environment.NewLine +
                              @" AND (A.chkPlanCode='" + ToSqlText(pKey.chkPlanCode) + "' OR '" + ToSqlText(pKey.chkPlanCode) + "'='')" + Environment.NewLine +
                              @" AND (A.chkOulCode='" + ToSqlText(pKey.chkOulCode) + "' OR '" + ToSqlText(pKey.chkOulCode) + "'='')" + Environment.NewLine +
                              @" AND (A.chkPlanCodePN='" + ToSqlText(pKey.chkPlanCodePN) + "' OR '" + ToSqlText(pKey.chkPlanCodePN) + "'='')" + Environment.NewLine +
                              @" AND (A.chkOulCodePN='" + ToSqlText(pKey.chkOulCodePN) + "' OR '" + ToSqlText(pKey.chkOulCodePN) + "'='')" + Environment.NewLine +
                              @" AND (A.chkBgtSourCode='" + ToSqlText(pKey.chkBgtSourCode) + "' OR '" + ToSqlText(pKey.chkBgtSourCode) + "'='')" + Environment.NewLine +
                              @" AND (A.chkAccKind='" + ToSqlText(pKey.chkAccKind) + "' OR '" + ToSqlText(pKey.chkAccKind) + "'='')" + Environment.NewLine +
                              @" AND (A.chkBgtDepCode='" + ToSqlText(pKey.chkBgtDepCode) + "' OR '" + ToSqlText(pKey.chkBgtDepCode) + "'='')" + Environment.NewLine +
                              @" AND ISNULL(A.chkAutoSaveFlag, '0')='" + ToSqlText(pKey.chkAutoSaveFlag) + "'" + Environment.NewLine;


            // The WHERE text starts with AND, matching the form SelectAnyData passes on to the
            // data layer.
            return SelectAnyData(null, tmpWhere, null);
        }

        /// <summary>
        /// Runs on the connection and transaction supplied by the caller instead of opening a
        /// TransactionScope, so it sees whatever that caller's transaction has already written.
        /// </summary>
        public static System.Data.DataTable SelectCheckOverBgtData(BL.Budget.BIZ.DataModel.OverBgtObject pObj, System.Data.SqlClient.SqlConnection parSqlCn, System.Data.SqlClient.SqlTransaction parSqlTrans)
        {

            // The object is turned into text by MyLibrary.DataBaseExt.GetTempTable, and that text
            // is passed to the data layer as its temp-table argument.
            string tempTable = MyLibrary.DataBaseExt.GetTempTable(pObj);

            return DB.BudgetCS.DAT.SQL.chkActBgtCode.SelectCheckOverBgtData(null, null, null, tempTable, parSqlCn, parSqlTrans);
        }


        #endregion


        #region INSERT v2.0 for 補助作業專用
        /// <summary>
        /// Same per-row loop, null handling and all-or-nothing scope as InsertData, but each row
        /// goes through the data layer's InsertDataV2.
        /// </summary>
        public static int InsertDataV2(System.Data.DataTable pDt)
        {
            using (System.Transactions.TransactionScope sysTran = new System.Transactions.TransactionScope())
            {
                int r = 0;
                try
                {
                    if (pDt != null)
                    {
                        foreach (System.Data.DataRow dr in pDt.Rows)
                        {
                            r += DB.BudgetCS.DAT.SQL.chkActBgtCode.InsertDataV2(dr);
                        }
                    }
                    sysTran.Complete();
                }
                catch (Exception ex)
                {
                    //丟出錯誤，讓外部知道有產生Exception，進行後續處理
                    throw;
                }
                return r;

            }
        }


        /// <summary>
        /// Single-row form of InsertDataV2; a null row returns 0 without calling the data layer.
        /// </summary>
        public static int InsertDataV2(System.Data.DataRow pDr)
        {
            using (System.Transactions.TransactionScope sysTran = new System.Transactions.TransactionScope())
            {
                int r = 0;
                try
                {
                    if (pDr != null)
                    {
                        r += DB.BudgetCS.DAT.SQL.chkActBgtCode.InsertDataV2(pDr);
                    }
                    sysTran.Complete();
                }
                catch (Exception ex)
                {
                    //丟出錯誤，讓外部知道有產生Exception，進行後續處理
                    throw;
                }
                return r;

            }
        }
        #endregion


        /// <summary>
        /// Deletes the rows matching a model object's key fields with the same criteria as
        /// SelectDataByUnique, but passing values as named parameters. Returns nothing, so callers
        /// cannot see how many rows were removed.
        /// </summary>
        public static void DeleteDataByUnique(BL.Budget.BIZ.DataModel.chkActBgtCode pKey)
        {
            using (System.Transactions.TransactionScope sysTran = new System.Transactions.TransactionScope())
            {
                try
                {
                    Dictionary<string, object> parameters = new Dictionary<string, object>();
                    // Fills the dictionary from pKey through a MyLibrary extension method; the
                    // WHERE text below expects it to supply every @ name it uses.
                    parameters.SetValueOfStringKeyObjectValue(pKey, false);

                    // ISNULL(@p, '')='' makes a null or empty parameter match all rows, as the
                    // ''='' test does in SelectDataByUnique. codCodeVer, chkOulYear and
                    // chkAutoSaveFlag have no such escape and always filter.
                    string tmpWhere = "\r\n" +
"  AND A.codCodeVer=@codCodeVer\r\n" +
"  AND A.chkOulYear=@chkOulYear\r\n" +
"  AND (A.chkPlanCode=@chkPlanCode OR ISNULL(@chkPlanCode, '')='')\r\n" +
"  AND (A.chkOulCode=@chkOulCode OR ISNULL(@chkOulCode, '')='')\r\n" +
"  AND (A.chkPlanCodePN=@chkPlanCodePN OR ISNULL(@chkPlanCodePN, '')='')\r\n" +
"  AND (A.chkOulCodePN=@chkOulCodePN OR ISNULL(@chkOulCodePN, '')='')\r\n" +
"  AND (A.chkBgtSourCode=@chkBgtSourCode OR ISNULL(@chkBgtSourCode, '')='')\r\n" +
"  AND (A.chkAccKind=@chkAccKind OR ISNULL(@chkAccKind, '')='')\r\n" +
"  AND (A.chkBgtDepCode=@chkBgtDepCode OR ISNULL(@chkBgtDepCode, '')='')\r\n" +
"  AND ISNULL(A.chkAutoSaveFlag, '0')=@chkAutoSaveFlag\r\n";
                    // DeleteAnyData opens a Required scope, so it joins this outer transaction;
                    // its Complete alone commits nothing, and its count is discarded.
                    DeleteAnyData(tmpWhere, parameters, null);
                    // The delete becomes permanent only when this outer scope also completes,
                    // which an exception from DeleteAnyData prevents.
                    sysTran.Complete();
                }
                catch (Exception ex)
                {
                    //丟出錯誤，讓外部知道有產生Exception，進行後續處理
                    throw;
                }
            }
        }

        #endregion


    }
}
