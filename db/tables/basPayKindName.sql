-- Pay kinds: BL.SetDLLData.Biz binds SELECT * to a list, the first column as value, the second as text.
CREATE TABLE basPayKindName (
    pknPayKind varchar(10) NOT NULL,
    pknPayKindName nvarchar(50) NULL,
    CONSTRAINT PK_basPayKindName PRIMARY KEY (pknPayKind)
)
GO
