using System;
using System.Data;
using System.Data.SqlClient;
using MyDBTools;

namespace DB.SSO.DAT
{
    /// <summary>The rows an SSO sign-in provisions. The checks read through the configuration's SqlDbConnStr,
    /// the inserts write on the connection string handed in; inside a TransactionScope both run on the
    /// scope's connection (MyDBTools).</summary>
    public class SingleSignOnDB
    {
        /// <summary>Whether sysBaseUser has a user with the employee number (empCode).</summary>
        public bool Check_sysBaseUser_Exists_SSOUser(string sEmpNo)
        {
            return Convert.ToInt32(DBSQLTool.GetDBVal("SELECT COUNT(*) FROM sysBaseUser WHERE empCode = @empCode", Prms(("@empCode", sEmpNo)))) > 0;
        }

        /// <summary>The local department code the external one maps to, or "".</summary>
        public string Check_codExchangeDepCode_Exists_excDepCode(string excDepCode)
        {
            return Convert.ToString(DBSQLTool.GetDBVal("SELECT depCode FROM codExchangeDepCode WHERE excDepCode = @excDepCode", Prms(("@excDepCode", excDepCode))));
        }

        /// <summary>The code of the department with that name, or "".</summary>
        public string Check_codDepartName_Exists_DepName(string sDepName)
        {
            return Convert.ToString(DBSQLTool.GetDBVal("SELECT dptCode FROM codDepartName WHERE dptName = @dptName", Prms(("@dptName", sDepName))));
        }

        /// <summary>A new user under the next user number. sysBaseUser has no column for the SSO number:
        /// it is kept in usrUserID, the user's id at sign-in.</summary>
        public void Insert_sysBaseUser(string connTxt, string sSsoNo, string sEmpNo, string sEmpName, string depCode)
        {
            Exec(connTxt, "INSERT INTO sysBaseUser (PK_usrNo, usrUserID, empCode, usrName, depCode) " +
                "SELECT ISNULL(MAX(PK_usrNo), 0) + 1, @usrUserID, @empCode, @usrName, @depCode FROM sysBaseUser",
                ("@usrUserID", sSsoNo), ("@empCode", sEmpNo), ("@usrName", sEmpName), ("@depCode", depCode));
        }

        /// <summary>The employee as a payee under the employee number; the SSO number is kept in payAliasNo.</summary>
        public void Insert_basPayName(string connTxt, string sSsoNo, string sEmpNo, string sEmpName, string depCode)
        {
            Exec(connTxt, "INSERT INTO basPayName (payCode, empCode, payName, payAliasNo, dptCode) VALUES (@payCode, @empCode, @payName, @payAliasNo, @dptCode)",
                ("@payCode", sEmpNo), ("@empCode", sEmpNo), ("@payName", sEmpName), ("@payAliasNo", sSsoNo), ("@dptCode", depCode));
        }

        /// <summary>A department known by its name only, under the next numeric department code.</summary>
        public void Insert_codDepartName(string connTxt, string sDepName)
        {
            SqlConnection cn = DBSQLTool.NewCn(connTxt);
            try
            {
                int next = 1, n;
                foreach (DataRow dr in DBSQLTool.GetDBTable("SELECT dptCode FROM codDepartName", null, cn).Rows)
                    if (int.TryParse(dr[0].ToString(), out n) && n >= next) next = n + 1;
                DBSQLTool.GetDBExec("INSERT INTO codDepartName (dptCode, dptName) VALUES (@dptCode, @dptName)",
                    Prms(("@dptCode", next.ToString()), ("@dptName", sDepName)), cn);
            }
            finally { DBSQLTool.CloseCn(cn); }
        }

        /// <summary>Maps the external department code to the local one.</summary>
        public void Insert_codExchangeDepCode(string connTxt, string excDepCode, string depCode)
        {
            Exec(connTxt, "INSERT INTO codExchangeDepCode (excDepCode, depCode) VALUES (@excDepCode, @depCode)",
                ("@excDepCode", excDepCode), ("@depCode", depCode));
        }

        private static void Exec(string connTxt, string sql, params (string Name, string Value)[] values)
        {
            SqlConnection cn = DBSQLTool.NewCn(connTxt);
            try { DBSQLTool.GetDBExec(sql, Prms(values), cn); }
            finally { DBSQLTool.CloseCn(cn); }
        }

        private static DBBaseTool.ParameterCollection Prms(params (string Name, string Value)[] values)
        {
            var pc = new DBBaseTool.ParameterCollection();
            foreach (var v in values) pc.Add(DBSQLTool.GetSqlParameter(v.Name, v.Value, SqlDbType.NVarChar));
            return pc;
        }
    }
}
