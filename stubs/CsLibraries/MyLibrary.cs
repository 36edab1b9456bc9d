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

        // ---- BL.Act.WS ----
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

    public static partial class ObjectExt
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

        // ---- BL.Act.WS ----
        /// <summary>Copies the values of the columns the two rows share from pSource into the row.</summary>
        public static void SetValue(this DataRow pRow, DataRow pSource)
        {
            foreach (DataColumn c in pSource.Table.Columns)
                if (pRow.Table.Columns.Contains(c.ColumnName)) pRow[c.ColumnName] = pSource[c];
        }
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

    // ---- BL.Emp.BIZ ----
    public static partial class ObjectExt
    {
        /// <summary>A date's parts as text: YYY the ROC year (3 digits), YYYY the Western year, MM and DD (2 digits).</summary>
        public class YMD
        {
            public string YYY, YYYY, MM, DD;

            /// <summary>From a date text ("yyyy/MM/dd" and the like, or a ROC "yyy/MM/dd"); blank parts when it is no date.</summary>
            public YMD(string pDate)
            {
                DateTime d;
                var parts = (pDate ?? "").Split('/', '-', '.', ' ');
                int y = parts[0].GetInt();
                if (y > 0 && y < 1911 && parts.Length >= 3 && parts[2].Length <= 2) pDate = (y + 1911) + pDate.Substring(parts[0].Length);
                if (!DateTime.TryParse(pDate, CultureInfo.InvariantCulture, DateTimeStyles.None, out d) && !DateTime.TryParse(pDate, out d)) { YYY = YYYY = MM = DD = ""; return; }
                YYY = (d.Year - 1911).ToString("000"); YYYY = d.Year.ToString("0000"); MM = d.Month.ToString("00"); DD = d.Day.ToString("00");
            }
        }

        /// <summary>The model's properties as parameters "@name" (as SetValueOfStringKeyObjectValue).</summary>
        public static void SetValue(this Dictionary<string, object> pParameters, object pModel, bool pSkipNull) => pParameters.SetValueOfStringKeyObjectValue(pModel, pSkipNull);
    }

    public static partial class StringExt
    {
        static readonly System.Text.Encoding Big5 = System.Text.Encoding.GetEncoding(950);

        /// <summary>The text padded with pFill (on the left when pRight, else on the right) or cut to pLength bytes of Big5 (code page
        /// 950, two bytes for a double-byte character); a character that would be cut in half becomes a pFill.</summary>
        public static string FixLengthByBytes(this string pValue, int pLength, bool pRight = false, char pFill = ' ')
        {
            string s = pValue ?? "";
            int bytes = 0, i = 0;
            for (; i < s.Length && bytes + Big5.GetByteCount(s.Substring(i, 1)) <= pLength; i++) bytes += Big5.GetByteCount(s.Substring(i, 1));
            string fill = new string(pFill, pLength - bytes);
            return pRight ? fill + s.Substring(0, i) : s.Substring(0, i) + fill;
        }

        /// <summary>The whole number the text holds (a decimal is cut), 0 when it holds none.</summary>
        public static int GetInt(this string pValue) => (int)GetDecimal(pValue);

        /// <summary>The number the text holds, 0 when it holds none.</summary>
        public static decimal GetDecimal(this string pValue)
        {
            decimal d;
            return decimal.TryParse(pValue, NumberStyles.Any, CultureInfo.InvariantCulture, out d) ? d : 0m;
        }

        /// <summary>The number rounded to pDigits decimals.</summary>
        public static decimal GetDecimal(this string pValue, int pDigits) => Math.Round(GetDecimal(pValue), pDigits, MidpointRounding.AwayFromZero);

        /// <summary>True for "1", "true" (any case), or a nonzero number; else false.</summary>
        public static bool GetBoolean(this string pValue)
        {
            bool b;
            return bool.TryParse(pValue, out b) ? b : GetDecimal(pValue) != 0;
        }

        /// <summary>The date the text holds, DateTime.MinValue when none.</summary>
        public static DateTime GetDateTime(this string pValue)
        {
            DateTime d;
            return DateTime.TryParse(pValue, CultureInfo.InvariantCulture, DateTimeStyles.None, out d) ? d : DateTime.MinValue;
        }

        /// <summary>The text repeated pCount times.</summary>
        public static string Replicate(this string pValue, int pCount) => string.Concat(Enumerable.Repeat(pValue, Math.Max(pCount, 0)));

        public static ObjectExt.YMD GetYMD(this string pValue) => new ObjectExt.YMD(pValue);
    }
}
