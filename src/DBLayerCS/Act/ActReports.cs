using System.Data;
using System.Data.SqlClient;
using System.Linq;
using MyDBTools;

// The stage and report-data queries of BL.Act.WS (PayStage, RptGen, RptCash, MainStage, ServerFuncs). Each selects from a base set
// of rows aliased A: the given keys (non-null ones) and the type list ("1,2": Type IN) filter it, then the caller's fragments.
namespace DB.Act.DAT.SQL
{
    internal static class ActQuery
    {
        /// <summary>One row per payment line: the payment (P), its case (M), its visa line (V, filed under the payment's case through
        /// ISNULL(acmNoPrv, acmNo)), subject names, unit, and the plan's level names joined by "##", level 1 first.
        /// Type: the payment's kind, '1' provisional (暫付), '2' payment, '3' settlement of a provisional payment (沖暫付).</summary>
        internal const string Lines = "SELECT ISNULL(P.acpType, '2') AS Type, P.acmYear, P.acmNo, P.acmNo AS acmNoTop, P.acmNo1, P.acpPayYear, P.acpPayNo,"
            + " P.acpPayNoPrv, P.acpMarkDate, MONTH(P.acpMarkDate) AS acpPayMonth, DAY(P.acpMarkDate) AS acpPayDay, M.acmWordNum AS BarCode,"
            + " P.acpMemo, P.acpSubMemo, P.acpEtcPayment, P.acpEtcPayWordNum, P.acpProdVisaKind, P.acpPrePayName, M.acmSubMemo, M.acmWorkUserNo,"
            + " M.acmAgentName AS AgentName, D.dptName, V.acvPlanCode, V.acvOutlayYear, V.acvOutlayCode, O.oulOutlayName,"
            + " (SELECT STRING_AGG(C.plnPlanName, '##') WITHIN GROUP (ORDER BY LEN(C.plnPlanCode)) FROM codPlanCode C WHERE C.codCodeVer = V.acvOutlayYear"
            + " AND C.plnPlanCode <> '' AND V.acvPlanCode LIKE C.plnPlanCode + '%') AS 業務計畫名稱,"
            + " V.acvMemo, V.acvDesc, V.acvMoneyPer, V.acvMoney, V.acvPlanCode AS GroupField"
            + " FROM actPay P JOIN actMain M ON M.acmYear = P.acmYear AND M.acmNo = P.acmNo"
            + " JOIN actPayVisa V ON V.acmYear = P.acmYear AND ISNULL(V.acmNoPrv, V.acmNo) = P.acmNo AND V.acpPayYear = P.acpPayYear AND V.acpPayNo = P.acpPayNo"
            + " LEFT JOIN codOutlayCode O ON O.codCodeVer = V.acvOutlayYear AND O.oulOutlayCode = V.acvOutlayCode"
            + " LEFT JOIN codDepartName D ON D.dptCode = M.acmWorkUnitNo";

        /// <summary>The columns of a payment as one voucher row (grouped by payment); its GroupField is the payment number.</summary>
        internal const string Voucher = "A.acmYear, A.acmNoTop, A.acpPayYear, A.acpPayNo, A.acpEtcPayWordNum, A.BarCode, A.acpSubMemo, A.acpMemo, A.acpEtcPayment,"
            + " A.acpProdVisaKind, A.AgentName";

        internal static DataTable Select(string pBase, string pSELECT, string pWHERE, string pORDER, string pGROUP, string pType, params (string Col, object Val)[] pKeys)
        {
            var pc = new DBBaseTool.ParameterCollection();
            string sql = "SELECT " + (pSELECT ?? "A.*") + " FROM (" + pBase + ") A WHERE 1=1";
            for (int i = 0; i < pKeys.Length; i++)
            {
                if (pKeys[i].Val == null) continue;
                sql += " AND " + pKeys[i].Col.Replace("@", "@Key" + i);
                pc.Add(new SqlParameter("@Key" + i, pKeys[i].Val));
            }
            if (pType != null)
            {
                var types = pType.Split(',');
                sql += " AND A.Type IN (" + string.Join(", ", types.Select((t, i) => "@Type" + i)) + ")";
                for (int i = 0; i < types.Length; i++) pc.Add(new SqlParameter("@Type" + i, types[i].Trim()));
            }
            sql += " " + pWHERE + (pGROUP == null ? "" : " GROUP BY " + pGROUP) + (string.IsNullOrWhiteSpace(pORDER) ? "" : " ORDER BY " + pORDER);
            return DBSQLTool.GetDBTable(sql, pc);
        }

        /// <summary>Lines of the payment keys given: (column, value) with "@" standing for the parameter.</summary>
        internal static DataTable Pay(string pSELECT, string pWHERE, string pORDER, string pGROUP, int? pacmYear, int? pacmNo, int? pacpPayYear, int? pacpPayNo, int? pacpPayNoPrv, string pType)
            => Select(Lines, pSELECT, pWHERE, pORDER, pGROUP, pType, ("A.acmYear = @", pacmYear), ("A.acmNo = @", pacmNo), ("A.acpPayYear = @", pacpPayYear),
                ("A.acpPayNo = @", pacpPayNo), ("A.acpPayNoPrv = @", pacpPayNoPrv));
    }

    public static class PayStage
    {
        /// <summary>The payment lines (Type, plan and outlay codes, outlay name, amount ...).</summary>
        public static DataTable SelectBaseData(string pSELECT, string pWHERE, string pORDER, int? pacmYear, int? pacmNo, int? pacpPayYear, int? pacpPayNo, int? pacpPayNoPrv, string pType, string pTableName = null)
            => ActQuery.Pay(pSELECT, pWHERE, pORDER ?? "A.Type, A.acvPlanCode, A.acvOutlayYear, A.acvOutlayCode", null, pacmYear, pacmNo, pacpPayYear, pacpPayNo, pacpPayNoPrv, pType);
    }

    public static class RptGen
    {
        const string Counts = "A.acpPayNo AS GroupField, COUNT(DISTINCT A.acvPlanCode) AS 計畫個數, COUNT(DISTINCT A.acvOutlayCode) AS 用途別個數, SUM(A.acvMoney) AS acvMoney";

        /// <summary>Voucher rows: one per payment and Type, with the plan code its lines share ("" when they differ).</summary>
        public static DataTable SelectGen01_4Data(string pSELECT, string pWHERE, string pORDER, int? pacmYear, int? pacmNo, int? pacpPayYear, int? pacpPayNo, int? pacpPayNoPrv, string pType, string pTableName = null)
            => ActQuery.Pay(pSELECT ?? "A.Type, CASE WHEN COUNT(DISTINCT A.acvPlanCode) = 1 THEN MIN(A.acvPlanCode) ELSE '' END AS PlanCode, " + ActQuery.Voucher + ", " + Counts,
                pWHERE, pORDER ?? "A.acpPayYear, A.acpPayNo, A.Type", "A.Type, " + ActQuery.Voucher, pacmYear, pacmNo, pacpPayYear, pacpPayNo, pacpPayNoPrv, pType);

        /// <summary>Voucher rows: one per payment and Type.</summary>
        public static DataTable SelectGen01_1Data(string pSELECT, string pWHERE, string pORDER, int? pacmYear, int? pacmNo, int? pacpPayYear, int? pacpPayNo, int? pacpPayNoPrv, string pType, string pTableName = null)
            => ActQuery.Pay(pSELECT ?? "A.Type, " + ActQuery.Voucher + ", " + Counts, pWHERE, pORDER ?? "A.acpPayYear, A.acpPayNo, A.Type", "A.Type, " + ActQuery.Voucher,
                pacmYear, pacmNo, pacpPayYear, pacpPayNo, pacpPayNoPrv, pType);

        /// <summary>Voucher rows: one per payment, Type and plan code.</summary>
        public static DataTable SelectGen01_2Data(string pSELECT, string pWHERE, string pORDER, int? pacmYear, int? pacmNo, int? pacpPayYear, int? pacpPayNo, int? pacpPayNoPrv, string pType, string pTableName = null)
            => ActQuery.Pay(pSELECT ?? "A.Type, A.acvPlanCode AS PlanCode, " + ActQuery.Voucher + ", " + Counts, pWHERE, pORDER ?? "A.acpPayYear, A.acpPayNo, A.Type, A.acvPlanCode",
                "A.Type, A.acvPlanCode, " + ActQuery.Voucher, pacmYear, pacmNo, pacpPayYear, pacpPayNo, pacpPayNoPrv, pType);

        /// <summary>Voucher rows: one per payment, with borrower (acpPrePayName), unit and date.</summary>
        public static DataTable SelectGen01_3Data(string pSELECT, string pWHERE, string pORDER, int? pacmYear, int? pacmNo, int? pacpPayYear, int? pacpPayNo, int? pacpPayNoPrv, string pType, string pTableName = null)
            => ActQuery.Pay(pSELECT ?? ActQuery.Voucher + ", A.acpPrePayName, A.dptName, A.acpMarkDate, " + Counts, pWHERE, pORDER ?? "A.acpPayYear, A.acpPayNo",
                ActQuery.Voucher + ", A.acpPrePayName, A.dptName, A.acpMarkDate", pacmYear, pacmNo, pacpPayYear, pacpPayNo, pacpPayNoPrv, pType);

        /// <summary>The payment lines with plan name, for the cost-sharing sheet.</summary>
        public static DataTable SelectGen03Data(string pSELECT, string pWHERE, string pORDER, int? pacmYear, int? pacmNo, int? pacpPayYear, int? pacpPayNo, int? pacpPayNoPrv, string pType, string pTableName = null)
            => ActQuery.Pay(pSELECT, pWHERE, pORDER ?? "A.acpPayYear, A.acpPayNo, A.acvPlanCode, A.acvOutlayCode", null, pacmYear, pacmNo, pacpPayYear, pacpPayNo, pacpPayNoPrv, pType);

        /// <summary>The payment lines with sharing agency (acvDesc) and percentage.</summary>
        public static DataTable SelectGen031Data(string pSELECT, string pWHERE, string pORDER, int? pacmYear, int? pacmNo, int? pacpPayYear, int? pacpPayNo, int? pacpPayNoPrv, string pType, string pTableName = null)
            => ActQuery.Pay(pSELECT, pWHERE, pORDER ?? "A.acpPayYear, A.acpPayNo, A.acvPlanCode, A.acvOutlayCode", null, pacmYear, pacmNo, pacpPayYear, pacpPayNo, pacpPayNoPrv, pType);

        /// <summary>The amounts per payment and outlay code.</summary>
        public static DataTable SelectGen11Data(string pSELECT, string pWHERE, string pORDER, int? pacmYear, int? pacmNo, int? pacpPayYear, int? pacpPayNo, int? pacpPayNoPrv, string pType, string pTableName = null)
            => ActQuery.Pay(pSELECT ?? "A.acvOutlayCode, A.oulOutlayName, A.acmYear, A.acpPayYear, A.acpPayNo, A.acpPayMonth, A.acpPayDay, A.BarCode, SUM(A.acvMoney) AS acvMoney",
                pWHERE, pORDER ?? "A.acpPayYear, A.acpPayNo, A.acvOutlayCode", "A.acvOutlayCode, A.oulOutlayName, A.acmYear, A.acpPayYear, A.acpPayNo, A.acpPayMonth, A.acpPayDay, A.BarCode",
                pacmYear, pacmNo, pacpPayYear, pacpPayNo, pacpPayNoPrv, pType);
    }

    public static class RptCash
    {
        /// <summary>The petty-cash lines of a case's sub-case.</summary>
        public static DataTable SelectCash06Data(string pSELECT, string pWHERE, string pORDER, int? pacmYear, int? pacmNoTop, int? pacmNo1, string pTableName = null)
            => ActQuery.Select(ActQuery.Lines, pSELECT, pWHERE, pORDER ?? "A.acpPayYear, A.acpPayNo, A.acvPlanCode, A.acvOutlayCode", null, null,
                ("A.acmYear = @", pacmYear), ("A.acmNoTop = @", pacmNoTop), ("A.acmNo1 = @", pacmNo1));
    }

    public static class MainStage
    {
        /// <summary>The visa lines of a case (Type '1'), its sub-cases (actVisa1, Type '2') and their parts (actVisa2, Type '3', with the
        /// contract of actMain2); acmNoTop is the case a line is filed under, ISNULL(acmNoPrv, acmNo).</summary>
        const string Visas = "SELECT '3' AS Type, V.acmYear, V.acmNo, ISNULL(V.acmNoPrv, V.acmNo) AS acmNoTop, V.acmNo1, V.acmNo2, V.acvNo, V.acvPlanCode, V.acvOutlayYear,"
            + " V.acvOutlayCode, V.acvMoney, M.acmProdCaseNum, M.acmProdCaseName, M.acmProdCaseMoney FROM actVisa2 V"
            + " LEFT JOIN actMain2 M ON M.acmYear = V.acmYear AND M.acmNo = ISNULL(V.acmNoPrv, V.acmNo) AND M.acmNo1 = V.acmNo1 AND M.acmNo2 = V.acmNo2"
            + " UNION ALL SELECT '2', V.acmYear, V.acmNo, ISNULL(V.acmNoPrv, V.acmNo), V.acmNo1, 0, V.acvNo, V.acvPlanCode, V.acvOutlayYear, V.acvOutlayCode, V.acvMoney, NULL, NULL, NULL FROM actVisa1 V"
            + " UNION ALL SELECT '1', V.acmYear, V.acmNo, V.acmNo, 0, 0, V.acvNo, V.acvPlanCode, V.acvOutlayYear, V.acvOutlayCode, V.acvMoney, NULL, NULL, NULL FROM actVisa V";

        public static DataTable SelectBaseData(string pSELECT, string pWHERE, string pORDER, int? pacmYear, int? pacmNoTop, int? pacmNo, int? pacmNo1, int? pacmNo2, string pTableName = null)
            => ActQuery.Select(Visas, pSELECT, pWHERE, pORDER ?? "A.Type, A.acmNo1, A.acmNo2, A.acvNo", null, null, ("A.acmYear = @", pacmYear), ("A.acmNoTop = @", pacmNoTop),
                ("A.acmNo = @", pacmNo), ("(A.Type = '1' OR A.acmNo1 = @)", pacmNo1), ("(A.Type <> '3' OR A.acmNo2 = @)", pacmNo2));
    }

    public static class ServerFuncs
    {
        /// <summary>The rows of dbo.fn_GetActSourPayDT for the case number and the optional keys.</summary>
        public static DataTable fn_GetActSourPayDTData(string pSELECT, string pWHERE, string pORDER, string pacmWordNum, int? pacmNo1, int? pacmNo2, int? pacpPayYear, int? pacpPayNo)
        {
            var pc = new DBBaseTool.ParameterCollection { new SqlParameter("@acmWordNum", (object)pacmWordNum ?? System.DBNull.Value) };
            foreach (var p in new (string Name, int? Value)[] { ("@acmNo1", pacmNo1), ("@acmNo2", pacmNo2), ("@acpPayYear", pacpPayYear), ("@acpPayNo", pacpPayNo) })
                pc.Add(DBSQLTool.GetSqlParameter(p.Name, (object)p.Value ?? System.DBNull.Value, SqlDbType.Int));
            return DBSQLTool.GetDBTable("SELECT " + (pSELECT ?? "A.*") + " FROM dbo.fn_GetActSourPayDT(@acmWordNum, CAST(@acmNo1 AS int), CAST(@acmNo2 AS int), CAST(@acpPayYear AS int), CAST(@acpPayNo AS int)) A WHERE 1=1 " + pWHERE
                + (string.IsNullOrWhiteSpace(pORDER) ? "" : " ORDER BY " + pORDER), pc);
        }
    }
}
