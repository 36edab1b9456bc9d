/*
 * Read-only wrapper over DB.Act.DAT.SQL.PayStage.SelectBaseData. Each overload fills a different
 * set of key arguments and leaves the rest null: pacmYear and pacmNo always, optionally the pay
 * year and pay number, and optionally the previous pay number. The optional type list is flattened
 * into one comma-separated string before the call.
 */
namespace BL.Act.WS.CRUD
{
    using System.Collections.Generic;
    using System.Data;
    using System.Linq;
    using System.Transactions;
    using ToolsFun;

    using DB.Act.DAT.SQL;

    using MyLibrary;

    public class PayStage
    {
        #region SelectBaseAnyData
        /// <summary>
        /// Passes only the select, WHERE and ORDER text; every key argument is null.
        /// </summary>
        private static DataTable SelectBaseAnyData(string pSELECT, string pWHERE, string pORDER)
        {
            return DB.Act.DAT.SQL.PayStage.SelectBaseData(pSELECT, pWHERE, pORDER,
                                    null, null, null, null, null,
                                    null, null);
        }
        #endregion

        #region SelectBaseData
        public static DataTable SelectBaseDataByPayNoPrv(int pacmYear, int pacmNo, int pacpPayYear, int pacpPayNo, int pacpPayNoPrv, List<string> pType)
        {
            // Joins the list with commas, e.g. ["A", "B"] gives "A,B"; a null list stays null and
            // an empty list becomes an empty string.
            string pTypeStr = pType != null ? string.Join(",", pType.ToArray()) : null;
            return DB.Act.DAT.SQL.PayStage.SelectBaseData(null, null, null,
                                 pacmYear, pacmNo, pacpPayYear, pacpPayNo, pacpPayNoPrv,
                                 pTypeStr, null);
        }
        public static DataTable SelectBaseDataByPayNoPrv(int pacmYear, int pacmNo, int pacpPayYear, int pacpPayNo, int pacpPayNoPrv)
        {
            return SelectBaseDataByPayNoPrv(pacmYear, pacmNo, pacpPayYear, pacpPayNo, pacpPayNoPrv, null);
        }
        /// <summary>
        /// Same as the PayNoPrv form, but with null in the previous-pay-number slot.
        /// </summary>
        public static DataTable SelectBaseDataByPayNo(int pacmYear, int pacmNo, int pacpPayYear, int pacpPayNo, List<string> pType)
        {
            string pTypeStr = pType != null ? string.Join(",", pType.ToArray()) : null;
            return DB.Act.DAT.SQL.PayStage.SelectBaseData(null, null, null,
                                 pacmYear, pacmNo, pacpPayYear, pacpPayNo, null,
                                 pTypeStr, null);
        }
        public static DataTable SelectBaseDataByPayNo(int pacmYear, int pacmNo, int pacpPayYear, int pacpPayNo)
        {
            return SelectBaseDataByPayNo(pacmYear, pacmNo, pacpPayYear, pacpPayNo, null);
        }
        /// <summary>
        /// Filters by pacmYear and pacmNo only; the pay year, pay number and previous pay number go
        /// down as null.
        /// </summary>
        public static DataTable SelectBaseData(int pacmYear, int pacmNo, List<string> pType)
        {
            string pTypeStr = pType != null ? string.Join(",", pType.ToArray()) : null;
            return DB.Act.DAT.SQL.PayStage.SelectBaseData(null, null, null,
                                 pacmYear, pacmNo, null, null, null,
                                 pTypeStr, null);
        }
        public static DataTable SelectBaseData(int pacmYear, int pacmNo)
        {
            return SelectBaseData(pacmYear, pacmNo, null);
        }
        #endregion
    }
}
