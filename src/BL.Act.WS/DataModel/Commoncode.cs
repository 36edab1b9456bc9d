/*
 * Serializable plain data holder for a code entry; pid is a required int, while xorder may be
 * null.
 */
namespace BL.Act.WS.DataModel
{
    using System;

    [Serializable]
    public class Commoncode
    {
        public int pid { get; set; }

        public string code { get; set; }

        public string codename { get; set; }

        public string codekind { get; set; }

        public string codekindname { get; set; }

        public int? xorder { get; set; }
    }
}
