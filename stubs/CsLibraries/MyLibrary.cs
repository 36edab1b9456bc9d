// Stand-in for the maker's MyLibrary library (the original is not available): only the members the parts call.
using System;
using System.Collections.Generic;
using System.Data;
using System.Configuration;
using System.Data.SqlClient;
using System.Globalization;
using System.Linq;

namespace MyLibrary
{
    public static class DataBaseExt
    {
        /// <summary>A one-row SELECT of the object's public properties, each as a column of its name
        /// (texts quoted, NULL for null), to stand as a table in a query.</summary>
        public static string GetTempTable(object pObj)
        {
            return "SELECT " + string.Join(", ", pObj.GetType().GetProperties().Select(p => Literal(p.GetValue(pObj)) + " AS " + p.Name));
        }

        static string Literal(object v)
        {
            if (v == null) return "NULL";
            if (v is string s) return "N'" + s.Replace("'", "''") + "'";
            return Convert.ToString(v, CultureInfo.InvariantCulture);
        }

        // ---- 005 ----
        /// <summary>The major version the server reports at login (8 = SQL Server 2000, 9 = 2005, 10 = 2008 ...).</summary>
        public static int GetSqlServerVersion()
        {
            using (var cn = ToolsFun.MsDbFun.NewConn())
            {
                cn.Open();
                return int.Parse(cn.ServerVersion.Split('.')[0]);
            }
        }

        /// <summary>The rows of the query with its parameters, on a connection of its own (SqlDbConnStr).</summary>
        public static DataTable SelectQueryData(string pSql, SqlParameter[] pParameters)
        {
            using (var cn = new SqlConnection(ConfigurationManager.ConnectionStrings["SqlDbConnStr"].ConnectionString))
            using (var cm = new SqlCommand(pSql, cn))
            {
                if (pParameters != null) cm.Parameters.AddRange(pParameters);
                var dt = new DataTable();
                new SqlDataAdapter(cm).Fill(dt);
                return dt;
            }
        }
    }

    public static class ObjectExt
    {
        /// <summary>Fills the model's properties from the row's columns of the same names: DBNull gives null, a blank
        /// text gives null for a number; other values are converted to the property's type.</summary>
        public static void SetValue(this object pModel, DataRow pRow)
        {
            foreach (var p in pModel.GetType().GetProperties().Where(p => p.CanWrite && pRow.Table.Columns.Contains(p.Name)))
            {
                object v = pRow[p.Name];
                Type t = Nullable.GetUnderlyingType(p.PropertyType) ?? p.PropertyType;
                if (v == DBNull.Value || (t != typeof(string) && v is string s && s.Trim() == ""))
                    v = p.PropertyType.IsValueType && Nullable.GetUnderlyingType(p.PropertyType) == null ? Activator.CreateInstance(t) : null;
                else
                    v = Convert.ChangeType(v, t, CultureInfo.InvariantCulture);
                p.SetValue(pModel, v);
            }
        }

        /// <summary>Puts each of the model's properties in as the parameter "@name" with its value (null stays null).
        /// pSkipNull: leave out the properties that are null.</summary>
        public static void SetValueOfStringKeyObjectValue(this Dictionary<string, object> pParameters, object pModel, bool pSkipNull)
        {
            foreach (var p in pModel.GetType().GetProperties())
            {
                object v = p.GetValue(pModel);
                if (v != null || !pSkipNull) pParameters["@" + p.Name] = v;
            }
        }

        // ---- 005 ----
        /// <summary>Copies the values of the columns the two rows share from pSource into the row.</summary>
        public static void SetValue(this DataRow pRow, DataRow pSource)
        {
            foreach (DataColumn c in pSource.Table.Columns)
                if (pRow.Table.Columns.Contains(c.ColumnName)) pRow[c.ColumnName] = pSource[c];
        }

        /// <summary>A date as ROC year (YYY), month (MM) and day (DD): from a date text (a ROC year below 1911 is kept as it is).</summary>
        public class YMD
        {
            public string YYY { get; }
            public string MM { get; }
            public string DD { get; }

            public YMD(string pDate)
            {
                DateTime d;
                if (DateTime.TryParse(pDate, CultureInfo.InvariantCulture, DateTimeStyles.None, out d) || DateTime.TryParse(pDate, out d))
                {
                    YYY = (d.Year - 1911).ToString(); MM = d.Month.ToString("00"); DD = d.Day.ToString("00");
                    return;
                }
                var parts = (pDate ?? "").Split('/', '-', '.', ' ');
                if (parts.Length < 3) { YYY = MM = DD = ""; return; }
                int y = StringExt.GetInt(parts[0]);
                YYY = (y >= 1911 ? y - 1911 : y).ToString(); MM = StringExt.GetInt(parts[1]).ToString("00"); DD = StringExt.GetInt(parts[2]).ToString("00");
            }
        }
    }

    public static class StringExt
    {
        /// <summary>The text as an int; 0 when it is none.</summary>
        public static int GetInt(string pValue) => int.TryParse((pValue ?? "").Trim(), NumberStyles.Any, CultureInfo.InvariantCulture, out int v) ? v : 0;

        /// <summary>The text as a decimal; 0 when it is none.</summary>
        public static decimal GetDecimal(string pValue) => decimal.TryParse((pValue ?? "").Trim(), NumberStyles.Any, CultureInfo.InvariantCulture, out decimal v) ? v : 0m;
    }

    public static class DateTimeExt
    {
        /// <summary>The date text as "yyyy/MM/dd HH:mm:ss" (a ROC year is turned Gregorian); the text itself when it is no date.</summary>
        public static string GetValidDateTimeString(string pValue)
        {
            string d = ToolsFun.WebDateFun.StrToDate(pValue);
            return DateTime.TryParse(d, CultureInfo.InvariantCulture, DateTimeStyles.None, out DateTime v) ? v.ToString("yyyy/MM/dd HH:mm:ss", CultureInfo.InvariantCulture) : pValue;
        }
    }
}
