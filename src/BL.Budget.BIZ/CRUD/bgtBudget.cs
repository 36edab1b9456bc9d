/*
 * Turns a budget key into SQL WHERE text and returns the matching budget rows as a DataTable from
 * the data-access layer. SelectDataByUnique appends one AND condition per key member and escapes
 * each text value with SqlText. It then hands the clause to SelectAnyData, which forwards it to
 * SQL.bgtBudget.SelectData with the select and order parts left null.
 */
using System;
using System.Data;
using BL.Budget.BIZ.DataModel;
using DB.BudgetCS.DAT;

namespace BL.Budget.BIZ.CRUD
{
   public class bgtBudget
   {
       /// <summary>
       /// 通过任意条规律查询
       /// </summary>
       /// <param name="pSELECT"></param>
       /// <param name="pWHERE"></param>
       /// <param name="pORDER"></param>
       /// <param name="pTableName"></param>
       private static System.Data.DataTable SelectAnyData(string pSELECT, string pWHERE, string pORDER, string pTableName)
       {
           // The two arguments between pORDER and pTableName are always null from here, so callers
           // of this class cannot set them.
           return DB.BudgetCS.DAT.SQL.bgtBudget.SelectData(pSELECT, pWHERE, pORDER, null, null, pTableName);
       }
       /// <summary>
       /// 通过关键字查询单一预算数据
       /// </summary>
       /// <param name="pKey"></param>
       /// <param name="pTableName"></param>
       public static System.Data.DataTable SelectDataByUnique(DataModel.chkActBgtCode pKey, string pTableName)
       {
           //组织WHERE中查询条件
           string myWHERE=" AND A.bgtYear="+pKey.codCodeVer.ToString()+System.Environment.NewLine;
           myWHERE += " AND A.bgtOutlayYear=" + pKey.chkOulYear.ToString() + System.Environment.NewLine;
           // Each text filter is optional. When the value is empty, the right side reads ''='' and
           // is true, so chkPlanCode "" keeps every row while "P1" keeps only rows with
           // bgtPlanCode 'P1'. A null value concatenates as empty text and acts like "".
           myWHERE += " AND (A.bgtPlanCode='" + SqlText(pKey.chkPlanCode) + "' OR '" + SqlText(pKey.chkPlanCode) + "'='')" + System.Environment.NewLine;
           myWHERE += " AND (A.bgtOutlayCode='" + SqlText(pKey.chkOulCode) + "' OR '" + SqlText(pKey.chkOulCode) + "'='')" + System.Environment.NewLine;
           myWHERE += " AND (A.bgtPlanCodePN='" + SqlText(pKey.chkPlanCodePN) + "' OR '" + SqlText(pKey.chkPlanCodePN) + "'='')" + System.Environment.NewLine;
           myWHERE += " AND (A.bgtOutlayCodePN='" + SqlText(pKey.chkOulCodePN) + "' OR '" + SqlText(pKey.chkOulCodePN) + "'='')" + System.Environment.NewLine;
           myWHERE += " AND (A.bgtBgtSourceCode='" + SqlText(pKey.chkBgtSourCode) + "' OR '" + SqlText(pKey.chkBgtSourCode) + "'='')" + System.Environment.NewLine;
           myWHERE += " AND (A.bgtAccKind='" + SqlText(pKey.chkAccKind) + "' OR '" + SqlText(pKey.chkAccKind) + "'='')" + System.Environment.NewLine;
           myWHERE += " AND (A.bgtDepCode='" + SqlText(pKey.chkBgtDepCode) + "' OR '" + SqlText(pKey.chkBgtDepCode) + "'='')" + System.Environment.NewLine;
           return SelectAnyData(null, myWHERE, null, pTableName);
       }
       /// <summary>
       /// 转义SQL字符串中的单引号
       /// </summary>
       private static string SqlText(string pValue)
       {
           // Doubling each quote keeps the value inside one SQL literal, so a'b becomes a''b; null
           // is returned unchanged.
           return pValue == null ? null : pValue.Replace("'", "''");
       }
   }
}
