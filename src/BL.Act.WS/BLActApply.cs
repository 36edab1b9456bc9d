/*
 * Sets the acmActKind flag on an actMain case from its visa lines. A case gets "1" when any of its
 * actVisa rows uses an outlay code listed under 'Trl2' for the same outlay year, and "0"
 * otherwise. CheckUpdateAcmActKindValDT is the entry point: it runs the lookup query first, then
 * the update. Both use the connection and transaction the caller passes by ref, so the caller
 * decides commit or rollback, and both statements see the same uncommitted data.
 */
using DB.Act.DAT;
using System.Data;
using System.Transactions;
using System.Data.SqlClient;
using BL.Act.WS.DataModel;
using BL.Act.WS.CRUD;
using MyLibrary;
using ToolsFun;
using ObjectExt = MyLibrary.ObjectExt;

namespace BL.Act.WS
{
    public class BLActApply
    {

        #region UpdateAcmActKindVal
        private static string UpdateAcmActKindValSql()
        {
			return @"UPDATE actMain SET acmActKind=@acmActKind
                               WHERE acmYear=@acmYear AND acmNo=@acmNo ";
        }

        /// <summary>
        /// Binds year, number and flag as parameters and runs the update through MsDbFun, inside
        /// the given transaction, on the actMain row keyed by acmYear and acmNo.
        /// </summary>
        private static void UpdateAcmActKindValDT(int acmYear, int acmNo, string acmActKind, ref SqlConnection conn, ref SqlTransaction tran)
        {
            SqlCommand command = new SqlCommand();
            command.CommandText = UpdateAcmActKindValSql();
            command.Connection = conn;
            command.Transaction = tran;

            try
            {
                command.Parameters.AddWithValue("@acmYear", acmYear);
                command.Parameters.AddWithValue("@acmNo", acmNo);
                command.Parameters.AddWithValue("@acmActKind", acmActKind);
                MsDbFun.GetDbExec(command, ref conn, ref tran);
            }
            catch
            {
                throw;
            }
        }


        /// <summary>
        /// The subquery is correlated on acvOutlayYear. A visa row's outlay code counts only when
        /// it is listed under 'Trl2' for that same row's year.
        /// </summary>
        private static string CheckOutlayCodeINTrl2Sql()
        {
			return @"SELECT *
                            FROM actVisa V
                            WHERE acmYear=@acmYear AND acmNo=@acmNo
                                AND acvOutlayCode IN
                            (SELECT acvOutlayCode
                            FROM codActKidOutlayCode
                            WHERE acmKidNum='Trl2' AND acvOutlayYear=V.acvOutlayYear)";
        }

        private static DataTable CheckOutlayCodeINTrl2DT(int acmYear, int acmNo, ref SqlConnection conn, ref SqlTransaction tran)
        {
            SqlCommand command = new SqlCommand();
            command.Connection = conn;
            command.Transaction = tran;
            command.CommandText = CheckOutlayCodeINTrl2Sql();

            try
            {
                command.Parameters.AddWithValue("@acmYear", acmYear);
                command.Parameters.AddWithValue("@acmNo", acmNo);
                return MsDbFun.GetDbTable(command, ref conn, ref tran);
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Any matching row, one or many, yields "1"; an empty result keeps "0". Calling this again
        /// after the visa lines change therefore resets the flag to match the current data.
        /// </summary>
        public static void CheckUpdateAcmActKindValDT(int acmYear, int acmNo, ref SqlConnection conn, ref SqlTransaction tran)
        {
            string acmActKindVal = "0"; //0：一般案，1：代辦案

            DataTable dt = CheckOutlayCodeINTrl2DT(acmYear, acmNo, ref conn, ref tran);
            if (dt.Rows.Count > 0)
            {
                acmActKindVal = "1";
            }

            try
            {
                UpdateAcmActKindValDT(acmYear, acmNo, acmActKindVal, ref conn, ref tran);
            }
            catch
            {
                throw;
            }
        }
        #endregion
    }
}
