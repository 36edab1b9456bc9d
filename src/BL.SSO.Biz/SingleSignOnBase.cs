/*
 * Passes calls from the business checks straight to the SSO data-access class. Each method creates
 * a new SingleSignOnDB and forwards its arguments and result unchanged, so no state is kept
 * between calls. The lookups return a department code as a string. The insert methods take the
 * connection string from their caller rather than finding it themselves.
 */
using System.Transactions;


using SSODat = DB.SSO.DAT;

namespace BL.SSO.Biz
{
    /// <summary>
    /// Has no fields, so SSOControlBiz can create a new instance for every call.
    /// </summary>
    public class SingleSignOnBase
    {
        /// <summary>
        /// 檢核是否存在 sysBaseUser 
        /// </summary>
        /// <returns>Check Yes Or No.</returns>
        public bool Check_sysBaseUser_Exists_SSOUser(string sEmpNo)
        {
            // True when the employee number already exists as a user; SSOControlBiz inserts only
            // on false.
            return new SSODat.SingleSignOnDB().Check_sysBaseUser_Exists_SSOUser(sEmpNo);
        }
        /// <summary>
        /// 檢核是否存在 excDepCode 
        /// </summary>
        /// <returns>對應的部門代碼</returns>
        public string Check_codExchangeDepCode_Exists_excDepCode(string excDepCode)
        {
            // Returns the mapped department code; SSOControlBiz reads an empty string as no
            // mapping.
            return new SSODat.SingleSignOnDB().Check_codExchangeDepCode_Exists_excDepCode(excDepCode);
        }
        /// <summary>
        /// 檢核是否存在 DepName 
        /// </summary>
        /// <returns>對應的部門代碼</returns>
        public string Check_codDepartName_Exists_DepName(string sDepName)
        {
            // Looks up by name only and returns the department number found for it.
            return new SSODat.SingleSignOnDB().Check_codDepartName_Exists_DepName(sDepName);
        }
        /// <summary>
        /// 寫入 sysBaseUser 
        /// </summary>
        /// <returns>沒有回傳值</returns>
        public void Insert_sysBaseUser(string tmpConnectionTxt, string sSsoNo, string sEmpNo, string sEmpName, string depCode)
        {
            // When called from CheckSSOUser_And_InsertData, depCode is the exchanged code from the
            // lookup above, not the raw department number.
            new SSODat.SingleSignOnDB().Insert_sysBaseUser(tmpConnectionTxt, sSsoNo, sEmpNo, sEmpName, depCode);
        }
        /// <summary>
        /// 寫入 basPayName 
        /// </summary>
        /// <returns>沒有回傳值</returns>
        public void Insert_basPayName(string tmpConnectionTxt, string sSsoNo, string sEmpNo, string sEmpName, string depCode)
        {
            // Takes the same arguments as the sysBaseUser insert but forwards them to the
            // basPayName insert.
            new SSODat.SingleSignOnDB().Insert_basPayName(tmpConnectionTxt, sSsoNo, sEmpNo, sEmpName, depCode);
        }
        /// <summary>
        /// 寫入 codDepartName 
        /// </summary>
        /// <returns>沒有回傳值</returns>
        public void Insert_codDepartName(string tmpConnectionTxt, string sEmpName)
        {
            new SSODat.SingleSignOnDB().Insert_codDepartName(tmpConnectionTxt, sEmpName);
        }
        /// <summary>
        /// 寫入 codExchangeDepCode 
        /// </summary>
        /// <returns>沒有回傳值</returns>
        public void Insert_codExchangeDepCode(string tmpConnectionTxt, string sEmpNo, string sEmpName)
        {
            new SSODat.SingleSignOnDB().Insert_codExchangeDepCode(tmpConnectionTxt, sEmpNo, sEmpName);
        }
    }
}
