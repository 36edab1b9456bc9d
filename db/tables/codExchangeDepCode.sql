-- Department codes of the SSO sign-in (excDepCode) and the local department code each maps to.
CREATE TABLE codExchangeDepCode (
    excDepCode varchar(20) NOT NULL,
    depCode varchar(10) NULL,
    CONSTRAINT PK_codExchangeDepCode PRIMARY KEY (excDepCode)
)
GO
