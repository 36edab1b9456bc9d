/*
 * Serializable data holder pairing a department code with a pay code. Both properties are plain
 * get/set over private fields with no validation, so either value may be null.
 */
using System;

namespace BL.Emp.BIZ.DataModel
{
    [Serializable]
    public class codDepMgr
    {
        private String _dptCode;
        public String dptCode
        {
            get
            {
                return this._dptCode;
            }
            set
            {
                this._dptCode = value;
            }
        }

        private String _payCode;
        public String payCode
        {
            get
            {
                return this._payCode;
            }
            set
            {
                this._payCode = value;
            }
        }

    }
}
