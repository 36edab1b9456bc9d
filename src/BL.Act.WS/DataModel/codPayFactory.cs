/*
 * Serializable data holder for a payee entry with creation and modification audit fields. cpfNo is
 * non-nullable, and both audit times are nullable DateTime values.
 */
namespace BL.Act.WS.DataModel
{
    using System;

    [Serializable]
    public class codPayFactory
    {
        public int cpfNo { get; set; }

        public string cpfCode { get; set; }

        public string cpfName { get; set; }

        public string cpfStopFlag { get; set; }

        public string cpfMemo { get; set; }

        public string cpfDesc { get; set; }

        public string sysCreateUser { get; set; }

        public DateTime? sysCreateDTime { get; set; }

        public string sysModifyUser { get; set; }

        public DateTime? sysModifyDTime { get; set; }
    }
}
