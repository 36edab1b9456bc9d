-- Payment-method lines kept for a printed report (tsbKeys: the report's keys, tsbRptType: the report).
CREATE TABLE tsbPayAttPaidFrom (
    tsbKeys varchar(100) NOT NULL,
    tsbRptType int NOT NULL,
    acpOption varchar(2) NOT NULL,
    acpWho nvarchar(100) NULL,
    acpWho2 nvarchar(100) NULL,
    acpWho3 nvarchar(255) NULL,
    acpFullTxt nvarchar(500) NULL,
    CONSTRAINT PK_tsbPayAttPaidFrom PRIMARY KEY (tsbKeys, tsbRptType, acpOption)
)
GO
