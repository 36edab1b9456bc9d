/*
 * Carries one employee record as plain get/set properties, each backed by its own private field,
 * with no logic, validation or defaults. Strings start as null and each DateTime? starts without a
 * value, so a caller tells an unset date from a set one by HasValue rather than by
 * DateTime.MinValue. Flags, codes, sizes and phone numbers are all held as strings, so their
 * allowed values and formats are not enforced here. The class is [Serializable], so binary
 * serialization writes the private fields by name; renaming a field changes the stored form, while
 * renaming only a property does not.
 */
using System;

namespace BL.Emp.BIZ.DataModel
{
	/// <summary>
	/// basEmployee : Class For Table basEmployee
	/// </summary>
	[Serializable()]
	public class basEmployee
	{
		/// <summary>
		/// Plain string with no check for null, empty or length; any uniqueness has to come from
		/// outside this class.
		/// </summary>
		string _empCode;
		public string empCode
		{
			get { return _empCode; }
			set { _empCode = value; }
		}
		string _empName;
		public string empName
		{
			get { return _empName; }
			set { _empName = value; }
		}
		string _empEName;
		public string empEName
		{
			get { return _empEName; }
			set { _empEName = value; }
		}
		string _empSex;
		public string empSex
		{
			get { return _empSex; }
			set { _empSex = value; }
		}
		string _empNationality;
		public string empNationality
		{
			get { return _empNationality; }
			set { _empNationality = value; }
		}
		/// <summary>
		/// Stored as a free string next to empNationality; the class does not keep the two in step
		/// or check either against any list.
		/// </summary>
		string _ctryCode;
		public string ctryCode
		{
			get { return _ctryCode; }
			set { _ctryCode = value; }
		}
		string _empID;
		public string empID
		{
			get { return _empID; }
			set { _empID = value; }
		}
		string _empNID;
		public string empNID
		{
			get { return _empNID; }
			set { _empNID = value; }
		}
		/// <summary>
		/// Nullable date; null means no value was set, and any DateTime, including future ones, is
		/// accepted.
		/// </summary>
		DateTime? _empBirthday;
		public DateTime? empBirthday
		{
			get { return _empBirthday; }
			set { _empBirthday = value; }
		}
		/// <summary>
		/// Kept as a string, not a number, so empHeight and empWeight can hold any text and need
		/// parsing before arithmetic.
		/// </summary>
		string _empHeight;
		public string empHeight
		{
			get { return _empHeight; }
			set { _empHeight = value; }
		}
		string _empWeight;
		public string empWeight
		{
			get { return _empWeight; }
			set { _empWeight = value; }
		}
		string _empBlood;
		public string empBlood
		{
			get { return _empBlood; }
			set { _empBlood = value; }
		}
		string _empMarriage;
		public string empMarriage
		{
			get { return _empMarriage; }
			set { _empMarriage = value; }
		}
		/// <summary>
		/// Stored apart from empMarriage; nothing here links the two or requires one when the other
		/// is set.
		/// </summary>
		string _empMarriageInput;
		public string empMarriageInput
		{
			get { return _empMarriageInput; }
			set { _empMarriageInput = value; }
		}
		string _empBirPlace;
		public string empBirPlace
		{
			get { return _empBirPlace; }
			set { _empBirPlace = value; }
		}
		/// <summary>
		/// The zip code and address pairs for empAddr and empAddrc are four independent strings;
		/// setting one does not fill or clear the others.
		/// </summary>
		string _empAddrZipCode;
		public string empAddrZipCode
		{
			get { return _empAddrZipCode; }
			set { _empAddrZipCode = value; }
		}
		string _empAddr;
		public string empAddr
		{
			get { return _empAddr; }
			set { _empAddr = value; }
		}
		string _empAddrCZipCode;
		public string empAddrCZipCode
		{
			get { return _empAddrCZipCode; }
			set { _empAddrCZipCode = value; }
		}
		string _empAddrc;
		public string empAddrc
		{
			get { return _empAddrc; }
			set { _empAddrc = value; }
		}
		string _empTel1;
		public string empTel1
		{
			get { return _empTel1; }
			set { _empTel1 = value; }
		}
		string _empTel2;
		public string empTel2
		{
			get { return _empTel2; }
			set { _empTel2 = value; }
		}
		string _empMobileTel;
		public string empMobileTel
		{
			get { return _empMobileTel; }
			set { _empMobileTel = value; }
		}
		string _empEMail;
		public string empEMail
		{
			get { return _empEMail; }
			set { _empEMail = value; }
		}
		string _empPEMail;
		public string empPEMail
		{
			get { return _empPEMail; }
			set { _empPEMail = value; }
		}
		/// <summary>
		/// The empContact members down to empContactMobile are grouped by name only; each can be
		/// set or left null on its own.
		/// </summary>
		string _empContactName;
		public string empContactName
		{
			get { return _empContactName; }
			set { _empContactName = value; }
		}
		string _empContactAddr;
		public string empContactAddr
		{
			get { return _empContactAddr; }
			set { _empContactAddr = value; }
		}
		string _empContactRelation;
		public string empContactRelation
		{
			get { return _empContactRelation; }
			set { _empContactRelation = value; }
		}
		string _empContactTel;
		public string empContactTel
		{
			get { return _empContactTel; }
			set { _empContactTel = value; }
		}
		string _empContactMobile;
		public string empContactMobile
		{
			get { return _empContactMobile; }
			set { _empContactMobile = value; }
		}
		/// <summary>
		/// The empMinit members down to empMinitMemo form a group by name only, and the class does
		/// not require any of them to be filled together.
		/// </summary>
		string _empMinitServices;
		public string empMinitServices
		{
			get { return _empMinitServices; }
			set { _empMinitServices = value; }
		}
		string _empMinitRank;
		public string empMinitRank
		{
			get { return _empMinitRank; }
			set { _empMinitRank = value; }
		}
		DateTime? _empMinitEnlistDate;
		public DateTime? empMinitEnlistDate
		{
			get { return _empMinitEnlistDate; }
			set { _empMinitEnlistDate = value; }
		}
		/// <summary>
		/// Set independently of empMinitEnlistDate; the class does not compare the two dates, so
		/// either may be null or earlier than the other.
		/// </summary>
		DateTime? _empMinitLeaveDate;
		public DateTime? empMinitLeaveDate
		{
			get { return _empMinitLeaveDate; }
			set { _empMinitLeaveDate = value; }
		}
		string _empMinitDepname;
		public string empMinitDepname
		{
			get { return _empMinitDepname; }
			set { _empMinitDepname = value; }
		}
		string _empMinitStatus;
		public string empMinitStatus
		{
			get { return _empMinitStatus; }
			set { _empMinitStatus = value; }
		}
		string _empMinitMemo;
		public string empMinitMemo
		{
			get { return _empMinitMemo; }
			set { _empMinitMemo = value; }
		}
		string _empByworkCompany;
		public string empByworkCompany
		{
			get { return _empByworkCompany; }
			set { _empByworkCompany = value; }
		}
		string _empByworkTitle;
		public string empByworkTitle
		{
			get { return _empByworkTitle; }
			set { _empByworkTitle = value; }
		}
		string _empDepCode;
		public string empDepCode
		{
			get { return _empDepCode; }
			set { _empDepCode = value; }
		}
		string _empTitleCode;
		public string empTitleCode
		{
			get { return _empTitleCode; }
			set { _empTitleCode = value; }
		}
		string _empClassCode;
		public string empClassCode
		{
			get { return _empClassCode; }
			set { _empClassCode = value; }
		}
		string _empSalKind;
		public string empSalKind
		{
			get { return _empSalKind; }
			set { _empSalKind = value; }
		}
		string _empIDMark;
		public string empIDMark
		{
			get { return _empIDMark; }
			set { _empIDMark = value; }
		}
		string _empNum;
		public string empNum
		{
			get { return _empNum; }
			set { _empNum = value; }
		}
		string _empMangerFlag;
		public string empMangerFlag
		{
			get { return _empMangerFlag; }
			set { _empMangerFlag = value; }
		}
		/// <summary>
		/// The dates from empFirstDate to empContractEDate are each nullable and independent; no
		/// ordering between them is kept by this class.
		/// </summary>
		DateTime? _empFirstDate;
		public DateTime? empFirstDate
		{
			get { return _empFirstDate; }
			set { _empFirstDate = value; }
		}
		DateTime? _empComeDate;
		public DateTime? empComeDate
		{
			get { return _empComeDate; }
			set { _empComeDate = value; }
		}
		DateTime? _empTrialDate;
		public DateTime? empTrialDate
		{
			get { return _empTrialDate; }
			set { _empTrialDate = value; }
		}
		DateTime? _empContractSDate;
		public DateTime? empContractSDate
		{
			get { return _empContractSDate; }
			set { _empContractSDate = value; }
		}
		DateTime? _empContractEDate;
		public DateTime? empContractEDate
		{
			get { return _empContractEDate; }
			set { _empContractEDate = value; }
		}
		/// <summary>
		/// empLeaveFlag and empLeaveDate below are separate values; setting the flag does not set
		/// the date, and a date may exist with any flag value.
		/// </summary>
		string _empLeaveFlag;
		public string empLeaveFlag
		{
			get { return _empLeaveFlag; }
			set { _empLeaveFlag = value; }
		}
		string _empStateNo;
		public string empStateNo
		{
			get { return _empStateNo; }
			set { _empStateNo = value; }
		}
		DateTime? _empLeaveDate;
		public DateTime? empLeaveDate
		{
			get { return _empLeaveDate; }
			set { _empLeaveDate = value; }
		}
		string _empMemo;
		public string empMemo
		{
			get { return _empMemo; }
			set { _empMemo = value; }
		}
		string _empDefBank;
		public string empDefBank
		{
			get { return _empDefBank; }
			set { _empDefBank = value; }
		}
		string _empDepositorNo;
		public string empDepositorNo
		{
			get { return _empDepositorNo; }
			set { _empDepositorNo = value; }
		}
		string _empFimPK;
		public string empFimPK
		{
			get { return _empFimPK; }
			set { _empFimPK = value; }
		}
		/// <summary>
		/// empTrialFlag and empContrtFlag are strings set on their own, not derived from
		/// empTrialDate or the contract dates.
		/// </summary>
		string _empTrialFlag;
		public string empTrialFlag
		{
			get { return _empTrialFlag; }
			set { _empTrialFlag = value; }
		}
		string _empContrtFlag;
		public string empContrtFlag
		{
			get { return _empContrtFlag; }
			set { _empContrtFlag = value; }
		}
		string _empTopCode;
		public string empTopCode
		{
			get { return _empTopCode; }
			set { _empTopCode = value; }
		}
		string _empBFNum;
		public string empBFNum
		{
			get { return _empBFNum; }
			set { _empBFNum = value; }
		}
		/// <summary>
		/// The create and modify time and user members are not stamped by this class; whatever code
		/// saves the record must fill them.
		/// </summary>
		DateTime? _empCreateDTime;
		public DateTime? empCreateDTime
		{
			get { return _empCreateDTime; }
			set { _empCreateDTime = value; }
		}
		string _empCreateUser;
		public string empCreateUser
		{
			get { return _empCreateUser; }
			set { _empCreateUser = value; }
		}
		DateTime? _empModifyDTime;
		public DateTime? empModifyDTime
		{
			get { return _empModifyDTime; }
			set { _empModifyDTime = value; }
		}
		string _empModifyUser;
		public string empModifyUser
		{
			get { return _empModifyUser; }
			set { _empModifyUser = value; }
		}
		string _empDriver;
		public string empDriver
		{
			get { return _empDriver; }
			set { _empDriver = value; }
		}
		/// <summary>
		/// Unlike the other members it has no emp prefix, so code that maps columns or properties
		/// by name must use TaxIDKind exactly as spelled.
		/// </summary>
		string _TaxIDKind;
		public string TaxIDKind
		{
			get { return _TaxIDKind; }
			set { _TaxIDKind = value; }
		}
		/// <summary>
		/// Four separate strings numbered 0 to 3 rather than a collection, so code that goes
		/// through them must name each property in turn.
		/// </summary>
		string _empDriverLicenseKind0;
		public string empDriverLicenseKind0
		{
			get { return _empDriverLicenseKind0; }
			set { _empDriverLicenseKind0 = value; }
		}
		string _empDriverLicenseKind1;
		public string empDriverLicenseKind1
		{
			get { return _empDriverLicenseKind1; }
			set { _empDriverLicenseKind1 = value; }
		}
		string _empDriverLicenseKind2;
		public string empDriverLicenseKind2
		{
			get { return _empDriverLicenseKind2; }
			set { _empDriverLicenseKind2 = value; }
		}
		string _empDriverLicenseKind3;
		public string empDriverLicenseKind3
		{
			get { return _empDriverLicenseKind3; }
			set { _empDriverLicenseKind3 = value; }
		}
		/// <summary>
		/// Held apart from empDriverLicenseKind3; the class does not require one when the other is
		/// set.
		/// </summary>
		string _empDriverLicenseKind3input;
		public string empDriverLicenseKind3input
		{
			get { return _empDriverLicenseKind3input; }
			set { _empDriverLicenseKind3input = value; }
		}
		string _empTrainExpert;
		public string empTrainExpert
		{
			get { return _empTrainExpert; }
			set { _empTrainExpert = value; }
		}
		string _empAdvantage;
		public string empAdvantage
		{
			get { return _empAdvantage; }
			set { _empAdvantage = value; }
		}
		string _empShortcoming;
		public string empShortcoming
		{
			get { return _empShortcoming; }
			set { _empShortcoming = value; }
		}
		string _empSkillLicense;
		public string empSkillLicense
		{
			get { return _empSkillLicense; }
			set { _empSkillLicense = value; }
		}
		string _empAppointLetter;
		public string empAppointLetter
		{
			get { return _empAppointLetter; }
			set { _empAppointLetter = value; }
		}
		/// <summary>
		/// Two fixed sets of name, phone and relation for advisors 1 and 2; each field can be null
		/// on its own, and a third set would need new members and new private fields, changing the
		/// serialized form.
		/// </summary>
		string _empAdvisorName1;
		public string empAdvisorName1
		{
			get { return _empAdvisorName1; }
			set { _empAdvisorName1 = value; }
		}
		string _empAdvisorPhone1;
		public string empAdvisorPhone1
		{
			get { return _empAdvisorPhone1; }
			set { _empAdvisorPhone1 = value; }
		}
		string _empAdvisorRelat1;
		public string empAdvisorRelat1
		{
			get { return _empAdvisorRelat1; }
			set { _empAdvisorRelat1 = value; }
		}
		string _empAdvisorName2;
		public string empAdvisorName2
		{
			get { return _empAdvisorName2; }
			set { _empAdvisorName2 = value; }
		}
		string _empAdvisorPhone2;
		public string empAdvisorPhone2
		{
			get { return _empAdvisorPhone2; }
			set { _empAdvisorPhone2 = value; }
		}
		string _empAdvisorRelat2;
		public string empAdvisorRelat2
		{
			get { return _empAdvisorRelat2; }
			set { _empAdvisorRelat2 = value; }
		}
	}
}
