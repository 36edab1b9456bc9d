-- Bank transfer-file layouts: the header of each bank's layout (BL.Emp.BIZ).
CREATE TABLE basBankDFTop (
    BankNo varchar(50) NOT NULL,
    BankName nvarchar(100) NULL,
    BranchNo varchar(50) NULL,
    PayBankAccount varchar(50) NULL,
    CompanyNo varchar(50) NULL,
    Row1Flag varchar(50) NULL,
    RowLFlag varchar(50) NULL,
    YearLength varchar(50) NULL,
    FileLength int NULL,
    UseFlag varchar(50) NULL,
    DoubleBytes int NULL,
    BankPayKind varchar(50) NULL,
    BankMemo nvarchar(100) NULL,
    CONSTRAINT PK_basBankDFTop PRIMARY KEY (BankNo)
)
GO
