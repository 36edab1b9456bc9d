using System;
using System.Data;
using System.Globalization;

// The remittance write-backs BLSaly makes to the annual-bonus and festival-gift tables, over the same tables as DB.Emp.DAT.SQL.
namespace DB.SearchBonus.DAT
{
    public static class basSearchBonus
    {
        /// <summary>The table's columns, all text, no rows.</summary>
        public static DataTable EmptyDataTable() => Emp.DAT.SQL.Remit.Empty(Emp.DAT.SQL.basSearchBonus.SelectData(null, "AND 1=2", null));

        /// <summary>Stamps each row's remittance (date, number, batch, user) on the employee's bonus paid with the salary batch.</summary>
        public static int UpdateRemitData(DataTable dt) => Emp.DAT.SQL.Remit.Update("basSearchBonus", dt);
    }
}

namespace DB.FestivalGift.DAT
{
    public static class basFestivalGift
    {
        public static DataTable EmptyDataTable() => Emp.DAT.SQL.Remit.Empty(Emp.DAT.SQL.basFestivalGift.SelectData(null, "AND 1=2", null));

        /// <summary>Stamps each row's remittance (date, number, batch, user) on the employee's gifts paid with the salary batch.</summary>
        public static int UpdateRemitData(DataTable dt) => Emp.DAT.SQL.Remit.Update("basFestivalGift", dt);
    }
}

namespace DB.Emp.DAT.SQL
{
    internal static class Remit
    {
        internal static DataTable Empty(DataTable dt)
        {
            foreach (DataColumn c in dt.Columns) c.DataType = typeof(string);
            return dt;
        }

        internal static int Update(string pTable, DataTable dt)
        {
            int n = 0;
            if (!dt.Columns.Contains("ModifyDTime")) dt.Columns.Add("ModifyDTime");
            foreach (DataRow r in dt.Rows)
            {
                r["ModifyDTime"] = DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss", CultureInfo.InvariantCulture);
                n += Db.Update(pTable, r, new[] { "empYearMon", "SalaryCode", "empCode" }, new[] { "empRemitDate", "empRemitNo", "empRemitbat", "ModifyUser", "ModifyDTime" });
            }
            return n;
        }
    }
}

namespace DB.Base.BIZ
{
    public static class BaseBiz
    {
        /// <summary>A Western date as ROC date text: "2024/05/10" gives "113/05/10"; blank or no date gives "".</summary>
        public static string WDateToCDate(string pDate)
        {
            DateTime d;
            if (!DateTime.TryParse(pDate, CultureInfo.InvariantCulture, DateTimeStyles.None, out d)) return "";
            return (d.Year - 1911).ToString("000") + d.ToString("/MM/dd", CultureInfo.InvariantCulture);
        }
    }
}
