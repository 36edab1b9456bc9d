using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using MyDBTools;

// BL.Emp.BIZ's tables on the shared EmpTable piece: each names its key columns, a view its FROM, plus the named queries it has.
namespace DB.Emp.DAT.SQL
{
    public class basBankDFTop : EmpTable<basBankDFTop>
    {
        protected override string[] Keys => new[] { "BankNo" };

        /// <summary>The layout of the bank in use: its detail rows with the header's and the field code's columns, in RowPosition/OrderNo order.</summary>
        public static DataTable SelectDataAndDetail(string pSELECT, string pWHERE, string pORDER, string pBankNo) =>
            Select("(SELECT D.*, T.BankName, T.BranchNo, T.PayBankAccount, T.CompanyNo, T.YearLength, T.DoubleBytes, T.UseFlag, T.BankPayKind,"
                + " C.cbcCode, C.cbcName, C.cbcField FROM basBankDFDetail D JOIN basBankDFTop T ON T.BankNo = D.BankNo"
                + " LEFT JOIN codBankDFColumn C ON C.cbcCode = D.VariableName) A",
                pSELECT, "AND ISNULL(A.UseFlag, '0') = '1' " + pWHERE, pORDER ?? "A.RowPosition, A.OrderNo", pBankNo);
    }

    public class basBankDFDetail : EmpTable<basBankDFDetail> { protected override string[] Keys => new[] { "BankNo", "OrderNo" }; }
    public class codBankDFColumn : EmpTable<codBankDFColumn> { protected override string[] Keys => new[] { "cbcCode" }; }
    public class cspAccNo : EmpTable<cspAccNo> { protected override string[] Keys => new[] { "AccNo" }; }
    public class cspRemitFee : EmpTable<cspRemitFee> { protected override string[] Keys => new[] { "AccNo", "BillBankNo" }; }
    public class codDepartName : EmpTable<codDepartName> { protected override string[] Keys => new[] { "dptCode" }; }
    public class codCountryData : EmpTable<codCountryData> { protected override string[] Keys => new[] { "ctryCode" }; }
    public class codClassData : EmpTable<codClassData> { protected override string[] Keys => new[] { "clsCode" }; }
    public class codZipName : EmpTable<codZipName> { protected override string[] Keys => new[] { "zipCode", "zipLevel", "zipPost" }; }
    public class codRPData : EmpTable<codRPData> { protected override string[] Keys => new[] { "RPCode" }; }
    public class basPayName : EmpTable<basPayName> { protected override string[] Keys => new[] { "payCode" }; }
    public class sysBaseUser : EmpTable<sysBaseUser> { protected override string[] Keys => new[] { "PK_usrNo" }; }
    public class basIncomeTaxDetail : EmpTable<basIncomeTaxDetail> { protected override string[] Keys => new[] { "IncomYearMon", "IncomID", "TaxNo", "TaxKindNo" }; }

    public class basInsPayData : EmpTable<basInsPayData>
    {
        protected override string[] Keys => new[] { "YearMon", "InsKind", "InsMID" };

        /// <summary>The remittance number of the row with the row's key.</summary>
        public static int UpdateRemitData(DataRow pDr) => Set(pDr, new[] { "YearMon", "InsKind", "InsMID" }, "empRemitNo");
    }

    public class formInsDifData : EmpTable<formInsDifData>
    {
        protected override string[] Keys => new[] { "YearMon", "InsKind", "InsMID" };

        /// <summary>The remittance number of the employee's rows changed with the salary batch (ModifyYearMon, SalaryCode).</summary>
        public static int UpdateRemitData(DataRow pDr) => Set(pDr, new[] { "ModifyYearMon", "SalaryCode", "empCode" }, "empRemitNo");
    }

    public class salyMainData : EmpTable<salyMainData>
    {
        protected override string[] Keys => new[] { "empYearMon", "empCode", "SalaryCode" };

        /// <summary>The export-done flag and the remittance date, number and batch of the row with the row's key.</summary>
        public static int UpdateRemitData(DataRow pDr) => Set(pDr, new[] { "empYearMon", "empCode", "SalaryCode" }, "empNotUpdate", "empRemitdate", "empRemitNO", "empRemitbat");

        /// <summary>The salary rows with the employee's number and name and the payee bank split into BankNo (3) and BankSubNo (the rest).</summary>
        public static DataTable SelectExportData(string pSELECT, string pWHERE, string pORDER, string pEmpYearMon, string pEmpCode, string pSalaryCode) =>
            Select("(SELECT S.*, E.empNum, E.empName, SUBSTRING(S.paydBankSubNo, 1, 3) AS BankNo, SUBSTRING(S.paydBankSubNo, 4, 10) AS BankSubNo"
                + " FROM salyMainData S LEFT JOIN basEmployee E ON E.empCode = S.empCode) A", pSELECT, pWHERE, pORDER, pEmpYearMon, pEmpCode, pSalaryCode);

        /// <summary>Per employee, the sum (SalaryPay) of the pay item (by number or by source number) over the months.</summary>
        public static DataTable SelectPayItemMoneyGroupByEmpCodeData(string pempCode, string ppayItemNOSour, string ppayItemNO, string pEmpYearMonS, string pEmpYearMonE)
        {
            var pc = new DBBaseTool.ParameterCollection();
            string where = " WHERE empYearMon BETWEEN @ymS AND @ymE";
            pc.Add(new SqlParameter("@ymS", pEmpYearMonS ?? ""));
            pc.Add(new SqlParameter("@ymE", pEmpYearMonE ?? "999999"));
            foreach (var (col, v) in new[] { ("empCode", pempCode), ("payItemNOSour", ppayItemNOSour), ("payItemNO", ppayItemNO) })
                if (v != null) { where += " AND " + col + " = @" + col; pc.Add(new SqlParameter("@" + col, v)); }
            return DBSQLTool.GetDBTable("SELECT empCode, SUM(payItemMoney) AS SalaryPay FROM salyPayItemData" + where + " GROUP BY empCode ORDER BY empCode", pc);
        }
    }

    public class basIncomeTax : EmpTable<basIncomeTax>
    {
        protected override string[] Keys => new[] { "IncomYear", "IncomID", "TaxNo", "TaxKindNo" };

        /// <summary>Deletes the index rows whose months lie within the range.</summary>
        public static int DeleteIncomeTaxData(string pIncomYearMonS, string pIncomYearMonE) =>
            DeleteData("AND A.IncomStartDate >= @ymS AND A.IncomEndDate <= @ymE", new Dictionary<string, object> { { "@ymS", pIncomYearMonS }, { "@ymE", pIncomYearMonE } }, null);

        /// <summary>Adds to the year's index one row per payee, income class and tax kind: the sums of the range's payment details.</summary>
        public static int IncomeTaxDetail2IncomeTax(string pIncomYear, string pIncomYearMonS, string pIncomYearMonE)
        {
            var pc = new DBBaseTool.ParameterCollection();
            pc.Add(new SqlParameter("@y", pIncomYear));
            pc.Add(new SqlParameter("@ymS", pIncomYearMonS));
            pc.Add(new SqlParameter("@ymE", pIncomYearMonE));
            return DBSQLTool.GetDBExec("INSERT INTO basIncomeTax (IncomYear, IncomID, TaxNo, TaxKindNo, TaxIDKind, empCode, empName, empAddr, ctryCode,"
                + " IncomSum, IncomTax, IncomPay, IncomStartDate, IncomEndDate)"
                + " SELECT @y, IncomID, TaxNo, TaxKindNo, MAX(TaxIDKind), MAX(empCode), MAX(empName), MAX(empAddr), MAX(ctryCode),"
                + " SUM(IncomSum), SUM(IncomTax), SUM(IncomPay), MIN(IncomYearMon), MAX(IncomYearMon)"
                + " FROM basIncomeTaxDetail WHERE IncomYearMon BETWEEN @ymS AND @ymE GROUP BY IncomID, TaxNo, TaxKindNo", pc);
        }
    }

    public class basEmployee : EmpTable<basEmployee>
    {
        protected override string[] Keys => new[] { "empCode", "empDepCode" };
        protected override string[] Pk => new[] { "empCode" };

        /// <summary>The salary kinds in use, as value and text.</summary>
        public static DataTable SelectEmpKindData(string pSELECT, string pWHERE, string pORDER) =>
            SelectData(pSELECT ?? "DISTINCT A.empSalKind AS value, A.empSalKind AS text", "AND A.empSalKind IS NOT NULL " + pWHERE, pORDER ?? "value");

        /// <summary>The class code (empClassCode) of the employee (empCode) the entries name ("@" optional).</summary>
        public static int UpdateClassCodeData(Dictionary<string, object> pDty)
        {
            var p = new Dictionary<string, object>();
            foreach (var e in pDty) p["@" + e.Key.TrimStart('@')] = e.Value;
            return UpdateData("empClassCode = @empClassCode", null, p, null, null);
        }
    }

    public class codDepMgr : EmpTable<codDepMgr>
    {
        protected override string[] Keys => new[] { "dptCode", "payCode" };

        /// <summary>The managers with their pay name's employee (empCode, empNum, empName).</summary>
        public static DataTable SelectExtData(string pSELECT, string pWHERE, string pORDER, string pdptCode, string ppayCode) =>
            Select("(SELECT M.*, E.empCode, E.empNum, E.empName FROM codDepMgr M LEFT JOIN basPayName P ON P.payCode = M.payCode"
                + " LEFT JOIN basEmployee E ON E.empCode = P.empCode) A", pSELECT, pWHERE, pORDER, pdptCode, ppayCode);
    }

    public class basEmpRPData : EmpTable<basEmpRPData>
    {
        protected override string[] Keys => new[] { "empCode", "RPDate", "RPCode" };
        const string Ext = "(SELECT R.*, C.RPName, K.clsName, E.empNum, E.empName, E.empEMail, E.empDepCode AS dptCode, E.empLeaveFlag"
            + " FROM basEmpRPData R LEFT JOIN codRPData C ON C.RPCode = R.RPCode LEFT JOIN codClassData K ON K.clsCode = R.RPClassCode"
            + " LEFT JOIN basEmployee E ON E.empCode = R.empCode) A";

        /// <summary>One row per employee, date and group: the group's kind, count and money.</summary>
        public static DataTable SelectGroupData(string pSELECT, string pWHERE, string pORDER, string pempCode, System.DateTime? pRPDate, string pRPGroupNo) =>
            Db.Select("(SELECT empCode, RPDate, RPGroupNo, MAX(RPKind) AS RPKind, SUM(RPCount) AS RPCount, SUM(RPMoney) AS RPMoney, MAX(RPMemo) AS RPMemo"
                + " FROM basEmpRPData GROUP BY empCode, RPDate, RPGroupNo) A", pSELECT, pWHERE, pORDER ?? "A.empCode, A.RPDate, A.RPGroupNo",
                "basEmpRPData", new[] { "empCode", "RPDate", "RPGroupNo" }, new object[] { pempCode, pRPDate, pRPGroupNo });

        /// <summary>The rows with their code's name, class name and employee.</summary>
        public static DataTable SelectCodExtData(string pSELECT, string pWHERE, string pORDER, string pempCode, string pRPGroupNo) =>
            Db.Select(Ext, pSELECT, pWHERE, pORDER ?? "A.empCode, A.RPDate, A.RPCode", "basEmpRPData", new[] { "empCode", "RPGroupNo" }, new object[] { pempCode, pRPGroupNo });

        /// <summary>The rows not mailed yet (RPEmailFlag not '1'), with the employee's mail.</summary>
        public static DataTable SelectSendMailListData() => Select(Ext, null, "AND ISNULL(A.RPEmailFlag, '0') <> '1'", "A.empNum, A.RPDate");

        /// <summary>The mail list by employee number and name (part), department, code and leave flag; blank means any.</summary>
        public static DataTable SelectSendMailListData(string empNum, string empName, string dptCode, string RPCode, string leaveFlag)
        {
            var pc = new DBBaseTool.ParameterCollection();
            string where = "";
            foreach (var (cond, name, v) in new[] { ("A.empNum LIKE '%' + @empNum + '%'", "@empNum", empNum), ("A.empName LIKE '%' + @empName + '%'", "@empName", empName),
                ("A.dptCode = @dptCode", "@dptCode", dptCode), ("A.RPCode = @RPCode", "@RPCode", RPCode), ("ISNULL(A.empLeaveFlag, '0') = @leaveFlag", "@leaveFlag", leaveFlag) })
                if (!string.IsNullOrEmpty(v)) { where += " AND " + cond; pc.Add(new SqlParameter(name, v)); }
            return Db.Select(Ext, null, where, "A.empNum, A.RPDate", "basEmpRPData", new string[0], null, pc);
        }

        /// <summary>The class codes as value and text.</summary>
        public static DataTable SelectDDLcodClassData(string pSELECT, string pWHERE, string pORDER) =>
            codClassData.SelectData(pSELECT ?? "A.clsCode AS value, A.clsName AS text", pWHERE, pORDER ?? "value");

        static readonly string[] RemitKeys = { "empYearMon", "SalaryCode", "empCode", "RPCode" };

        /// <summary>Stamps the remittance on the employee's row of the code paid with the salary batch.</summary>
        public static int UpdateRemitData(string empYearMon, string empCode, string RPCode, string SalaryCode, System.DateTime empRemitdate, string empRemitNO, string empRemitbat, string ModifyUser) =>
            Set(Row(empYearMon, SalaryCode, empCode, RPCode, empRemitdate, empRemitNO, empRemitbat, ModifyUser), RemitKeys, "empRemitDate", "empRemitNo", "empRemitbat", "ModifyUser", "ModifyDTime");

        /// <summary>Clears the remittance of that row.</summary>
        public static int CancelRemit(string empYearMon, string salaryCode, string empCode, string RPCode, string modifyUser) =>
            Set(Row(empYearMon, salaryCode, empCode, RPCode, null, null, null, modifyUser), RemitKeys, "empRemitDate", "empRemitNo", "empRemitbat", "ModifyUser", "ModifyDTime");

        static DataRow Row(params object[] v)
        {
            var dt = new DataTable();
            foreach (var c in new[] { "empYearMon", "SalaryCode", "empCode", "RPCode", "empRemitDate", "empRemitNo", "empRemitbat", "ModifyUser", "ModifyDTime" }) dt.Columns.Add(c, typeof(object));
            var r = dt.Rows.Add(v);
            r["ModifyDTime"] = System.DateTime.Now;
            return r;
        }
    }

    public class basFestivalGift : EmpTable<basFestivalGift>
    {
        protected override string[] Keys => new[] { "formYearMon", "empCode", "fgfKind", "empBoundYear" };

        /// <summary>The gifts not mailed yet (fgfEmailFlag not '1'), with the employee's number, name and mail.</summary>
        public static DataTable SelectSendMailListData() =>
            Select("(SELECT G.*, E.empNum, E.empName, E.empEMail FROM basFestivalGift G LEFT JOIN basEmployee E ON E.empCode = G.empCode) A",
                null, "AND ISNULL(A.fgfEmailFlag, '0') <> '1'", "A.formYearMon, A.empNum");
    }

    public class basSearchBonus : EmpTable<basSearchBonus>
    {
        protected override string[] Keys => new[] { "formYearMon", "empCode" };

        /// <summary>The bonuses not mailed yet (srhBnsEmailFlag not '1'), with the employee's number, name and mail.</summary>
        public static DataTable SelectSendMailListData() =>
            Select("(SELECT B.*, E.empNum, E.empName, E.empEMail FROM basSearchBonus B LEFT JOIN basEmployee E ON E.empCode = B.empCode) A",
                null, "AND ISNULL(A.srhBnsEmailFlag, '0') <> '1'", "A.formYearMon, A.empNum");
    }

    public class basEmpTraing : EmpTable<basEmpTraing>
    {
        protected override string[] Keys => new[] { "traNo", "empCode", "traGroupNo" };
        protected override string[] Pk => new[] { "traNo" };
        protected override string From => "(SELECT T.*, E.empNum, E.empName FROM basEmpTraing T LEFT JOIN basEmployee E ON E.empCode = T.empCode) A"
            + " LEFT JOIN basEmployee E ON E.empCode = A.empCode";

        /// <summary>The training report: each record with the employee and its cost as 總金額 (the callers filter on A. and E.).</summary>
        public static DataTable SelectRptTrainingData(string pSELECT, string pWHERE, string pORDER) =>
            Select("basEmpTraing A LEFT JOIN basEmployee E ON E.empCode = A.empCode",
                pSELECT ?? "A.traNo, A.traGroupNo, A.empCode, E.empNum, E.empName, A.traDate, A.traKind, A.traName, A.traHours, A.traMoney AS 總金額",
                pWHERE, pORDER ?? "E.empNum, A.traDate");

        /// <summary>Deletes the record (pTraNo) or the employee's or group's records, whichever are given.</summary>
        public static new int DeleteData(string pTraNo, string pEmpCode, string pTraGroupNo) => DeleteData(null, null, null, pTraNo, pEmpCode, pTraGroupNo);

        public static DataTable SelectbasEmpTraingDT(string strWhereTxt) => SelectData(null, strWhereTxt, "A.traDate, A.traNo");
    }

    public class basEmpRankLevelCtrl : EmpTable<basEmpRankLevelCtrl>
    {
        protected override string[] Keys => new[] { "rlcRankCode", "rlcLevelCode" };

        public static DataTable SelectbasEmpRankLevelCtrlDT(string strSelectTxt, string strWhereTxt, string strOrderTxt) => SelectData(strSelectTxt, strWhereTxt, strOrderTxt);

        public static void InsertbasEmpRankLevelCtrlDT(DataTable dt) { foreach (DataRow r in dt.Rows) InsertData(r); }

        public static void DeletebasEmpRankLevelCtrlDT(string strWhereTxt) => DeleteData(strWhereTxt, null, null);
    }

    public class basTrialAssess : EmpTable<basTrialAssess>
    {
        protected override string[] Keys => new[] { "formYearMon", "empCode", "trlNo" };
        protected override string From => "(SELECT T.*, E.empNum, E.empName, E.empDepCode, D.dptName FROM basTrialAssess T LEFT JOIN basEmployee E ON E.empCode = T.empCode"
            + " LEFT JOIN codDepartName D ON D.dptCode = E.empDepCode) A";

        /// <summary>Inserts the rows on the caller's connection and transaction (none: the ambient scope's or an own connection).</summary>
        public static void InsertbasTrialAssessDT(DataTable dt, ref SqlConnection conn, ref SqlTransaction tran)
        {
            foreach (DataRow r in dt.Rows) Db.Insert("basTrialAssess", r, conn, tran);
        }

        public static void UpdatebasTrialAssessDT(DataTable dt, ref SqlConnection conn, ref SqlTransaction tran)
        {
            foreach (DataRow r in dt.Rows) Db.Update("basTrialAssess", r, new[] { "formYearMon", "empCode", "trlNo" }, null, conn, tran);
        }

        public static DataTable SelectbasTrialAssessDT(string strWhereTxt) => SelectData(null, strWhereTxt, "A.formYearMon, A.empCode, A.trlNo");

        public static DataTable SelectbasTrialAssessDT(string formYearMon, string empCode) => SelectData(null, null, "A.trlNo", formYearMon, empCode);

        /// <summary>Rows BRowID to ERowID (1-based, newest month first) of those matching the WHERE (its parameters in dc); a flag
        /// given keeps the rows with that postpone flag.</summary>
        public static DataTable SelectbasTrialAssessPageDT(string strWhereTxt, int BRowID, int ERowID, Dictionary<string, string> dc, string strShowPostponeFlag)
        {
            var pc = new DBBaseTool.ParameterCollection();
            if (dc != null) foreach (var p in dc) pc.Add(new SqlParameter(p.Key.StartsWith("@") ? p.Key : "@" + p.Key, p.Value));
            if (!string.IsNullOrEmpty(strShowPostponeFlag))
            {
                strWhereTxt += " AND ISNULL(A.trlPostponeFlag, '0') = @pPostponeFlag";
                pc.Add(new SqlParameter("@pPostponeFlag", strShowPostponeFlag));
            }
            pc.Add(new SqlParameter("@pB", BRowID));
            pc.Add(new SqlParameter("@pE", ERowID));
            string from = "(SELECT ROW_NUMBER() OVER (ORDER BY A.formYearMon DESC, A.empNum, A.trlNo) AS RowID, A.* FROM " + new basTrialAssess().From
                + " WHERE 1=1 " + strWhereTxt + ") A";
            return Db.Select(from, null, "AND A.RowID BETWEEN @pB AND @pE", "A.RowID", "basTrialAssess", new string[0], null, pc);
        }

        public static DataTable RptbasTrialAssessDT(string formYearMon, string empCode, string trlNo) => SelectData(null, null, null, formYearMon, empCode, trlNo);

        /// <summary>The employee's next assessment number.</summary>
        public static int GetNewTrlNo(string empCode) =>
            System.Convert.ToInt32(DBSQLTool.GetDBVal("SELECT ISNULL(MAX(trlNo), 0) + 1 FROM basTrialAssess WHERE empCode = @empCode",
                new DBBaseTool.ParameterCollection { new SqlParameter("@empCode", empCode) }));

        /// <summary>The employee's postponed assessments.</summary>
        public static DataTable SelectEmpPostponeDT(string empCode) => SelectData(null, "AND ISNULL(A.trlPostponeFlag, '0') = '1'", "A.formYearMon, A.trlNo", null, empCode);
    }

    public static class basBaseData
    {
        /// <summary>The organisation's base data.</summary>
        public static DataTable SelectBasBaseDataDT() => DBSQLTool.GetDBTable("SELECT * FROM basBaseData");
    }

    public static class RptBasEmpRPData
    {
        /// <summary>The reward and punishment report: each record with the employee, department and code name (the WHERE on A., E., D., C.).</summary>
        public static DataTable GetBasEmpRPDataRptDT(string strWhereTxt) =>
            DBSQLTool.GetDBTable("SELECT A.*, E.empNum, E.empName, E.empDepCode, D.dptName, C.RPName FROM basEmpRPData A"
                + " LEFT JOIN basEmployee E ON E.empCode = A.empCode LEFT JOIN codDepartName D ON D.dptCode = E.empDepCode"
                + " LEFT JOIN codRPData C ON C.RPCode = A.RPCode WHERE 1=1 " + strWhereTxt + " ORDER BY E.empNum, A.RPDate, A.RPCode");
    }

    public static class RptTrialEmpList
    {
        /// <summary>The employees on probation (a trial date) with their department and assessments so far (the WHERE on A., D.).</summary>
        public static DataTable GetTrialEmpListDT(string strWhereTxt) =>
            DBSQLTool.GetDBTable("SELECT A.empCode, A.empNum, A.empName, A.empDepCode, D.dptName, A.empComeDate, A.empTrialDate,"
                + " (SELECT COUNT(*) FROM basTrialAssess T WHERE T.empCode = A.empCode) AS trlCount FROM basEmployee A"
                + " LEFT JOIN codDepartName D ON D.dptCode = A.empDepCode WHERE A.empTrialDate IS NOT NULL " + strWhereTxt + " ORDER BY A.empNum");
    }
}
