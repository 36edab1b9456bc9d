/*
 * Wraps the single-sign-on lookups in yes/no checks, plus a check-then-insert routine that adds a
 * user to sysBaseUser when the employee number is not already present. Each method opens its own
 * TransactionScope and builds a fresh SingleSignOnBase. The checks turn an empty-string lookup
 * result into false and any other string into true. Only the insert path calls Complete, and only
 * it receives the configured connection string.
 */
using System;
using System.Configuration;
using System.Transactions;

namespace BL.SSO.Biz
{
    public class SSOControlBiz
    {
        /// <summary>
        /// Read once, when the class is first used; if the SqlDbConnStr entry is missing, the
        /// indexer yields null and the access surfaces as a TypeInitializationException.
        /// </summary>
        private static string sConnStr = ConfigurationManager.ConnectionStrings["SqlDbConnStr"].ConnectionString;

        /// <summary>
        /// 檢核是否存在 excDepCode 
        /// </summary>
        /// <returns> 
        /// 回傳值 True : 存在
        /// 回傳值 False : 不存在
        /// </returns>
        public bool Check_codExchangeDepCode_Exists_excDepCode(string excDepCode)
        {
            bool blResult = false;
            string excDepartNo = "";
            using (TransactionScope ts = new TransactionScope())
            {
                try
                {
                    SingleSignOnBase SSOBase = new SingleSignOnBase();
                    excDepartNo = SSOBase.Check_codExchangeDepCode_Exists_excDepCode(excDepCode);
                    // Only the exact empty string counts as not found; for example "" gives false,
                    // while "D01" gives true.
                    if (excDepartNo == "")
                    {
                        blResult = false;
                    }
                    else
                    {
                        blResult = true;
                    }
                }
                catch (Exception)
                {
                    // A bare throw keeps the original stack trace, and leaving the scope this way
                    // skips any completion.
                    throw;
                }
                // The value is returned from inside the using block, so the scope is disposed
                // after blResult is fixed.
                return blResult;
            }
        }
        /// <summary>
        /// 檢核是否存在 DepName 
        /// </summary>
        /// <returns> 
        /// 回傳值 True : 存在
        /// 回傳值 False : 不存在
        /// </returns>
        public bool Check_codDepartName_Exists_DepName(string sDepNo, string sDepName)
        {
            bool blResult = false;
            string sSaveDepNo = "";
            using (TransactionScope ts = new TransactionScope())
            {
                try
                {
                    SingleSignOnBase SSOBase = new SingleSignOnBase();
                    sSaveDepNo = SSOBase.Check_codDepartName_Exists_DepName(sDepName);
                    // Same rule as the exchange-code check: an empty department number means the
                    // name is not present.
                    if (sSaveDepNo == "")
                    {
                        blResult = false;
                    }
                    else
                    {
                        blResult = true;
                    }
                }
                catch (Exception)
                {
                    throw;
                }
                return blResult;
            }
        }

        /// <summary>
        /// 檢核 sysBaseUser 存在 SSO 使用者，如果不存在則進行資料 Insert。
        /// </summary>
        /// <returns>
        /// True : 成功
        /// False : 失敗
        /// </returns>
        public bool CheckSSOUser_And_InsertData(string sSsoNo, string sEmpNo, string sEmpName, string sDepNo, string sDepName)
        {
            bool blResult = false;
            bool IsSsoUser = false;
            string exchangeDepNo = "";
            using (TransactionScope ts = new TransactionScope())
            {
                try
                {
                    SingleSignOnBase SSOBase = new SingleSignOnBase();

                    // The insert runs only when this returns false, so calling the method again
                    // for the same employee adds nothing.
                    IsSsoUser = SSOBase.Check_sysBaseUser_Exists_SSOUser(sEmpNo);
                    if (!IsSsoUser)
                    {
                        // Maps the incoming department number through the exchange table; whatever
                        // comes back, even an empty string, is stored as the user's department
                        // code.
                        exchangeDepNo = SSOBase.Check_codExchangeDepCode_Exists_excDepCode(sDepNo);
                        SSOBase.Insert_sysBaseUser(sConnStr, sSsoNo, sEmpNo, sEmpName, exchangeDepNo);
                    }

                    // Complete must come after the insert; if the check or the insert throws, this
                    // line is skipped and disposing the scope rolls back any work enlisted in it.
                    ts.Complete();
                    // True covers both an existing user and a new insert; failures reach the
                    // caller as exceptions, never as false.
                    blResult = true;
                }
                catch (Exception)
                {
                    throw;
                }
                return blResult;
            }
        }
    }
}
