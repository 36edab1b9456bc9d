/*
 * Gives each table its own class that passes itself as T to ActTable, so the shared code reads
 * that class's settings and uses the class name as the table name when no pTableName is given.
 * ActTable reads the static fields Keys and Ext by reflection. Each SelectData and DeleteData
 * hands its key arguments on as a params array, and KeyWhere pairs them with Keys by position. A
 * null key argument boxes to null and adds no test. Insert, update and paging come from the base
 * classes unchanged.
 */
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using MyDBTools;

// The thirteen tables of BL.Act.WS on the shared ActTable access: key arguments in the order of Keys.
namespace DB.Act.DAT.SQL
{
    /// <summary>
    /// Deriving from ActExtTable adds the two paging methods that run against the Ext query instead
    /// of the table.
    /// </summary>
    public class actFee : ActExtTable<actFee>
    {
        /// <summary>
        /// Reflection looks these fields up by name as non-public statics, so renaming Keys or Ext,
        /// or making them public, leaves the lookup with nothing. Keys also gives the default
        /// paging order and the WHERE of a row update, so every key column must be in an updated
        /// row.
        /// </summary>
        static readonly string[] Keys = { "acmYear", "acpFeeNo" };
        /// <summary>
        /// ActTable wraps this query in parentheses and aliases it A. A caller's pWHERE can
        /// therefore filter on A.acmWordNum. The LEFT JOIN keeps fees that have no actMain row, and
        /// for those acmWordNum is NULL.
        /// </summary>
        static readonly string Ext = "SELECT T.*, M.acmWordNum FROM actFee T LEFT JOIN actMain M ON M.acmYear = T.acmYear AND M.acmNo = T.acmNo";
        public static DataTable SelectData(string pSELECT = null, string pWHERE = null, string pORDER = null, int? pacmYear = null, int? pacpFeeNo = null, string pTableName = null)
            => Select(false, pSELECT, pWHERE, pORDER, pTableName, pacmYear, pacpFeeNo);
        public static DataTable SelectExtData(string pSELECT = null, string pWHERE = null, string pORDER = null, int? pacmYear = null, int? pacpFeeNo = null, string pTableName = null)
            => Select(true, pSELECT, pWHERE, pORDER, pTableName, pacmYear, pacpFeeNo);
        public static int DeleteData(string pWHERE = null, Dictionary<string, object> pParameters = null, string[] pMoneyField = null, int? pacmYear = null, int? pacpFeeNo = null, string pTableName = null)
            => Delete(pWHERE, pParameters, pMoneyField, pTableName, pacmYear, pacpFeeNo);
    }

    public class actStudy : ActExtTable<actStudy>
    {
        static readonly string[] Keys = { "acmYear", "acpStdNo" };
        static readonly string Ext = "SELECT T.*, M.acmWordNum FROM actStudy T LEFT JOIN actMain M ON M.acmYear = T.acmYear AND M.acmNo = T.acmNo";
        /// <summary>
        /// These arguments have no defaults, unlike actFee's, so callers must pass every key, even
        /// if only as null.
        /// </summary>
        public static DataTable SelectData(string pSELECT, string pWHERE, string pORDER, int? pacmYear, int? pacpStdNo, string pTableName = null)
            => Select(false, pSELECT, pWHERE, pORDER, pTableName, pacmYear, pacpStdNo);
        public static DataTable SelectExtData(string pSELECT, string pWHERE, string pORDER, int? pacmYear, int? pacpStdNo, string pTableName = null)
            => Select(true, pSELECT, pWHERE, pORDER, pTableName, pacmYear, pacpStdNo);
        public static int DeleteData(string pWHERE, Dictionary<string, object> pParameters, string[] pMoneyField, int? pacmYear, int? pacpStdNo, string pTableName = null)
            => Delete(pWHERE, pParameters, pMoneyField, pTableName, pacmYear, pacpStdNo);
    }

    /// <summary>
    /// This class derives from ActTable, not ActExtTable, so its Ext query is reached only through
    /// SelectExtData; the Ext paging methods are not available here.
    /// </summary>
    public class actTaxi : ActTable<actTaxi>
    {
        /// <summary>
        /// The three key arguments bind in this order. A caller who passes only pacpTaxiDNo still
        /// filters on acpTaxiDNo alone, because each null key is skipped on its own.
        /// </summary>
        static readonly string[] Keys = { "acmYear", "acpTaxiNo", "acpTaxiDNo" };
        static readonly string Ext = "SELECT T.*, M.acmWordNum FROM actTaxi T LEFT JOIN actMain M ON M.acmYear = T.acmYear AND M.acmNo = T.acmNo";
        public static DataTable SelectData(string pSELECT, string pWHERE, string pORDER, int? pacmYear, int? pacpTaxiNo, int? pacpTaxiDNo, string pTableName = null)
            => Select(false, pSELECT, pWHERE, pORDER, pTableName, pacmYear, pacpTaxiNo, pacpTaxiDNo);
        public static DataTable SelectExtData(string pSELECT, string pWHERE, string pORDER, int? pacmYear, int? pacpTaxiNo, int? pacpTaxiDNo, string pTableName = null)
            => Select(true, pSELECT, pWHERE, pORDER, pTableName, pacmYear, pacpTaxiNo, pacpTaxiDNo);
        public static int DeleteData(string pWHERE, Dictionary<string, object> pParameters, string[] pMoneyField, int? pacmYear, int? pacpTaxiNo, int? pacpTaxiDNo, string pTableName = null)
            => Delete(pWHERE, pParameters, pMoneyField, pTableName, pacmYear, pacpTaxiNo, pacpTaxiDNo);
    }

    public class actMeetingMeal : ActTable<actMeetingMeal>
    {
        /// <summary>
        /// There is no Ext field, so every query here runs against the table itself.
        /// </summary>
        static readonly string[] Keys = { "acmYear", "acmNo", "acmNo1" };
        public static DataTable SelectData(string pSELECT = null, string pWHERE = null, string pORDER = null, int? pacmYear = null, int? pacmNo = null, int? pacmNo1 = null, string pTableName = null)
            => Select(false, pSELECT, pWHERE, pORDER, pTableName, pacmYear, pacmNo, pacmNo1);
        public static int DeleteData(string pWHERE = null, Dictionary<string, object> pParameters = null, string[] pMoneyField = null, int? pacmYear = null, int? pacmNo = null, int? pacmNo1 = null, string pTableName = null)
            => Delete(pWHERE, pParameters, pMoneyField, pTableName, pacmYear, pacmNo, pacmNo1);
    }

    public class actPayAttPaidFrom : ActTable<actPayAttPaidFrom>
    {
        /// <summary>
        /// The eight arguments must follow this order exactly, the text acpOption last. If an
        /// argument is added without a matching entry here, KeyWhere indexes past the end of Keys
        /// and throws.
        /// </summary>
        static readonly string[] Keys = { "acmYear", "acmNo", "acmNo1", "acpPayYear", "acpPayNo", "acpPayNo1", "acpPayNoPrv", "acpOption" };
        public static DataTable SelectData(string pSELECT = null, string pWHERE = null, string pORDER = null, int? pacmYear = null, int? pacmNo = null, int? pacmNo1 = null,
            int? pacpPayYear = null, int? pacpPayNo = null, int? pacpPayNo1 = null, int? pacpPayNoPrv = null, string pacpOption = null, string pTableName = null)
            => Select(false, pSELECT, pWHERE, pORDER, pTableName, pacmYear, pacmNo, pacmNo1, pacpPayYear, pacpPayNo, pacpPayNo1, pacpPayNoPrv, pacpOption);
        public static int DeleteData(string pWHERE = null, Dictionary<string, object> pParameters = null, string[] pMoneyField = null, int? pacmYear = null, int? pacmNo = null, int? pacmNo1 = null,
            int? pacpPayYear = null, int? pacpPayNo = null, int? pacpPayNo1 = null, int? pacpPayNoPrv = null, string pacpOption = null, string pTableName = null)
            => Delete(pWHERE, pParameters, pMoneyField, pTableName, pacmYear, pacmNo, pacmNo1, pacpPayYear, pacpPayNo, pacpPayNo1, pacpPayNoPrv, pacpOption);
    }

    public class codActKidOutlayCode : ActTable<codActKidOutlayCode>
    {
        /// <summary>
        /// Text and number keys are mixed here, and each parameter takes its type from the value
        /// passed, a string or a boxed int.
        /// </summary>
        static readonly string[] Keys = { "acmKidNum", "SubKid", "acvOutlayYear", "acvOutlayCode" };
        public static DataTable SelectData(string pSELECT, string pWHERE, string pORDER, string pacmKidNum, string pSubKid, int? pacvOutlayYear, string pacvOutlayCode, string pTableName = null)
            => Select(false, pSELECT, pWHERE, pORDER, pTableName, pacmKidNum, pSubKid, pacvOutlayYear, pacvOutlayCode);
        public static int DeleteData(string pWHERE, Dictionary<string, object> pParameters, string[] pMoneyField, string pacmKidNum, string pSubKid, int? pacvOutlayYear, string pacvOutlayCode, string pTableName = null)
            => Delete(pWHERE, pParameters, pMoneyField, pTableName, pacmKidNum, pSubKid, pacvOutlayYear, pacvOutlayCode);
    }

    public class codOutlayCode : ActTable<codOutlayCode>
    {
        /// <summary>
        /// codOutlayCodePN uses the same key pair, but the two are separate tables. Insert and row
        /// update read each table's own columns through its class name.
        /// </summary>
        static readonly string[] Keys = { "codCodeVer", "oulOutlayCode" };
        public static DataTable SelectData(string pSELECT, string pWHERE, string pORDER, int? pcodCodeVer, string poulOutlayCode, string pTableName = null)
            => Select(false, pSELECT, pWHERE, pORDER, pTableName, pcodCodeVer, poulOutlayCode);
        public static int DeleteData(string pWHERE, Dictionary<string, object> pParameters, string[] pMoneyField, int? pcodCodeVer, string poulOutlayCode, string pTableName = null)
            => Delete(pWHERE, pParameters, pMoneyField, pTableName, pcodCodeVer, poulOutlayCode);
        /// <summary>The code and the codes above it (its prefixes) of the version, top level first.</summary>
        public static DataTable SelectAllLevelData(string pSELECT, string pWHERE, string pORDER, int pcodCodeVer, string poulOutlayCode, string pTableName = null)
            => Levels(pTableName ?? "codOutlayCode", "oulOutlayCode", pSELECT, pWHERE, pORDER, pcodCodeVer, poulOutlayCode);

        /// <summary>
        /// This query uses neither Keys nor ActTable, so codPlanCode can reuse it with its own
        /// table and code column. A row qualifies when the given code starts with that row's code.
        /// For example, with code "5101" the rows "5", "51", "510" and "5101" of the version are
        /// returned, ordered by length so the shortest comes first.
        /// </summary>
        internal static DataTable Levels(string pTable, string pCodeCol, string pSELECT, string pWHERE, string pORDER, int pcodCodeVer, string pCode)
        {
            // A null code becomes an empty string, which no non-blank stored code is a prefix of,
            // so the result is then an empty table.
            var pc = new DBBaseTool.ParameterCollection { new SqlParameter("@codCodeVer", pcodCodeVer), new SqlParameter("@Code", pCode ?? "") };
            // Blank codes are excluded because an empty prefix would match every code. pWHERE
            // comes after the prefix test and must start with AND. pORDER replaces the length
            // order only when it is not null.
            return DBSQLTool.GetDBTable("SELECT " + (pSELECT ?? "A.*") + " FROM " + pTable + " A WHERE A.codCodeVer = @codCodeVer AND A." + pCodeCol + " <> ''"
                + " AND @Code LIKE A." + pCodeCol + " + '%' " + pWHERE + " ORDER BY " + (pORDER ?? "LEN(A." + pCodeCol + ")"), pc);
        }
    }

    public class codOutlayCodePN : ActTable<codOutlayCodePN>
    {
        static readonly string[] Keys = { "codCodeVer", "oulOutlayCode" };
        public static DataTable SelectData(string pSELECT, string pWHERE, string pORDER, int? pcodCodeVer, string poulOutlayCode, string pTableName = null)
            => Select(false, pSELECT, pWHERE, pORDER, pTableName, pcodCodeVer, poulOutlayCode);
        public static int DeleteData(string pWHERE, Dictionary<string, object> pParameters, string[] pMoneyField, int? pcodCodeVer, string poulOutlayCode, string pTableName = null)
            => Delete(pWHERE, pParameters, pMoneyField, pTableName, pcodCodeVer, poulOutlayCode);
    }

    /// <summary>
    /// The single key cpfNo means a row update matches exactly on cpfNo.
    /// </summary>
    public class codPayFactory : ActExtTable<codPayFactory>
    {
        static readonly string[] Keys = { "cpfNo" };
        /// <summary>
        /// sysBaseUser is joined twice, once for the creating user and once for the modifying user.
        /// A user id with no match leaves its name NULL without dropping the row.
        /// </summary>
        static readonly string Ext = "SELECT T.*, C.usrName AS sysCreateUserName, M.usrName AS sysModifyUserName FROM codPayFactory T"
            + " LEFT JOIN sysBaseUser C ON C.usrUserID = T.sysCreateUser LEFT JOIN sysBaseUser M ON M.usrUserID = T.sysModifyUser";
        public static DataTable SelectData(string pSELECT, string pWHERE, string pORDER, int? pcpfNo, string pTableName = null)
            => Select(false, pSELECT, pWHERE, pORDER, pTableName, pcpfNo);
        public static DataTable SelectExtData(string pSELECT, string pWHERE, string pORDER, int? pcpfNo, string pTableName = null)
            => Select(true, pSELECT, pWHERE, pORDER, pTableName, pcpfNo);
        public static int DeleteData(string pWHERE, Dictionary<string, object> pParameters, string[] pMoneyField, int? pcpfNo, string pTableName = null)
            => Delete(pWHERE, pParameters, pMoneyField, pTableName, pcpfNo);
    }

    /// <summary>
    /// SelectAllLevelData here hands Levels this table and plnPlanCode, so plan codes resolve their
    /// prefix chain the same way outlay codes do.
    /// </summary>
    public class codPlanCode : ActTable<codPlanCode>
    {
        static readonly string[] Keys = { "codCodeVer", "plnPlanCode" };
        public static DataTable SelectData(string pSELECT = null, string pWHERE = null, string pORDER = null, int? pcodCodeVer = null, string pplnPlanCode = null, string pTableName = null)
            => Select(false, pSELECT, pWHERE, pORDER, pTableName, pcodCodeVer, pplnPlanCode);
        public static int DeleteData(string pWHERE = null, Dictionary<string, object> pParameters = null, string[] pMoneyField = null, int? pcodCodeVer = null, string pplnPlanCode = null, string pTableName = null)
            => Delete(pWHERE, pParameters, pMoneyField, pTableName, pcodCodeVer, pplnPlanCode);
        /// <summary>The code and the codes above it (its prefixes) of the version, top level first.</summary>
        public static DataTable SelectAllLevelData(string pSELECT, string pWHERE, string pORDER, int pcodCodeVer, string pplnPlanCode, string pTableName = null)
            => codOutlayCode.Levels(pTableName ?? "codPlanCode", "plnPlanCode", pSELECT, pWHERE, pORDER, pcodCodeVer, pplnPlanCode);
    }

    /// <summary>
    /// The Dtl and PN tables repeat this key pair, so the same key arguments select matching rows
    /// in each table.
    /// </summary>
    public class codPlanCodeDtl : ActTable<codPlanCodeDtl>
    {
        static readonly string[] Keys = { "codCodeVer", "plnPlanCode" };
        public static DataTable SelectData(string pSELECT, string pWHERE, string pORDER, int? pcodCodeVer, string pplnPlanCode, string pTableName = null)
            => Select(false, pSELECT, pWHERE, pORDER, pTableName, pcodCodeVer, pplnPlanCode);
        public static int DeleteData(string pWHERE, Dictionary<string, object> pParameters, string[] pMoneyField, int? pcodCodeVer, string pplnPlanCode, string pTableName = null)
            => Delete(pWHERE, pParameters, pMoneyField, pTableName, pcodCodeVer, pplnPlanCode);
    }

    public class codPlanCodePN : ActTable<codPlanCodePN>
    {
        static readonly string[] Keys = { "codCodeVer", "plnPlanCode" };
        public static DataTable SelectData(string pSELECT, string pWHERE, string pORDER, int? pcodCodeVer, string pplnPlanCode, string pTableName = null)
            => Select(false, pSELECT, pWHERE, pORDER, pTableName, pcodCodeVer, pplnPlanCode);
        public static int DeleteData(string pWHERE, Dictionary<string, object> pParameters, string[] pMoneyField, int? pcodCodeVer, string pplnPlanCode, string pTableName = null)
            => Delete(pWHERE, pParameters, pMoneyField, pTableName, pcodCodeVer, pplnPlanCode);
    }

    /// <summary>
    /// Keys is still read for this table: pid is the default paging order and the WHERE of a row
    /// update.
    /// </summary>
    public class Commoncode : ActTable<Commoncode>
    {
        static readonly string[] Keys = { "pid" };
        /// <summary>
        /// No key arguments are passed, so only pWHERE limits the rows. Null pWHERE returns the
        /// whole table.
        /// </summary>
        public static DataTable SelectData(string pSELECT, string pWHERE, string pORDER, string pTableName = null)
            => Select(false, pSELECT, pWHERE, pORDER, pTableName);
        /// <summary>
        /// Only pWHERE limits this DELETE, so a null or blank pWHERE removes every row.
        /// </summary>
        public static int DeleteData(string pWHERE, Dictionary<string, object> pParameters, string[] pMoneyField, string pTableName = null)
            => Delete(pWHERE, pParameters, pMoneyField, pTableName);
    }
}
