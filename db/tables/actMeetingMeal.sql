-- Meeting meals of a case (BL.Act.WS actMeetingMeal DataModel).
CREATE TABLE actMeetingMeal (
    acmYear int NOT NULL,
    acmNo int NOT NULL,
    acmNo1 int NOT NULL,
    acmNo2 int NULL,
    acmMeetSTime nvarchar(255) NULL,
    acmMeetETime nvarchar(255) NULL,
    acmMealDTime datetime NULL,
    acmMealPlace nvarchar(255) NULL,
    acmAtt1 nvarchar(255) NULL,
    acmAtt2 nvarchar(255) NULL,
    acmAtt3 nvarchar(255) NULL,
    acmAtt4 nvarchar(255) NULL,
    acmAtt5 nvarchar(255) NULL,
    CONSTRAINT PK_actMeetingMeal PRIMARY KEY (acmYear, acmNo, acmNo1)
)
GO
