-- Fee applications (BL.Act.WS actFee DataModel), keyed by year and fee number; acmNo links the case.
CREATE TABLE actFee (
    acmYear int NOT NULL,
    acpFeeNo int NOT NULL,
    acmNo int NULL,
    acpPayYear int NULL,
    acpPayNo int NULL,
    acpPayNoPrv int NULL,
    CaseNo nvarchar(255) NULL,
    formtype nvarchar(255) NULL,
    Applydate datetime NULL,
    sPersonalNo nvarchar(255) NULL,
    empName nvarchar(255) NULL,
    empDepCode nvarchar(255) NULL,
    empDepName nvarchar(255) NULL,
    sGrade nvarchar(255) NULL,
    applyextension nvarchar(255) NULL,
    Payway nvarchar(255) NULL,
    sReason nvarchar(255) NULL,
    totamount money NULL,
    fdate datetime NULL,
    CONSTRAINT PK_actFee PRIMARY KEY (acmYear, acpFeeNo)
)
GO
