-- The bank accounts of payees.
CREATE TABLE basPayBank (
    payCode varchar(10) NOT NULL,
    paydNo int NOT NULL,
    paydBankCode varchar(10) NULL,
    paydDepositorNo varchar(20) NULL,
    CONSTRAINT PK_basPayBank PRIMARY KEY (payCode, paydNo)
)
GO
