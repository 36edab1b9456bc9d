/*
 * Wraps the data layer for bonus search records: read methods pass optional year-month and
 * employee keys or raw SQL fragments straight through, and write methods wrap each data-layer call
 * in a TransactionScope. The table-level insert, update and email-flag methods loop over rows
 * inside one outer scope, so any scope opened beneath it joins that ambient transaction and a
 * throw on any row rolls back the whole batch. The search path turns a key-to-text dictionary into
 * AND fragments in GetSearchFilterSQL and hands them to SelectAnyData with a fixed ordering. Email
 * flag updates go row by row through a data model and a parameter dictionary into UpdateAnyData,
 * whose SET clause names only srhBnsEmailFlag.
 */
using System;
using System.Data;
using System.Collections.Generic;
using System.Transactions;
using MyLibrary;
using BL.Emp.BIZ.DataModel;

namespace BL.Emp.BIZ.CRUD
{
    public class basSearchBonus
    {


        public basSearchBonus()
        {

        }

        /// <summary>
        /// Delegates to the data layer's SelectSendMailListData with no arguments, so any filtering
        /// or ordering for this list lives there.
        /// </summary>
        public static DataTable SelectSendMailListData()
        {
            return DB.Emp.DAT.SQL.basSearchBonus.SelectSendMailListData();
        }

        /// <summary>
        /// Runs the DataRow overload for each row inside one outer scope; the parameterless
        /// TransactionScope uses the Required option, so each per-row scope joins this transaction
        /// and only this scope's Complete lets it commit. A null table returns 0 after completing
        /// the empty scope, and if any row throws, this scope is disposed uncompleted and the
        /// earlier rows roll back.
        /// </summary>
        public static int UpdateEmailFlagData(DataTable pDt)
        {
            using (TransactionScope TransScope = new TransactionScope())
            {
                int results = 0;

                try
                {
                    if (pDt != null)
                    {
                        foreach (DataRow Dr in pDt.Rows)
                        {
                            results += UpdateEmailFlagData(Dr);
                        }
                    }

                    TransScope.Complete();
                }
                catch (Exception)
                {
                    throw;
                }

                return results;
            }
        }

        /// <summary>
        /// Feeds the row through the data model's SetValue and then into a parameter dictionary,
        /// and passes that dictionary to UpdateAnyData with a SET clause naming only
        /// srhBnsEmailFlag and a null WHERE. The result is whatever UpdateAnyData returns, or 0
        /// when the row is null.
        /// </summary>
        public static int UpdateEmailFlagData(DataRow pDr)
        {
            using (TransactionScope TransScope = new TransactionScope())
            {
                int results = 0;

                try
                {
                    if (pDr != null)
                    {
                        BL.Emp.BIZ.DataModel.basSearchBonus modData = new BL.Emp.BIZ.DataModel.basSearchBonus();
                        modData.SetValue(pDr);

                        Dictionary<string, object> dicParameter = new Dictionary<string, object>();
                        // For the SET clause to bind, the dictionary built here must hold an entry
                        // that matches the @srhBnsEmailFlag parameter name.
                        dicParameter.SetValue(modData, true);

                        results += UpdateAnyData("srhBnsEmailFlag=@srhBnsEmailFlag", null, dicParameter, null);
                    }

                    TransScope.Complete();
                }
                catch (Exception)
                {
                    throw;
                }

                return results;
            }
        }

        /// <summary>
        /// Leaves both key arguments null, so only the caller's SELECT, WHERE and ORDER fragments
        /// shape the query; SelectEmptyData and SelectDataWithSearch build on it.
        /// </summary>
        private static DataTable SelectAnyData(string pSELECT, string pWHERE, string pORDER)
        {
            return DB.Emp.DAT.SQL.basSearchBonus.SelectData(pSELECT, pWHERE, pORDER, null, null);
        } 

        
        /// <summary>
        /// The key overloads pass null for the three SQL fragments and for any key not supplied,
        /// and SelectData() passes null for everything.
        /// </summary>
        public static DataTable SelectData(string pformYearMon, string pempCode)
        {
            return DB.Emp.DAT.SQL.basSearchBonus.SelectData(null, null, null, pformYearMon, pempCode);
        }

        
        public static DataTable SelectData(string pformYearMon)
        {
            return DB.Emp.DAT.SQL.basSearchBonus.SelectData(null, null, null, pformYearMon, null);
        }

        public static DataTable SelectData()
        {
            return DB.Emp.DAT.SQL.basSearchBonus.SelectData(null, null, null, null, null);
        }

        /// <summary>
        /// Adds the condition 1=2, which is never true, so the query comes back with the result
        /// columns and no rows.
        /// </summary>
        public static DataTable SelectEmptyData()
        {
            return SelectAnyData(null, "AND 1=2", null);
        }
        
        /// <summary>
        /// DataType can only be switched while a column holds no data, which is why this starts
        /// from the empty table; every column comes back typed as string.
        /// </summary>
        public static DataTable SelectEmptyDataByStringType()
        {
            DataTable Dt = SelectEmptyData();
            foreach (DataColumn DC in Dt.Columns)
            {
                DC.DataType = typeof(string);
            }
            return Dt;
        }

        /// <summary>
        /// Builds the AND fragments from the search dictionary and sorts by formYearMon ascending,
        /// then by empCode descending within each year-month. A null or empty dictionary passes an
        /// empty WHERE fragment.
        /// </summary>
        public static DataTable SelectDataWithSearch(Dictionary<string, string> pSearchValue)
        {
            string strSQL = GetSearchFilterSQL(pSearchValue);

            return SelectAnyData(null, strSQL, "A.formYearMon, A.empCode DESC");
        }

        /// <summary>
        /// Doubles every single quote so the value stays inside its quoted SQL literal, e.g. a'b
        /// becomes a''b. A null value comes back as null, which string concatenation then treats as
        /// empty.
        /// </summary>
        private static string EscapeSqlValue(string pValue)
        {
            return pValue == null ? pValue : pValue.Replace("'", "''");
        }

        /// <summary>
        /// Walks a fixed list of keys in code order and appends one AND clause, ending in a line
        /// break, for each key whose value is present and non-empty; keys outside the list are
        /// ignored. Three shapes appear: an exact match with =, a substring match with LIKE
        /// '%value%', and range bounds where the S-suffixed keys give &gt;= and the E-suffixed keys
        /// give &lt;=. For example, {empCode: 12, CreateUser: x} produces AND A.empCode LIKE '%12%'
        /// followed by AND A.CreateUser LIKE '%x%'.
        /// </summary>
        private static string GetSearchFilterSQL(Dictionary<string, string> pSearchValue)
        {
            string strSQL = "";
            string strSearchKey = "";
				
			// A null or empty dictionary skips every check and returns the empty string.
			if (pSearchValue != null && pSearchValue.Count > 0)
			{
				strSearchKey = "formYearMon";
				if (pSearchValue.ContainsKey(strSearchKey) && !string.IsNullOrEmpty(pSearchValue[strSearchKey]))
				{
                    strSQL += "AND A.formYearMon = '" + EscapeSqlValue(pSearchValue[strSearchKey]) + "' " + Environment.NewLine;
				}
				else
				{
                    // default_Year is read only when formYearMon is missing or empty, and it
                    // filters the same A.formYearMon column by exact match, so formYearMon wins
                    // when both are given.
                    strSearchKey = "default_Year";
				    if (pSearchValue.ContainsKey(strSearchKey) && !string.IsNullOrEmpty(pSearchValue[strSearchKey]))
				    {
                        strSQL += "AND A.formYearMon = '" + EscapeSqlValue(pSearchValue[strSearchKey]) + "' " + Environment.NewLine;
				    }
				}

				strSearchKey = "empCode";
				if (pSearchValue.ContainsKey(strSearchKey) && !string.IsNullOrEmpty(pSearchValue[strSearchKey]))
				{
                    strSQL += "AND A.empCode LIKE '%" + EscapeSqlValue(pSearchValue[strSearchKey]) + "%' " + Environment.NewLine;
				}
				
				strSearchKey = "srhBnsObjNum";
				if (pSearchValue.ContainsKey(strSearchKey) && !string.IsNullOrEmpty(pSearchValue[strSearchKey]))
				{
                    strSQL += "AND A.srhBnsObjNum LIKE '%" + EscapeSqlValue(pSearchValue[strSearchKey]) + "%' " + Environment.NewLine;
				}
				
				strSearchKey = "srhBnsObjMoney";
				if (pSearchValue.ContainsKey(strSearchKey) && !string.IsNullOrEmpty(pSearchValue[strSearchKey]))
				{
                    strSQL += "AND A.srhBnsObjMoney LIKE '%" + EscapeSqlValue(pSearchValue[strSearchKey]) + "%' " + Environment.NewLine;
				}
				
				strSearchKey = "srhBnsObjTax";
				if (pSearchValue.ContainsKey(strSearchKey) && !string.IsNullOrEmpty(pSearchValue[strSearchKey]))
				{
                    strSQL += "AND A.srhBnsObjTax LIKE '%" + EscapeSqlValue(pSearchValue[strSearchKey]) + "%' " + Environment.NewLine;
				}
				
				strSearchKey = "empYearMon";
				if (pSearchValue.ContainsKey(strSearchKey) && !string.IsNullOrEmpty(pSearchValue[strSearchKey]))
				{
                    strSQL += "AND A.empYearMon LIKE '%" + EscapeSqlValue(pSearchValue[strSearchKey]) + "%' " + Environment.NewLine;
				}

				strSearchKey = "SalaryCode";
				if (pSearchValue.ContainsKey(strSearchKey) && !string.IsNullOrEmpty(pSearchValue[strSearchKey]))
				{
                    strSQL += "AND A.SalaryCode LIKE '%" + EscapeSqlValue(pSearchValue[strSearchKey]) + "%' " + Environment.NewLine;
				}

				// The S and E keys bound one column from both sides and are checked independently,
				// so either can be given alone for an open-ended range.
				strSearchKey = "empRemitDateS";
				if (pSearchValue.ContainsKey(strSearchKey) && !string.IsNullOrEmpty(pSearchValue[strSearchKey]))
				{
                    strSQL += "AND A.empRemitDate >= '" + EscapeSqlValue(pSearchValue[strSearchKey]) + "' " + Environment.NewLine;
				}

				strSearchKey = "empRemitDateE";
				if (pSearchValue.ContainsKey(strSearchKey) && !string.IsNullOrEmpty(pSearchValue[strSearchKey]))
				{
                    strSQL += "AND A.empRemitDate <= '" + EscapeSqlValue(pSearchValue[strSearchKey]) + "' " + Environment.NewLine;
				}

				strSearchKey = "empRemitNo";
				if (pSearchValue.ContainsKey(strSearchKey) && !string.IsNullOrEmpty(pSearchValue[strSearchKey]))
				{
                    strSQL += "AND A.empRemitNo LIKE '%" + EscapeSqlValue(pSearchValue[strSearchKey]) + "%' " + Environment.NewLine;
				}

				strSearchKey = "empRemitbat";
				if (pSearchValue.ContainsKey(strSearchKey) && !string.IsNullOrEmpty(pSearchValue[strSearchKey]))
				{
                    strSQL += "AND A.empRemitbat LIKE '%" + EscapeSqlValue(pSearchValue[strSearchKey]) + "%' " + Environment.NewLine;
				}

				strSearchKey = "srhBnsEmailFlag";
				if (pSearchValue.ContainsKey(strSearchKey) && !string.IsNullOrEmpty(pSearchValue[strSearchKey]))
				{
                    strSQL += "AND A.srhBnsEmailFlag LIKE '%" + EscapeSqlValue(pSearchValue[strSearchKey]) + "%' " + Environment.NewLine;
				}

				strSearchKey = "CreateDTimeS";
				if (pSearchValue.ContainsKey(strSearchKey) && !string.IsNullOrEmpty(pSearchValue[strSearchKey]))
				{
                    strSQL += "AND A.CreateDTime >= '" + EscapeSqlValue(pSearchValue[strSearchKey]) + "' " + Environment.NewLine;
				}
				
				strSearchKey = "CreateDTimeE";
				if (pSearchValue.ContainsKey(strSearchKey) && !string.IsNullOrEmpty(pSearchValue[strSearchKey]))
				{
                    strSQL += "AND A.CreateDTime <= '" + EscapeSqlValue(pSearchValue[strSearchKey]) + "' " + Environment.NewLine;
				}
				
				strSearchKey = "CreateUser";
				if (pSearchValue.ContainsKey(strSearchKey) && !string.IsNullOrEmpty(pSearchValue[strSearchKey]))
				{
                    strSQL += "AND A.CreateUser LIKE '%" + EscapeSqlValue(pSearchValue[strSearchKey]) + "%' " + Environment.NewLine;
				}
				
				strSearchKey = "ModifyDTimeS";
				if (pSearchValue.ContainsKey(strSearchKey) && !string.IsNullOrEmpty(pSearchValue[strSearchKey]))
				{
                    strSQL += "AND A.ModifyDTime >= '" + EscapeSqlValue(pSearchValue[strSearchKey]) + "' " + Environment.NewLine;
				}
				
				strSearchKey = "ModifyDTimeE";
				if (pSearchValue.ContainsKey(strSearchKey) && !string.IsNullOrEmpty(pSearchValue[strSearchKey]))
				{
                    strSQL += "AND A.ModifyDTime <= '" + EscapeSqlValue(pSearchValue[strSearchKey]) + "' " + Environment.NewLine;
				}
				
				strSearchKey = "ModifyUser";
				if (pSearchValue.ContainsKey(strSearchKey) && !string.IsNullOrEmpty(pSearchValue[strSearchKey]))
				{
                    strSQL += "AND A.ModifyUser LIKE '%" + EscapeSqlValue(pSearchValue[strSearchKey]) + "%' " + Environment.NewLine;
				}
				
			}

            return strSQL;
        }


        /// <summary>
        /// Inserts each row through the data layer inside one scope and sums the values returned; a
        /// null table gives 0, and an exception on any row disposes the scope uncompleted, so the
        /// whole batch rolls back.
        /// </summary>
        public static int InsertData(DataTable pDt)
        {
            using (TransactionScope TransScope = new TransactionScope())
            {
                int results = 0;
                
                try
                {
                    if (pDt != null)
                    {
                        foreach (DataRow Dr in pDt.Rows)
                        {
                            results += DB.Emp.DAT.SQL.basSearchBonus.InsertData(Dr);
                        }
                    }

                    TransScope.Complete();
                }
                catch (Exception)
                {
                    throw;
                }

                return results;
            }
        }

        /// <summary>
        /// When called inside an existing TransactionScope, the default Required option makes this
        /// scope join that transaction rather than commit on its own.
        /// </summary>
        public static int InsertData(DataRow pDr)
        {
            using (TransactionScope TransScope = new TransactionScope())
            {
                int results = 0;

                try
                {
                    if (pDr != null)
                    {
                        results += DB.Emp.DAT.SQL.basSearchBonus.InsertData(pDr);
                    }

                    TransScope.Complete();
                }
                catch (Exception)
                {
                    throw;
                }

                return results;
            }
        }
        
        /// <summary>
        /// Takes a raw WHERE fragment, parameters and a money field list, with both key arguments
        /// null.
        /// </summary>
        private static int DeleteAnyData(string pWHERE, Dictionary<string, object> pParameters, string[] pMoneyField)
        {
            using (System.Transactions.TransactionScope cn = new System.Transactions.TransactionScope())
            {
                int results = 0;

                try
                {
                    results = DB.Emp.DAT.SQL.basSearchBonus.DeleteData(pWHERE, pParameters, pMoneyField, null, null);

                    cn.Complete();
                }
                catch (Exception)
                {
                    throw;
                }

                return results;
            }
        }

        /// <summary>
        /// Deletes by year-month and employee code with no raw fragments; the one-argument overload
        /// below passes null for the employee code.
        /// </summary>
        public static int DeleteData(string pformYearMon, string pempCode)
        {
            using (System.Transactions.TransactionScope cn = new System.Transactions.TransactionScope())
            {
                int results = 0;

                try
                {
                    results = DB.Emp.DAT.SQL.basSearchBonus.DeleteData(null, null, null, pformYearMon, pempCode);

                    cn.Complete();
                }
                catch (Exception)
                {
                    throw;
                }

                return results;
            }
        }

        public static int DeleteData(string pformYearMon)
        {
            using (System.Transactions.TransactionScope cn = new System.Transactions.TransactionScope())
            {
                int results = 0;

                try
                {
                    results = DB.Emp.DAT.SQL.basSearchBonus.DeleteData(null, null, null, pformYearMon, null);

                    cn.Complete();
                }
                catch (Exception)
                {
                    throw;
                }

                return results;
            }
        }


        /// <summary>
        /// Hands a raw SET fragment, WHERE fragment, parameter dictionary and money field list to
        /// the data layer with a null row; when UpdateEmailFlagData calls it, this scope joins the
        /// caller's.
        /// </summary>
        private static int UpdateAnyData(string pSET, string pWHERE, Dictionary<string, object> pParameters, string[] pMoneyField)
        {
            using (System.Transactions.TransactionScope cn = new System.Transactions.TransactionScope())
            {
                int results = 0;

                try
                {
                    results = DB.Emp.DAT.SQL.basSearchBonus.UpdateData(pSET, pWHERE, pParameters, pMoneyField, null);

                    cn.Complete();
                }
                catch (Exception)
                {
                    throw;
                }

                return results;
            }
        }
        /// <summary>
        /// Passes each row as the last argument with every fragment null, so the row is the only
        /// input to each update; one scope covers the batch, so a throw on any row rolls back all
        /// of them.
        /// </summary>
        public static int UpdateData(DataTable pDt)
        {
            using (TransactionScope TransScope = new TransactionScope())
            {
                int results = 0;

                try
                {
                    if (pDt != null)
                    {
                        foreach (DataRow Dr in pDt.Rows)
                        {
                            results += DB.Emp.DAT.SQL.basSearchBonus.UpdateData(null, null, null, null, Dr);
                        }
                    }

                    TransScope.Complete();
                }
                catch (Exception)
                {
                    throw;
                }

                return results;
            }
        }

        /// <summary>
        /// Single-row variant with the same null fragments; a null row returns 0.
        /// </summary>
        public static int UpdateData(DataRow pDr)
        {
            using (TransactionScope TransScope = new TransactionScope())
            {
                int results = 0;

                try
                {
                    if (pDr != null)
                    {
                        results += DB.Emp.DAT.SQL.basSearchBonus.UpdateData(null, null, null, null, pDr);
                    }

                    TransScope.Complete();
                }
                catch (Exception)
                {
                    throw;
                }

                return results;
            }
        }
    }
}
