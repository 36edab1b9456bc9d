/*
 * Reads class code rows through the data layer; the parameterless overload passes null for the
 * select, filter and ordering fragments.
 */
using System.Data;

namespace BL.Emp.BIZ.CRUD
{
    public class codClassData
    {
        public static DataTable SelectData(string pSELECT, string pWHERE, string pORDER)
        {
            return DB.Emp.DAT.SQL.codClassData.SelectData(pSELECT, pWHERE, pORDER, (object)null);
        }

        public static DataTable SelectData()
        {
            return SelectData(null, null, null);
        }
    }
}
