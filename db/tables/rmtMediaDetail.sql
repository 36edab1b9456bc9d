-- The fields of a media-file layout, in rmdNo order. rmdRowPosition: 3x header, 0/1/NULL detail, 8x
-- trailer; rmdDataType: 1 number, 2 date; rmdAlignment: 2 right-aligned.
CREATE TABLE rmtMediaDetail (
    rmfNo int NOT NULL,
    rmdNo int NOT NULL,
    rmdRowPosition varchar(2) NULL,
    rmdDefValue nvarchar(100) NULL,
    rmdMainTableFlag char(1) NULL,
    rmdDBFieldName varchar(50) NULL,
    rmdDataType char(1) NULL,
    rmdDecimalDigits int NULL,
    rmdFieldLength int NOT NULL,
    rmdFillContent nvarchar(1) NULL,
    rmdAlignment char(1) NULL,
    CONSTRAINT PK_rmtMediaDetail PRIMARY KEY (rmfNo, rmdNo)
)
GO
