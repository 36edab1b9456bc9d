-- A stage of the routing flow (the caller names the table): a record whose values match a row's
-- non-blank values is ready for the stage.
CREATE TABLE actMainStage (
    stgNo int NOT NULL,
    acmKidNum varchar(10) NULL,
    acmProdLevelKind char(1) NULL,
    acmEtcPayment char(1) NULL,
    acmProdKind char(1) NULL,
    acmProdVisaKind char(1) NULL,
    acmCateGrpFlag char(1) NULL,
    acmPrePayFlag char(1) NULL,
    acmSpecialFlag char(1) NULL,
    acmAccPass char(1) NULL,
    acmDepPass char(1) NULL,
    acmSecPass char(1) NULL,
    CONSTRAINT PK_actMainStage PRIMARY KEY (stgNo)
)
GO
