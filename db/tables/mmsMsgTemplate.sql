-- Mail templates: the body, and mmtMode the variables' defaults as k=v&k2=v2.
CREATE TABLE mmsMsgTemplate (
    mmtNo int NOT NULL,
    mmtContent nvarchar(max) NULL,
    mmtMode nvarchar(500) NULL,
    CONSTRAINT PK_mmsMsgTemplate PRIMARY KEY (mmtNo)
)
GO
