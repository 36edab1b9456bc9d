/*
 * Static classes that forward report and stage queries to same-named methods under DB.Act.DAT.SQL
 * and return the DataTable they produce. The RptGen methods turn an optional list of type codes
 * into one comma-joined string before forwarding. The other classes pass their arguments straight
 * through and set the remaining parameters to null. MainStage builds overloads on a single
 * SelectBaseData call: each public overload decides which argument slots hold values, and the visa
 * methods filter the returned rows by their Type column. No state is kept between calls.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;

namespace BL.Act.WS.CRUD
{
    public class RptGen
    {
        #region SelectGen01_4Data
        /// <summary>
        /// A null list is forwarded as null; otherwise the codes are joined with commas, so
        /// ["A","B"] becomes "A,B". The other list-taking methods in RptGen prepare pType the same
        /// way before calling their DB counterpart.
        /// </summary>
        public static DataTable SelectGen01_4Data(Int32 pacmYear , Int32 pacmNo , Int32 pacpPayYear , Int32 pacpPayNo , Int32 pacpPayNoPrv , List<string> pType)
        {
            string sType = pType != null ? string.Join("," , pType.ToArray()) : null;
            return DB.Act.DAT.SQL.RptGen.SelectGen01_4Data(null , null , null , pacmYear , pacmNo , pacpPayYear , pacpPayNo , pacpPayNoPrv , sType , null);
        }
        #endregion
        #region SelectGen01_1Data
        public static DataTable SelectGen01_1Data(Int32 pacmYear, Int32 pacmNo, Int32 pacpPayYear, Int32 pacpPayNo, Int32 pacpPayNoPrv, List<string> pType)
        {
            string sType = pType != null ? string.Join("," , pType.ToArray()) : null;
            return DB.Act.DAT.SQL.RptGen.SelectGen01_1Data(null , null , null , pacmYear , pacmNo , pacpPayYear , pacpPayNo , pacpPayNoPrv , sType , null);
        }
        #endregion
        #region SelectGen01_2Data
        public static DataTable SelectGen01_2Data(Int32 pacmYear, Int32 pacmNo, Int32 pacpPayYear, Int32 pacpPayNo, Int32 pacpPayNoPrv, List<string> pType)
        {
            string sType = pType != null ? string.Join("," , pType.ToArray()) : null;
            return DB.Act.DAT.SQL.RptGen.SelectGen01_2Data(null , null , null , pacmYear , pacmNo , pacpPayYear , pacpPayNo , pacpPayNoPrv , sType , null);
        }
        #endregion
        #region SelectGen01_3Data
        public static DataTable SelectGen01_3Data(Int32 pacmYear, Int32 pacmNo, Int32 pacpPayYear, Int32 pacpPayNo, Int32 pacpPayNoPrv, List<string> pType)
        {
            string sType = pType != null ? string.Join("," , pType.ToArray()) : null;
            return DB.Act.DAT.SQL.RptGen.SelectGen01_3Data(null , null , null , pacmYear , pacmNo , pacpPayYear , pacpPayNo , pacpPayNoPrv , sType , null);
        }
        /// <summary>
        /// The caller's string goes unchanged into the same slot that the list overloads fill with
        /// a comma-joined string.
        /// </summary>
        public static DataTable SelectGen01_3Data(Int32 pacmYear , Int32 pacmNo , Int32 pacpPayYear , Int32 pacpPayNo , Int32 pacpPayNoPrv , string pType)
        {            
            return DB.Act.DAT.SQL.RptGen.SelectGen01_3Data(null , null , null , pacmYear , pacmNo , pacpPayYear , pacpPayNo , pacpPayNoPrv , pType , null);
        }
        /// <summary>
        /// Puts null in the type slot, which is the same argument the list overload sends when its
        /// list is null.
        /// </summary>
        public static DataTable SelectGen01_3Data(Int32 pacmYear , Int32 pacmNo , Int32 pacpPayYear , Int32 pacpPayNo , Int32 pacpPayNoPrv)
        {
            return DB.Act.DAT.SQL.RptGen.SelectGen01_3Data(null , null , null , pacmYear , pacmNo , pacpPayYear , pacpPayNo , pacpPayNoPrv , null , null);
        }
        #endregion
        #region SelectGen031Data
        public static DataTable SelectGen031Data(Int32 pacmYear, Int32 pacmNo, Int32 pacpPayYear, Int32 pacpPayNo, Int32 pacpPayNoPrv, List<string> pType)
        {
            string sType = pType != null ? string.Join("," , pType.ToArray()) : null;
            return DB.Act.DAT.SQL.RptGen.SelectGen031Data(null , null , null , pacmYear , pacmNo , pacpPayYear , pacpPayNo , pacpPayNoPrv , sType , null);
        }
        #endregion
        #region SelectGen03Data
        public static DataTable SelectGen03Data(Int32 pacmYear, Int32 pacmNo, Int32 pacpPayYear, Int32 pacpPayNo, Int32 pacpPayNoPrv, List<string> pType)
        {
            string sType = pType != null ? string.Join("," , pType.ToArray()) : null;
            return DB.Act.DAT.SQL.RptGen.SelectGen03Data(null , null , null , pacmYear , pacmNo , pacpPayYear , pacpPayNo , pacpPayNoPrv , sType , null);
        }
        #endregion
        #region SelectGen11Data
        public static DataTable SelectGen11Data(Int32 pacmYear, Int32 pacmNo, Int32 pacpPayYear, Int32 pacpPayNo, Int32 pacpPayNoPrv, List<string> pType)
        {
            string sType = pType != null ? string.Join(",", pType.ToArray()) : null;
            return DB.Act.DAT.SQL.RptGen.SelectGen11Data(null, null, null, pacmYear, pacmNo, pacpPayYear, pacpPayNo, pacpPayNoPrv, sType, null);
        }
        #endregion
    }
    public class ServerFuncs
    {
        #region fn_GetActSourPayDTData
        /// <summary>
        /// The nullable numbers are forwarded as given, so a null value reaches the DB layer as
        /// null.
        /// </summary>
        public static DataTable fn_GetActSourPayDTData(string pacmWordNum, int? pacmNo1, int? pacmNo2, int? pacpPayYear, int? pacpPayNo)
        {
            return DB.Act.DAT.SQL.ServerFuncs.fn_GetActSourPayDTData(null, null, null, pacmWordNum, pacmNo1, pacmNo2, pacpPayYear, pacpPayNo);
        }
        #endregion
    }
    public class RptCash
    {
        #region SelectCash06Data
        public static DataTable SelectCash06Data(Int32 pacmYear , Int32 pacmNoTop, Int32 pacmNo1)
        {
            return DB.Act.DAT.SQL.RptCash.SelectCash06Data(null , null , null , pacmYear , pacmNoTop , pacmNo1 , null);
        }
        #endregion
    }
    public class MainStage
    {
        #region SelectBaseAnyData
        /// <summary>
        /// The first three slots carry the caller's raw SELECT, WHERE and ORDER text, and every
        /// query value is null. The public overloads do the reverse: they leave those three text
        /// slots null and fill the value slots.
        /// </summary>
        private static DataTable SelectBaseAnyData(string pSELECT, string pWHERE, string pORDER)
        {
            return DB.Act.DAT.SQL.MainStage.SelectBaseData(pSELECT, pWHERE, pORDER, null, null, null, null, null, null);
        }
        #endregion
        #region SelectBaseData
        /// <summary>
        /// These overloads put pacmNoTop in the fifth slot and leave the sixth null. Each shorter
        /// overload leaves its missing trailing numbers null.
        /// </summary>
        public static DataTable SelectBaseData(int pacmYear, int pacmNoTop, int pacmNo1, int pacmNo2)
        {
            return DB.Act.DAT.SQL.MainStage.SelectBaseData(null, null, null, pacmYear, pacmNoTop, null, pacmNo1, pacmNo2, null);
        }
        public static DataTable SelectBaseData(int pacmYear, int pacmNoTop, int pacmNo1)
        {
            return DB.Act.DAT.SQL.MainStage.SelectBaseData(null, null, null, pacmYear, pacmNoTop, null, pacmNo1, null, null);
        }
        public static DataTable SelectBaseData(int pacmYear , int pacmNoTop)
        {
            return DB.Act.DAT.SQL.MainStage.SelectBaseData(null , null , null , pacmYear , pacmNoTop , null , null , null , null);                
        }
        /// <summary>
        /// These overloads swap the placement used by SelectBaseData: the fifth slot is null and
        /// pacmNo goes in the sixth. The callee receives the same method but a different pair of
        /// filled slots.
        /// </summary>
        public static DataTable SelectBaseSourData(int pacmYear, int pacmNo, int pacmNo1, int pacmNo2)
        {
            return DB.Act.DAT.SQL.MainStage.SelectBaseData(null, null, null, pacmYear, null, pacmNo, pacmNo1, pacmNo2, null);
        }
        public static DataTable SelectBaseSourData(int pacmYear, int pacmNo, int pacmNo1)
        {
            return DB.Act.DAT.SQL.MainStage.SelectBaseData(null, null, null, pacmYear, null, pacmNo, pacmNo1, null, null);
        }        
        public static DataTable SelectBaseSourData(int pacmYear , int pacmNo)
        {
            return DB.Act.DAT.SQL.MainStage.SelectBaseData(null , null , null , pacmYear , null , pacmNo , null , null , null);
        }
        /// <summary>
        /// Only rows whose Type column equals '1' are kept. When at least one row matches, ToTable
        /// copies the visible rows into a new table. When none match, the result is a new DataTable
        /// with no columns at all, not an empty table with the query's schema.
        /// </summary>
        public static DataTable SelectMainVisaData(int pacmYear, int pacmNoTop)
        {
            DataTable oDT = new DataTable();

            DataView oDV = SelectBaseData(pacmYear, pacmNoTop).DefaultView;
            oDV.RowFilter = "Type='1'";
            if (oDV.Count > 0)
            {
                oDT = oDV.ToTable();
            }

            return oDT;
        }
        /// <summary>
        /// This works like SelectMainVisaData but starts from the pacmNo-based source query instead
        /// of pacmNoTop.
        /// </summary>
        public static DataTable SelectMainVisaSourData(int pacmYear , int pacmNo)
        {
            DataTable oDT = new DataTable();

            DataView oDV = SelectBaseSourData(pacmYear, pacmNo).DefaultView;
            oDV.RowFilter = "Type='1'";
            if (oDV.Count > 0)
            {
                oDT = oDV.ToTable();
            }

            return oDT;            
        }
        public static DataTable SelectMainVisa1Data(int pacmYear, int pacmNoTop, int? pacmNo1)
        {
            DataTable oDT = new DataTable();

            // A null pacmNo1 drops to the two-argument query; otherwise the value is unwrapped for
            // the three-argument one. The filtered row type here is '2'.
            DataView oDV = pacmNo1 != null ? SelectBaseData(pacmYear, pacmNoTop, (int)pacmNo1).DefaultView : SelectBaseData(pacmYear, pacmNoTop).DefaultView;
            oDV.RowFilter = "Type='2'";
            if (oDV.Count > 0)
            {
                oDT = oDV.ToTable();
            }

            return oDT;                        
        }
        /// <summary>
        /// The cast to int? is what routes this call to the nullable overload. Without it, overload
        /// resolution would pick this exact (int, int, int) method again and recurse until the
        /// stack overflows.
        /// </summary>
        public static DataTable SelectMainVisa1Data(int pacmYear , int pacmNoTop , int pacmNo1)
        {
            return SelectMainVisa1Data(pacmYear , pacmNoTop , (int?)pacmNo1);
        }
        public static DataTable SelectMainVisa1Data(int pacmYear , int pacmNoTop)
        {
            // A null literal cannot convert to int, so this call resolves to the int? overload.
            return SelectMainVisa1Data(pacmYear , pacmNoTop , null);
        }
        public static DataTable SelectMainVisa2Data(int pacmYear, int pacmNoTop, int? pacmNo1, int? pacmNo2)
        {
            DataTable oDT = new DataTable();

            // Both numbers present selects the four-argument query, and only pacmNo1 present
            // selects the three-argument one. If pacmNo1 is null, the two-argument query is used
            // and pacmNo2 is ignored. For example, pacmNo1 null with pacmNo2 7 behaves exactly
            // like passing no numbers. Rows are filtered to Type '3'.
            DataView oDV = (pacmNo1 != null && pacmNo2 != null) ? SelectBaseData(pacmYear, pacmNoTop, (int)pacmNo1, (int)pacmNo2).DefaultView : pacmNo1 != null ? SelectBaseData(pacmYear, pacmNoTop, (int)pacmNo1).DefaultView : SelectBaseData(pacmYear, pacmNoTop).DefaultView;
            oDV.RowFilter = "Type='3'";
            if (oDV.Count > 0)
            {
                oDT = oDV.ToTable();
            }

            return oDT;                                    
        }
        public static DataTable SelectMainVisa2Data(int pacmYear , int pacmNoTop , int pacmNo1 , int pacmNo2)
        {
            // Casting both values to int? avoids resolving back to this same overload, which would
            // recurse endlessly.
            return SelectMainVisa2Data(pacmYear , pacmNoTop , (int?)pacmNo1 , (int?)pacmNo2);
        }
        public static DataTable SelectMainVisa2Data(int pacmYear , int pacmNoTop , int pacmNo1)
        {
            // The null argument rules out the all-int overload, so the int pacmNo1 converts
            // implicitly to int? and the nullable version runs the three-argument query.
            return SelectMainVisa2Data(pacmYear, pacmNoTop, pacmNo1, null);
        }
        public static DataTable SelectMainVisa2Data(int pacmYear, int pacmNoTop)
        {
            return SelectMainVisa2Data(pacmYear, pacmNoTop, null, null);
        }
        #endregion
    }
}
