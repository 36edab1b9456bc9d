-- Vendors (BL.Act.WS codPayFactory DataModel); cpfCode (tax ID) is kept unique by BLPayFactory.
CREATE TABLE codPayFactory (
    cpfNo int NOT NULL,
    cpfCode nvarchar(255) NULL,
    cpfName nvarchar(255) NULL,
    cpfStopFlag nvarchar(10) NULL,
    cpfMemo nvarchar(255) NULL,
    cpfDesc nvarchar(255) NULL,
    sysCreateUser nvarchar(255) NULL,
    sysCreateDTime datetime NULL,
    sysModifyUser nvarchar(255) NULL,
    sysModifyDTime datetime NULL,
    CONSTRAINT PK_codPayFactory PRIMARY KEY (cpfNo)
)
GO
