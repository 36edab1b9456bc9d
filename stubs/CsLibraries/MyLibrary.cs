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
    }
}
