/*
 * Serializable data holder for plan code detail. It pairs the plan key, codCodeVer plus
 * plnPlanCode, with project fields: numbers, dates, responsible people, money, flags and
 * modification audit fields. codCodeVer is the only non-nullable member, money values are nullable
 * decimals, and dates are nullable DateTime values.
 */
namespace BL.Act.WS.DataModel
{
    using System;

    [Serializable]
    public class codPlanCodeDtl
    {
        public int codCodeVer { get; set; }

        public string plnPlanCode { get; set; }

        public string plnProdNum { get; set; }

        public string plnPrjNo { get; set; }

        public string teaCode { get; set; }

        public int? plnPrjYear { get; set; }

        public string plnDepart { get; set; }

        public string plnPrjSubNo1 { get; set; }

        public string plnPrjSubNo2 { get; set; }

        public string plnPrjCategory { get; set; }

        public string plnPrjBgtSource { get; set; }

        public string plnPrjProperty2 { get; set; }

        public string plnPrjSubNo3 { get; set; }

        public string plnPlanName { get; set; }

        public string plnPrjEName { get; set; }

        public string plnSPlanName { get; set; }

        public string plnPrjOrgNo { get; set; }

        public string plnPrjOrgName { get; set; }

        /// <summary>
        /// Project start and end are independent nullable dates, and no check here keeps
        /// plnPrjSDate before plnPrjEDate.
        /// </summary>
        public DateTime? plnPrjSDate { get; set; }

        public DateTime? plnPrjEDate { get; set; }

        public int? plnLevel { get; set; }

        public string plnPrjKind { get; set; }

        public string plnPrjProperty { get; set; }

        public string plnEntrustKind { get; set; }

        /// <summary>
        /// PlnPrjWorkMoney begins with an upper-case P, unlike plnPrjOwnMoney beside it. C# member
        /// names are case-sensitive, so code reading it must use the name as written.
        /// </summary>
        public decimal? PlnPrjWorkMoney { get; set; }

        public decimal? plnPrjOwnMoney { get; set; }

        public string smplNo { get; set; }

        public string plnPrjDMCode { get; set; }

        public string plnPrjDMName { get; set; }

        public string plnPrjPMCode { get; set; }

        public string plnPrjPMName { get; set; }

        public string plnPrjPRName { get; set; }

        public string plnPrjPPCode { get; set; }

        public string plnPrjPPName { get; set; }

        public decimal? plnPrjPrice { get; set; }

        public decimal? plnPrjBudget { get; set; }

        public string plnPrjMemo { get; set; }

        public string plnPrjWorkHour { get; set; }

        /// <summary>
        /// plnPrjTaxFlag, plnPrjDealFlag and plnPrjAuditFlag are plain strings, with no set of
        /// allowed values defined here.
        /// </summary>
        public string plnPrjTaxFlag { get; set; }

        public string plnPrjDealFlag { get; set; }

        public DateTime? plnPrjSignDate { get; set; }

        public string plnPrjAuditFlag { get; set; }

        public string plnPrjIncomeMemo { get; set; }

        public string plnPrjWorkPlanCode { get; set; }

        public string plnPrjWorkPlanName { get; set; }

        public string plnPrjSubPlanCode { get; set; }

        public string plnPrjSubPlanName { get; set; }

        public string OrgCode { get; set; }

        public string BisCateCode { get; set; }

        public string plnPrjIsTimeCard { get; set; }

        public string plnPrjOutlay { get; set; }

        /// <summary>
        /// ModifyDTime and ModifyUser are plain properties that nothing in this class fills or
        /// updates.
        /// </summary>
        public DateTime? ModifyDTime { get; set; }

        public string ModifyUser { get; set; }
    }
}
