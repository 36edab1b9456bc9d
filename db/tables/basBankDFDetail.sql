-- Bank transfer-file layouts: the fields of each line (BL.Emp.BIZ).
CREATE TABLE basBankDFDetail (
    BankNo varchar(50) NOT NULL,
    OrderNo int NOT NULL,
    RowPosition varchar(50) NULL,
    FieldName nvarchar(100) NULL,
    StartPosition int NULL,
    FieldSize int NULL,
    DecimalNum int NULL,
    Alignment varchar(50) NULL,
    FillContent varchar(50) NULL,
    DefaultValue varchar(50) NULL,
    VariableName varchar(50) NULL,
    Memo nvarchar(100) NULL,
    CONSTRAINT PK_basBankDFDetail PRIMARY KEY (BankNo, OrderNo)
)
GO
