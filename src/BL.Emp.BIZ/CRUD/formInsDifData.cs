/*
 * Provides select, insert, update and delete for formInsDifData rows keyed by YearMon, InsKind and
 * InsMID, all by calling DB.Emp.DAT.SQL.formInsDifData. Select calls pass either raw SELECT, WHERE
 * and ORDER fragments with null keys, or key values with null fragments. GetSearchFilterSQL turns
 * a dictionary of search values into the WHERE fragment that SelectDataWithSearch uses. Every
 * write method opens a TransactionScope, completes it only after all its data-layer calls return,
 * and reports the counts those calls give back. The empty-schema helpers return the table's
 * columns without rows, optionally retyped to string.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Transactions;
using DB.Emp.DAT.SQL;

namespace BL.Emp.BIZ.CRUD
{
	public class formInsDifData
	{
		#region Public Method (險別參加起訖異動檔)

        #region 資料異動

        /// <summary>Update險別參加起訖異動檔</summary>
        /// <param name="dt">更新的 DataTable</param>
        public static int UpdateRemitData(DataTable pDt)
        {
            // One scope covers the whole loop, so a failure on any row rolls back the rows already
            // updated. With default options, the scope also joins a caller's ambient transaction
            // instead of committing on its own.
            using (TransactionScope transaction = new TransactionScope())
            {
                int _Count = 0;
                try
                {
                    if (pDt != null)
                    {
                        foreach (DataRow dr in pDt.Rows)
                        {
                            // The counts from each row are summed; a table with no rows returns 0.
                            _Count += DB.Emp.DAT.SQL.formInsDifData.UpdateRemitData(dr);
                        }
                    }
                    transaction.Complete();
                }
                catch (Exception)
                {
                    // The bare throw keeps the original exception, and leaving the using block
                    // without Complete is what aborts the transaction.
                    throw;
                }
                return _Count;
            }
        }

        #endregion

        #region Select

        #region 依WHERE、ORDER SELECT

        /// <summary>依WHERE、ORDER SELECT (險別參加起訖異動檔)</summary>
        /// <param name="pSELECT">SELECT欄位</param>
        /// <param name="pWHERE">WHERE條件</param>
        /// <param name="pORDER">ORDER條件</param>
        private static DataTable SelectAnyData(string pSELECT, string pWHERE, string pORDER)
        {
            // Only SQL fragments are given here, so the three key arguments go as null; callers in
            // this class pass null for any fragment they do not need.
            return DB.Emp.DAT.SQL.formInsDifData.SelectData(pSELECT, pWHERE, pORDER, null, null, null);
        }

        #endregion

        #region SELECT 所有資料

        /// <summary>SELECT 依查詢SQL(險別參加起訖異動檔)</summary>
        /// <param name="pYearMon">處理年月</param>
        /// <returns>DataTable</returns>
        public static DataTable SelectData(string pYearMon, string pInsKind, string pInsMID)
        {
            // Key values go in the last three arguments with null SQL fragments; the shorter
            // overloads below pass null for each key they omit.
            return DB.Emp.DAT.SQL.formInsDifData.SelectData(null, null, null, pYearMon, pInsKind, pInsMID);
        }

        /// <summary>SELECT 依查詢SQL(險別參加起訖異動檔)</summary>
        /// <param name="pYearMon">處理年月</param>
        /// <returns>DataTable</returns>
        public static DataTable SelectData(string pYearMon, string pInsKind)
        {
            return DB.Emp.DAT.SQL.formInsDifData.SelectData(null, null, null, pYearMon, pInsKind, null);
        }

        /// <summary>SELECT 依查詢SQL(險別參加起訖異動檔)</summary>
        /// <param name="pYearMon">處理年月</param>
        /// <returns>DataTable</returns>
        public static DataTable SelectData(string pYearMon)
        {
            return DB.Emp.DAT.SQL.formInsDifData.SelectData(null, null, null, pYearMon, null, null);
        }

        /// <summary>SELECT 依查詢SQL(險別參加起訖異動檔)</summary>
        /// <returns>DataTable</returns>
        public static DataTable SelectData()
        {
            // Every argument is null, so no fragment and no key value is supplied to the query.
            return DB.Emp.DAT.SQL.formInsDifData.SelectData(null, null, null, null, null, null);
        }

        #endregion

        #region SELECT 空白資料

        /// <summary>SELECT 空白資料(險別參加起訖異動檔)</summary>
        /// <returns>DataTable</returns>
        public static DataTable SelectEmptyData()
        {
            // 1=2 is never true, so the query yields the table's columns with no rows. The
            // condition starts with AND, like every clause GetSearchFilterSQL builds.
            return formInsDifData.SelectAnyData(null, "AND 1=2", null);
        }

        /// <summary>SELECT 空白資料(全部欄位皆屬 string Type)</summary>
        /// <returns>DataTable</returns>
        public static DataTable SelectEmptyDataByStringType()
        {
            DataTable dt = formInsDifData.SelectEmptyData();
            // ADO.NET allows a column's DataType to change only while the column holds no data,
            // which is the case here because SelectEmptyData returns no rows.
            foreach (DataColumn dc in dt.Columns)
            {
                // Every column becomes string, including any that came back as numeric or date
                // types.
                dc.DataType = typeof(System.String);
            }
            return dt;
        }

        /// <summary>SELECT 依查詢SQL(險別參加起訖異動檔)</summary>
        /// <param name="pSearchValue">查詢值，如：@處理年度</param>
        /// <returns>DataTable</returns>
        public static DataTable SelectDataWithSearch(Dictionary<string, string> pSearchValue)
        {
            // The sort is YearMon ascending, then InsKind ascending, then InsMID descending,
            // because DESC applies only to the last column listed.
            return formInsDifData.SelectAnyData(null, formInsDifData.GetSearchFilterSQL(pSearchValue), "A.YearMon, A.InsKind, A.InsMID DESC");
        }

        /// <summary>查詢濾鏡的SQL條件</summary>
        /// <param name="pSearchValue">查詢值，如：@處理年度</param>
        private static string GetSearchFilterSQL(Dictionary<string, string> pSearchValue)
        {
            // Each key found with a non-empty value appends one line of the form "AND A.column ...
            // ' value ' ", so any combination of keys yields a valid run of conditions.
            string return_str = "";
            string key_str = "";

            // A null or empty dictionary skips every check and returns "", adding no filter.
            if (pSearchValue != null && pSearchValue.Count > 0)
            {
                key_str = "YearMon";
                // YearMon is an exact match. default_Year is read only when YearMon is missing or
                // empty, and it is compared with the same A.YearMon column, so at most one YearMon
                // clause is produced.
                if (pSearchValue.ContainsKey(key_str) && !String.IsNullOrEmpty(pSearchValue[key_str]))
                {
                    // Doubling single quotes keeps a quote inside the SQL literal, e.g. x'y is
                    // written as 'x''y'.
                    return_str += "AND A.YearMon = '" + pSearchValue[key_str].Replace("'", "''") + "' " + Environment.NewLine;
                }
                else
                {
                    key_str = "default_Year";
                    if (pSearchValue.ContainsKey(key_str) && !String.IsNullOrEmpty(pSearchValue[key_str]))
                    {
                        return_str += "AND A.YearMon = '" + pSearchValue[key_str].Replace("'", "''") + "' " + Environment.NewLine;
                    }
                }
			
                // From here on each key is independent and matches anywhere in the column text:
                // InsKind = "AB" adds "AND A.InsKind LIKE '%AB%'", which also matches "XABY". Keys
                // not checked here are ignored, and key names are compared with the dictionary's
                // own comparer.
                key_str = "InsKind";
                if (pSearchValue.ContainsKey(key_str) && !String.IsNullOrEmpty(pSearchValue[key_str]))
                {
                    return_str += "AND A.InsKind LIKE '%" + pSearchValue[key_str].Replace("'", "''") + "%' " + Environment.NewLine;
                }
			
				key_str = "InsMID";
                if (pSearchValue.ContainsKey(key_str) && !String.IsNullOrEmpty(pSearchValue[key_str]))
                {
                    return_str += "AND A.InsMID LIKE '%" + pSearchValue[key_str].Replace("'", "''") + "%' " + Environment.NewLine;
                }
			
				key_str = "empCode";
                if (pSearchValue.ContainsKey(key_str) && !String.IsNullOrEmpty(pSearchValue[key_str]))
                {
                    return_str += "AND A.empCode LIKE '%" + pSearchValue[key_str].Replace("'", "''") + "%' " + Environment.NewLine;
                }
			
				key_str = "InsFamilyFlag";
                if (pSearchValue.ContainsKey(key_str) && !String.IsNullOrEmpty(pSearchValue[key_str]))
                {
                    return_str += "AND A.InsFamilyFlag LIKE '%" + pSearchValue[key_str].Replace("'", "''") + "%' " + Environment.NewLine;
                }
			
				key_str = "InsName";
                if (pSearchValue.ContainsKey(key_str) && !String.IsNullOrEmpty(pSearchValue[key_str]))
                {
                    return_str += "AND A.InsName LIKE '%" + pSearchValue[key_str].Replace("'", "''") + "%' " + Environment.NewLine;
                }
			
				key_str = "InsFamilyName";
                if (pSearchValue.ContainsKey(key_str) && !String.IsNullOrEmpty(pSearchValue[key_str]))
                {
                    return_str += "AND A.InsFamilyName LIKE '%" + pSearchValue[key_str].Replace("'", "''") + "%' " + Environment.NewLine;
                }
			
				key_str = "InsMemo";
                if (pSearchValue.ContainsKey(key_str) && !String.IsNullOrEmpty(pSearchValue[key_str]))
                {
                    return_str += "AND A.InsMemo LIKE '%" + pSearchValue[key_str].Replace("'", "''") + "%' " + Environment.NewLine;
                }
			
				// Inspay and the cost, salary and total fields after it use the same
				// contains-style LIKE as the text fields, not an equality test.
				key_str = "Inspay";
                if (pSearchValue.ContainsKey(key_str) && !String.IsNullOrEmpty(pSearchValue[key_str]))
                {
                    return_str += "AND A.Inspay LIKE '%" + pSearchValue[key_str].Replace("'", "''") + "%' " + Environment.NewLine;
                }
			
				key_str = "InsCostm";
                if (pSearchValue.ContainsKey(key_str) && !String.IsNullOrEmpty(pSearchValue[key_str]))
                {
                    return_str += "AND A.InsCostm LIKE '%" + pSearchValue[key_str].Replace("'", "''") + "%' " + Environment.NewLine;
                }
			
				key_str = "InsCostd";
                if (pSearchValue.ContainsKey(key_str) && !String.IsNullOrEmpty(pSearchValue[key_str]))
                {
                    return_str += "AND A.InsCostd LIKE '%" + pSearchValue[key_str].Replace("'", "''") + "%' " + Environment.NewLine;
                }
			
				key_str = "InsCostmTotal";
                if (pSearchValue.ContainsKey(key_str) && !String.IsNullOrEmpty(pSearchValue[key_str]))
                {
                    return_str += "AND A.InsCostmTotal LIKE '%" + pSearchValue[key_str].Replace("'", "''") + "%' " + Environment.NewLine;
                }
			
				key_str = "SalyCostm";
                if (pSearchValue.ContainsKey(key_str) && !String.IsNullOrEmpty(pSearchValue[key_str]))
                {
                    return_str += "AND A.SalyCostm LIKE '%" + pSearchValue[key_str].Replace("'", "''") + "%' " + Environment.NewLine;
                }
			
				key_str = "SalyDTotal";
                if (pSearchValue.ContainsKey(key_str) && !String.IsNullOrEmpty(pSearchValue[key_str]))
                {
                    return_str += "AND A.SalyDTotal LIKE '%" + pSearchValue[key_str].Replace("'", "''") + "%' " + Environment.NewLine;
                }
			
				key_str = "SalyMTotal";
                if (pSearchValue.ContainsKey(key_str) && !String.IsNullOrEmpty(pSearchValue[key_str]))
                {
                    return_str += "AND A.SalyMTotal LIKE '%" + pSearchValue[key_str].Replace("'", "''") + "%' " + Environment.NewLine;
                }
			
				key_str = "Insbalance";
                if (pSearchValue.ContainsKey(key_str) && !String.IsNullOrEmpty(pSearchValue[key_str]))
                {
                    return_str += "AND A.Insbalance LIKE '%" + pSearchValue[key_str].Replace("'", "''") + "%' " + Environment.NewLine;
                }
			
				key_str = "ModifyYearMon";
                if (pSearchValue.ContainsKey(key_str) && !String.IsNullOrEmpty(pSearchValue[key_str]))
                {
                    return_str += "AND A.ModifyYearMon LIKE '%" + pSearchValue[key_str].Replace("'", "''") + "%' " + Environment.NewLine;
                }
			
				key_str = "SalaryCode";
                if (pSearchValue.ContainsKey(key_str) && !String.IsNullOrEmpty(pSearchValue[key_str]))
                {
                    return_str += "AND A.SalaryCode LIKE '%" + pSearchValue[key_str].Replace("'", "''") + "%' " + Environment.NewLine;
                }
			
				key_str = "empRemitNo";
                if (pSearchValue.ContainsKey(key_str) && !String.IsNullOrEmpty(pSearchValue[key_str]))
                {
                    return_str += "AND A.empRemitNo LIKE '%" + pSearchValue[key_str].Replace("'", "''") + "%' " + Environment.NewLine;
                }
			
				key_str = "ModifyDTimeS";
                if (pSearchValue.ContainsKey(key_str) && !String.IsNullOrEmpty(pSearchValue[key_str]))
                {
                    // ModifyDTimeS and ModifyDTimeE both filter ModifyDTime and form an inclusive
                    // range; either bound can be given alone.
                    return_str += "AND A.ModifyDTime >= '" + pSearchValue[key_str].Replace("'", "''") + "' " + Environment.NewLine;
                }
			
				key_str = "ModifyDTimeE";
                if (pSearchValue.ContainsKey(key_str) && !String.IsNullOrEmpty(pSearchValue[key_str]))
                {
                    return_str += "AND A.ModifyDTime <= '" + pSearchValue[key_str].Replace("'", "''") + "' " + Environment.NewLine;
                }
			
				key_str = "ModifyUser";
                if (pSearchValue.ContainsKey(key_str) && !String.IsNullOrEmpty(pSearchValue[key_str]))
                {
                    return_str += "AND A.ModifyUser LIKE '%" + pSearchValue[key_str].Replace("'", "''") + "%' " + Environment.NewLine;
                }
			
				// The __Encrypt columns are compared against the search text exactly as given,
				// with no transformation applied here.
				key_str = "Inspay__Encrypt";
                if (pSearchValue.ContainsKey(key_str) && !String.IsNullOrEmpty(pSearchValue[key_str]))
                {
                    return_str += "AND A.Inspay__Encrypt LIKE '%" + pSearchValue[key_str].Replace("'", "''") + "%' " + Environment.NewLine;
                }
			
				key_str = "InsCostm__Encrypt";
                if (pSearchValue.ContainsKey(key_str) && !String.IsNullOrEmpty(pSearchValue[key_str]))
                {
                    return_str += "AND A.InsCostm__Encrypt LIKE '%" + pSearchValue[key_str].Replace("'", "''") + "%' " + Environment.NewLine;
                }
			
				key_str = "InsCostd__Encrypt";
                if (pSearchValue.ContainsKey(key_str) && !String.IsNullOrEmpty(pSearchValue[key_str]))
                {
                    return_str += "AND A.InsCostd__Encrypt LIKE '%" + pSearchValue[key_str].Replace("'", "''") + "%' " + Environment.NewLine;
                }
			
            }
            // For example, with YearMon and empCode set, the result is two lines: an equality on
            // A.YearMon followed by a LIKE on A.empCode.
            return return_str;
        }

        public static DataTable SelectDDLData()
        {
            // Builds two computed columns: value joins the three key columns with colons, and text
            // is that value plus a space and empCode. WHERE and ORDER are null, so no filter or
            // sort is added here.
            return SelectAnyData("YearMon + ':' + InsKind + ':' + InsMID AS value, YearMon + ':' + InsKind + ':' + InsMID + ' ' + empCode AS text", null, null);
        }
	
		#endregion
		
		#endregion
		
		#region 資料異動

        #region Insert

        /// <summary>Insert 險別參加起訖異動檔</summary>
        /// <param name="dt">新增的 DataTable</param>
		public static int InsertData(DataTable pDt)
		{
			// Like the other bulk writes, all inserts share one scope, so one failing row rolls
			// back the whole table; a null table inserts nothing and returns 0.
			using (TransactionScope transaction = new TransactionScope())
			{
				int _Count = 0;
				try
				{
					if (pDt != null)
					{
						foreach (DataRow dr in pDt.Rows)
						{
							_Count += DB.Emp.DAT.SQL.formInsDifData.InsertData(dr);
						}
					}
					transaction.Complete();
				}
				catch (Exception)
				{
					throw;
				}
				return _Count;
			}
		}

        /// <summary>Insert 險別參加起訖異動檔</summary>
        /// <param name="dr">新增的 DataRow</param>
		public static int InsertData(DataRow pDr)
		{
			// The single-row overload opens its own scope too, so when called inside another scope
			// it joins that outer transaction and commits only when the outer one completes.
			using (TransactionScope transaction = new TransactionScope())
			{
				int _Count = 0;
				try
				{
					if (pDr != null)
					{
						// A null row skips the call; the scope completes with nothing done and 0
						// is returned.
						_Count += DB.Emp.DAT.SQL.formInsDifData.InsertData(pDr);
					}
					transaction.Complete();
				}
				catch (Exception)
				{
					throw;
				}
				return _Count;
			}
		}

        #endregion

        #region Delete

        #region 依WHERE、ORDER Delete

        /// <summary>依WHERE、ORDER DELETE險別參加起訖異動檔</summary>
        /// <param name="pWHERE">WHERE條件</param>
		/// <param name="pParameters">WHERE條件中的參數值</param>
		/// <param name="pMoneyField">有Money格式的欄位名稱</param>
        private static int DeleteAnyData(string pWHERE, Dictionary<string, object> pParameters, string[] pMoneyField)
        {
            // pParameters and pMoneyField go to the data layer unchanged along with the WHERE
            // text, and the three key arguments are null.
            using (TransactionScope transaction = new TransactionScope())
            {
                int _Count = 0;
                try
                {
                    // _Count is assigned rather than added to, since there is a single delete call
                    // and its returned count is the result.
                    _Count = DB.Emp.DAT.SQL.formInsDifData.DeleteData(pWHERE, pParameters, pMoneyField, null, null, null);
                    transaction.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
                return _Count;
            }
        }

        #endregion

        #region Delete 所有資料

        /// <summary>Delete 依主鍵(險別參加起訖異動檔)</summary>
        /// <param name="pYearMon">處理年月</param>
        public static int DeleteData(string pYearMon, string pInsKind, string pInsMID)
        {
            using (TransactionScope transaction = new TransactionScope())
            {
                int _Count = 0;
                try
                {
                    // The key overloads differ only in how many keys they pass; each omitted key
                    // goes as null.
                    _Count = DB.Emp.DAT.SQL.formInsDifData.DeleteData(null, null, null, pYearMon, pInsKind, pInsMID);
                    transaction.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
                return _Count;
            }
        }

		/// <summary>Delete 依主鍵(險別參加起訖異動檔)</summary>
		/// <param name="pYearMon">處理年月</param>
        public static int DeleteData(string pYearMon, string pInsKind)
		{
			using (TransactionScope transaction = new TransactionScope())
			{
				int _Count = 0;
				try
				{
                    _Count = DB.Emp.DAT.SQL.formInsDifData.DeleteData(null, null, null, pYearMon, pInsKind, null);
					transaction.Complete();
				}
				catch (Exception)
				{
					throw;
				}
				return _Count;
			}
		}

        /// <summary>Delete 依主鍵(險別參加起訖異動檔)</summary>
        /// <param name="pYearMon">處理年月</param>
        public static int DeleteData(string pYearMon)
        {
            using (TransactionScope transaction = new TransactionScope())
            {
                int _Count = 0;
                try
                {
                    _Count = DB.Emp.DAT.SQL.formInsDifData.DeleteData(null, null, null, pYearMon, null, null);
                    transaction.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
                return _Count;
            }
        }

        #endregion

        #endregion

        #region Update

        #region 依WHERE、ORDER Update

        /// <summary>依WHERE、ORDER 更新Update險別參加起訖異動檔</summary>
        /// <param name="pSET">UPDATE的SET條件</param>
        /// <param name="pWHERE">WHERE條件</param>
		/// <param name="pParameters">WHERE條件中的參數值</param>
		/// <param name="pMoneyField">有Money格式的欄位名稱</param>
        private static int UpdateAnyData(string pSET, string pWHERE, Dictionary<string, object> pParameters, string[] pMoneyField)
        {
            // Works like DeleteAnyData with an added SET fragment; the row argument is null
            // because the change is described by pSET and pWHERE.
            using (TransactionScope transaction = new TransactionScope())
            {
                int _Count = 0;
                try
                {
                    _Count = DB.Emp.DAT.SQL.formInsDifData.UpdateData(pSET, pWHERE, pParameters, pMoneyField, null);
                    transaction.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
                return _Count;
            }
        }

        #endregion

        #region Update

        /// <summary>Update 險別參加起訖異動檔</summary>
        /// <param name="dt">更新的 DataTable</param>
		public static int UpdateData(DataTable pDt)
		{
			using (TransactionScope transaction = new TransactionScope())
			{
				int _Count = 0;
				try
				{
					if (pDt != null)
					{
						foreach (DataRow dr in pDt.Rows)
						{
                            // Row-based updates pass null for SET, WHERE, parameters and money
                            // fields, so only the row is handed over; the counts add up across
                            // rows.
                            _Count += DB.Emp.DAT.SQL.formInsDifData.UpdateData(null, null, null, null, dr);
						}
					}
					transaction.Complete();
				}
				catch (Exception)
				{
					throw;
				}
				return _Count;
			}
		}

        /// <summary>Update 險別參加起訖異動檔</summary>
        /// <param name="dr">更新的 DataRow</param>
		public static int UpdateData(DataRow pDr)
		{
			using (TransactionScope transaction = new TransactionScope())
			{
				int _Count = 0;
				try
				{
					if (pDr != null)
					{
                        // A null row skips the update and returns 0 after completing the empty
                        // scope.
                        _Count += DB.Emp.DAT.SQL.formInsDifData.UpdateData(null, null, null, null, pDr);
					}
					transaction.Complete();
				}
				catch (Exception)
				{
					throw;
				}
				return _Count;
			}
		}

        #endregion

        #endregion

        #endregion

        #endregion
	}
}
