-- The mail log: one row a sent message, numbered per (ROC) year.
CREATE TABLE mmsMessage (
    msmYear int NOT NULL,
    msmNo int NOT NULL,
    msgGroupNo int NULL,
    msmTitle nvarchar(200) NULL,
    msmContent nvarchar(max) NULL,
    msmAttachment nvarchar(500) NULL,
    CONSTRAINT PK_mmsMessage PRIMARY KEY (msmYear, msmNo)
)
GO
