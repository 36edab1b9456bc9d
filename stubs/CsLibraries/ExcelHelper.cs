// Stand-in for the maker's ExcelHelper library (the original is not available): only the members the parts call.
using System.Data;
using System.Text;
using System.Web;

namespace ExcelHelper
{
    public static class ShowExcelObj
    {
        static string Enc(string s) => s.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;");

        /// <summary>Sends the table to the current response as a sheet (an HTML table with the Excel content type, a header row of
        /// the column names) that the browser downloads as pFileName. The other arguments (layout options) are not used.</summary>
        public static bool ShowExcel(DataTable pDt, string pFileName, object p3, bool p4, object p5, bool p6, object p7, int p8, int p9, string p10, object p11, object p12)
        {
            var sb = new StringBuilder("<html><head><meta charset=\"utf-8\"></head><body><table border=\"1\"><tr>");
            foreach (DataColumn c in pDt.Columns) sb.Append("<th>").Append(Enc(c.ColumnName)).Append("</th>");
            sb.Append("</tr>");
            foreach (DataRow r in pDt.Rows)
            {
                sb.Append("<tr>");
                foreach (DataColumn c in pDt.Columns) sb.Append("<td>").Append(Enc(r[c].ToString())).Append("</td>");
                sb.Append("</tr>");
            }
            sb.Append("</table></body></html>");
            var res = HttpContext.Current.Response;
            res.Clear();
            res.ContentType = "application/vnd.ms-excel";
            res.ContentEncoding = Encoding.UTF8;
            res.AddHeader("Content-Disposition", "attachment; filename=" + HttpUtility.UrlPathEncode(pFileName));
            res.Write(sb.ToString());
            res.Flush();
            return true;
        }
    }
}
