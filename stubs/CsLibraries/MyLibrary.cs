// Stand-in for the maker's MyLibrary library (the original is not available): only the members the parts call.
using System;
using System.Collections.Generic;
using System.Data;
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
    }

    // ---- 006 (BL.Emp.BIZ) ----
    public static partial class ObjectExt
    {
        /// <summary>A date's parts as text: YYY the ROC year (3 digits), YYYY the Western year, MM and DD (2 digits).</summary>
        public class YMD
        {
            public string YYY, YYYY, MM, DD;

            /// <summary>From a date text ("yyyy/MM/dd" and the like); blank parts when it is no date.</summary>
            public YMD(string pDate)
            {
                DateTime d;
                if (!DateTime.TryParse(pDate, CultureInfo.InvariantCulture, DateTimeStyles.None, out d)) { YYY = YYYY = MM = DD = ""; return; }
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
