/*
 * Holds a budget-check record made of key parts, unit and user identifiers, amounts and several
 * kind and flag strings, each in a private field behind a plain get/set property with no checks.
 * bgtBudget.SelectDataByUnique reads nine of them. codCodeVer and chkOulYear become unquoted year
 * conditions, and chkPlanCode, chkOulCode, chkPlanCodePN, chkOulCodePN, chkBgtSourCode, chkAccKind
 * and chkBgtDepCode become optional text filters. No other member is read by the shown code. The
 * Serializable attribute lets whole instances be serialized.
 */
using System;

namespace BL.Budget.BIZ.DataModel
{
    /// <summary>
    /// 检查八项组合：核实指标关键字
    /// 用于excel中检查通过
    /// </summary>
    [Serializable()]
    public class chkActBgtCode
    {
        /// <summary>
        /// Written unquoted into the query as the bgtYear value, so 5 gives "A.bgtYear=5", and an
        /// unset key gives 0.
        /// </summary>
        private int _codCodeVer;
        /// <summary>
        /// Int members default to 0 when unset, so 0 cannot be told apart from a missing value.
        /// </summary>
        private int _chsNo;
        private int _chkNo;
        private string _chkSourKind;
        private string _chkAimKind;
        private string _chkActStage;
        private string _chkSaveFlag;
        private string _chkMsgType;
        private string _chkTeaCode;
        private string _chkBgtUnitNo;
        private string _chkWorkUnitNo;
        private string _chkWorkUserName;
        private string _chkEmpNo;
        /// <summary>
        /// Read as an optional filter on bgtAccKind, where null or empty means no filter on that
        /// column.
        /// </summary>
        private string _chkAccKind;
        /// <summary>
        /// Same optional rule, against bgtBgtSourceCode.
        /// </summary>
        private string _chkBgtSourCode;
        /// <summary>
        /// Same optional rule, against bgtDepCode.
        /// </summary>
        private string _chkBgtDepCode;
        /// <summary>
        /// Its text is written unquoted as the bgtOutlayYear value, so 3 gives "A.bgtOutlayYear=3".
        /// </summary>
        private Nullable<int> _chkOulYear;
        /// <summary>
        /// Not among the filters SelectDataByUnique applies.
        /// </summary>
        private string _chkBizCode;
        /// <summary>
        /// These four codes filter bgtPlanCode, bgtOutlayCode, bgtPlanCodePN and bgtOutlayCodePN,
        /// and their quotes are doubled before use.
        /// </summary>
        private string _chkPlanCode;
        private string _chkOulCode;
        private string _chkPlanCodePN;
        private string _chkOulCodePN;
        /// <summary>
        /// Nullable numbers stay null when unset, unlike chsNo and chkNo, which fall back to 0.
        /// </summary>
        private Nullable<int> _chkPercent;
        /// <summary>
        /// Decimal keeps money amounts exact in base 10 rather than in binary floating point.
        /// </summary>
        private Nullable<Decimal> _chkMoney;
        private Nullable<int> _chkGroupNo;
        private string _chkMoneyKind;
        private string _chkDataKind;
        private string _chkDateKind;
        /// <summary>
        /// Three acm-prefixed strings sit beside the chk members, and none of them is read by the
        /// shown query.
        /// </summary>
        private string _acmProdLevelKind;
        private string _acmProdVisaKind;
        private string _acmProdKind;
        private string _chkAutoSaveFlag;

        public int codCodeVer 
        { 
            get { return _codCodeVer;} 
            set {_codCodeVer=value;} 
        }
        public int chsNo 
        { 
            get { return _chsNo;} 
            set {_chsNo=value;} 
        }
        public int chkNo
        {
            get { return _chkNo; }
            set { _chkNo = value; }
        }
        public string chkSourKind 
        { 
            get { return _chkSourKind;} 
            set {_chkSourKind=value;} 
        }
        public string chkAimKind 
        { 
            get { return _chkAimKind;} 
            set {_chkAimKind=value;} 
        }
        public string chkActStage 
        { 
            get { return _chkActStage;} 
            set {_chkActStage=value;} 
        }
        public string chkSaveFlag 
        { 
            get { return _chkSaveFlag;} 
            set {_chkSaveFlag=value;} 
        }
        public string chkMsgType 
        { 
            get { return _chkMsgType;} 
            set {_chkMsgType=value;} 
        }
        public string chkTeaCode 
        { 
            get { return _chkTeaCode;} 
            set {_chkTeaCode=value;} 
        }
        public string chkBgtUnitNo 
        { 
            get { return _chkBgtUnitNo;} 
            set {_chkBgtUnitNo=value;} 
        }
        public string chkWorkUnitNo 
        { 
            get { return _chkWorkUnitNo;} 
            set {_chkWorkUnitNo=value;} 
        }
        public string chkWorkUserName 
        { 
            get { return _chkWorkUserName;} 
            set {_chkWorkUserName=value;} 
        }
        public string chkEmpNo 
        { 
            get { return _chkEmpNo;} 
            set {_chkEmpNo=value;} 
        }
        public string chkAccKind 
        { 
            get { return _chkAccKind;} 
            set {_chkAccKind=value;} 
        }
        public string chkBgtSourCode 
        { 
            get { return _chkBgtSourCode;} 
            set {_chkBgtSourCode=value;} 
        }
        public string chkBgtDepCode 
        { 
            get { return _chkBgtDepCode;} 
            set {_chkBgtDepCode=value;} 
        }
        public Nullable<int> chkOulYear 
        { 
            get { return _chkOulYear;} 
            set {_chkOulYear=value;} 
        }
        public string chkBizCode 
        { 
            get { return _chkBizCode;} 
            set {_chkBizCode=value;} 
        }
        /// <summary>
        /// Stored as given without trimming, so " P1" is compared literally in the query and will
        /// not match "P1".
        /// </summary>
        public string chkPlanCode 
        { 
            get { return _chkPlanCode;} 
            set {_chkPlanCode=value;} 
        }
        public string chkOulCode 
        { 
            get { return _chkOulCode;} 
            set {_chkOulCode=value;} 
        }
        public string chkPlanCodePN 
        { 
            get { return _chkPlanCodePN;} 
            set {_chkPlanCodePN=value;} 
        }
        public string chkOulCodePN 
        { 
            get { return _chkOulCodePN;} 
            set {_chkOulCodePN=value;} 
        }
        public Nullable<int> chkPercent 
        { 
            get { return _chkPercent;} 
            set {_chkPercent=value;} 
        }
        public Nullable<Decimal> chkMoney 
        { 
            get { return _chkMoney;} 
            set {_chkMoney=value;} 
        }
        public Nullable<int> chkGroupNo 
        { 
            get { return _chkGroupNo;} 
            set {_chkGroupNo=value;} 
        }
        public string chkMoneyKind 
        { 
            get { return _chkMoneyKind;} 
            set {_chkMoneyKind=value;} 
        }
        public string chkDataKind 
        { 
            get { return _chkDataKind;} 
            set {_chkDataKind=value;} 
        }
        public string chkDateKind 
        { 
            get { return _chkDateKind;} 
            set {_chkDateKind=value;} 
        }
        public string acmProdLevelKind 
        { 
            get { return _acmProdLevelKind;} 
            set {_acmProdLevelKind=value;} 
        }
        public string acmProdVisaKind 
        { 
            get { return _acmProdVisaKind;} 
            set {_acmProdVisaKind=value;} 
        }
        public string acmProdKind 
        { 
            get { return _acmProdKind;} 
            set {_acmProdKind=value;} 
        }
        /// <summary>
        /// Read by no shown code; like the rest, its setter stores any value, null included.
        /// </summary>
        public string chkAutoSaveFlag 
        { 
            get { return _chkAutoSaveFlag;} 
            set {_chkAutoSaveFlag = value;} 
        }
    }
}
