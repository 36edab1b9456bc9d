-- Delivery groups, and their members (payees): each member is sent to until its stop date (yyyy/MM/dd; none: always).
CREATE TABLE mmsGroupName (
    msgGroupNo int NOT NULL,
    msgGroupName nvarchar(100) NULL,
    CONSTRAINT PK_mmsGroupName PRIMARY KEY (msgGroupNo)
)
GO
CREATE TABLE mmsGroupMember (
    msgGroupNo int NOT NULL,
    payCode varchar(20) NOT NULL,
    mgmStopDate varchar(10) NULL,
    CONSTRAINT PK_mmsGroupMember PRIMARY KEY (msgGroupNo, payCode)
)
GO
