/*
 * A serializable data holder for one sysBaseUser record, with a private backing field and a plain
 * get/set property for each value. No property validates, converts or links to another, so
 * whatever is assigned is returned unchanged. Because of the Serializable attribute, serializers
 * that work on fields store the private backing fields rather than the properties.
 */
using System;

namespace BL.Emp.BIZ.DataModel
{
    /// <summary>
    /// Every field type here is serializable, which the attribute needs for the whole object to
    /// serialize.
    /// </summary>
    [Serializable]
    public class sysBaseUser
	{
        /// <summary>
        /// A plain int, so a new instance reads 0 here until set; unlike the nullable fields, it
        /// cannot show an absent value.
        /// </summary>
        int _PK_usrNo;
        public int PK_usrNo
        {
            get { return _PK_usrNo; }
            set { _PK_usrNo = value; }
        }

        string _usrAlias;
        public string usrAlias
        {
            get { return _usrAlias; }
            set { _usrAlias = value; }
        }

        /// <summary>
        /// Held and returned exactly as assigned; nothing in this class transforms it.
        /// </summary>
        string _usrPwd;
        public string usrPwd
        {
            get { return _usrPwd; }
            set { _usrPwd = value; }
        }

        string _usrName;
        public string usrName
        {
            get { return _usrName; }
            set { _usrName = value; }
        }

        string _usrUserID;
        public string usrUserID
        {
            get { return _usrUserID; }
            set { _usrUserID = value; }
        }

        /// <summary>
        /// Nullable, so null, meaning unset, stays distinct from 0.
        /// </summary>
        int? _payKind;
        public int? payKind
        {
            get { return _payKind; }
            set { _payKind = value; }
        }

        string _payCode;
        public string payCode
        {
            get { return _payCode; }
            set { _payCode = value; }
        }

        string _empCode;
        public string empCode
        {
            get { return _empCode; }
            set { _empCode = value; }
        }

        string _usrTel;
        public string usrTel
        {
            get { return _usrTel; }
            set { _usrTel = value; }
        }

        string _usrEmail;
        public string usrEmail
        {
            get { return _usrEmail; }
            set { _usrEmail = value; }
        }

        string _usrGroup;
        public string usrGroup
        {
            get { return _usrGroup; }
            set { _usrGroup = value; }
        }

        int? _usrLevel;
        public int? usrLevel
        {
            get { return _usrLevel; }
            set { _usrLevel = value; }
        }

        /// <summary>
        /// Nullable DateTime values stay null until assigned, keeping an unset time distinct from
        /// DateTime.MinValue.
        /// </summary>
        DateTime? _usrLoginDTime;
        public DateTime? usrLoginDTime
        {
            get { return _usrLoginDTime; }
            set { _usrLoginDTime = value; }
        }

        DateTime? _usrLogoutDTime;
        public DateTime? usrLogoutDTime
        {
            get { return _usrLogoutDTime; }
            set { _usrLogoutDTime = value; }
        }

        /// <summary>
        /// Nullable like usrDefMonth below; neither is range-checked, so any int is accepted.
        /// </summary>
        int? _usrDefYear;
        public int? usrDefYear
        {
            get { return _usrDefYear; }
            set { _usrDefYear = value; }
        }

        int? _usrDefMonth;
        public int? usrDefMonth
        {
            get { return _usrDefMonth; }
            set { _usrDefMonth = value; }
        }

        string _usrTeamCode;
        public string usrTeamCode
        {
            get { return _usrTeamCode; }
            set { _usrTeamCode = value; }
        }

        string _usrPrnPath;
        public string usrPrnPath
        {
            get { return _usrPrnPath; }
            set { _usrPrnPath = value; }
        }

        int? _usrAgentUsrNo;
        public int? usrAgentUsrNo
        {
            get { return _usrAgentUsrNo; }
            set { _usrAgentUsrNo = value; }
        }

        /// <summary>
        /// The start and end values are independent; nothing checks that usrAgentSDate comes before
        /// usrAgentEDate.
        /// </summary>
        DateTime? _usrAgentSDate;
        public DateTime? usrAgentSDate
        {
            get { return _usrAgentSDate; }
            set { _usrAgentSDate = value; }
        }

        DateTime? _usrAgentEDate;
        public DateTime? usrAgentEDate
        {
            get { return _usrAgentEDate; }
            set { _usrAgentEDate = value; }
        }

        string _usrStateKind;
        public string usrStateKind
        {
            get { return _usrStateKind; }
            set { _usrStateKind = value; }
        }

        /// <summary>
        /// CreateDTime, CreateUser, ModifyDTime and ModifyUser are stored like any other property;
        /// this class never sets them itself.
        /// </summary>
        DateTime? _CreateDTime;
        public DateTime? CreateDTime
        {
            get { return _CreateDTime; }
            set { _CreateDTime = value; }
        }

        string _CreateUser;
        public string CreateUser
        {
            get { return _CreateUser; }
            set { _CreateUser = value; }
        }

        DateTime? _ModifyDTime;
        public DateTime? ModifyDTime
        {
            get { return _ModifyDTime; }
            set { _ModifyDTime = value; }
        }

        string _ModifyUser;
        public string ModifyUser
        {
            get { return _ModifyUser; }
            set { _ModifyUser = value; }
        }

        string _depCode;
        public string depCode
        {
            get { return _depCode; }
            set { _depCode = value; }
        }

        string _usrLoginIP;
        public string usrLoginIP
        {
            get { return _usrLoginIP; }
            set { _usrLoginIP = value; }
        }

        string _ageAgentNo;
        public string ageAgentNo
        {
            get { return _ageAgentNo; }
            set { _ageAgentNo = value; }
        }

        string _usrArgPath;
        public string usrArgPath
        {
            get { return _usrArgPath; }
            set { _usrArgPath = value; }
        }

        /// <summary>
        /// A string, not a bool or date, so whatever text the caller assigns is kept as is.
        /// </summary>
        string _usrExpireRemind;
        public string usrExpireRemind
        {
            get { return _usrExpireRemind; }
            set { _usrExpireRemind = value; }
        }

        string _ageAgentName;
        public string ageAgentName
        {
            get { return _ageAgentName; }
            set { _ageAgentName = value; }
        }
	}
}
