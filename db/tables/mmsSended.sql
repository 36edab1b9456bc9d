-- The recipients of each logged message.
CREATE TABLE mmsSended (
    msmYear int NOT NULL,
    msmNo int NOT NULL,
    payCode varchar(20) NULL,
    msgGroupNo int NULL,
    msmEMail varchar(200) NULL,
    msmName nvarchar(100) NULL
)
GO
