-- Tables and columns of the accounting cases that the report pages read. Plain T-SQL that SQL Server
-- and SQLite both take. The start makes the data file from it where there is none.
Create Table actMain (acmYear Int Not Null, acmNo Int Not Null, acmWordNum NVarChar(50), acmKidNum NVarChar(20),
    acmProdKind NVarChar(20), acmBgtUnitNo NVarChar(20), acmWorkUnitNo NVarChar(20), acmTopWordNum NVarChar(50),
    acmSourWordNum NVarChar(50), acmAutoPrePayFlag Char(1), acmProdLevelKind Char(1), acmProdVisaKind Char(1),
    acmFormName NVarChar(50), acmActKind Char(1), acmMoney Decimal(14, 2), acmEtcPayment Char(1),
    Primary Key (acmYear, acmNo));
Create Table actMain1 (acmYear Int Not Null, acmNo Int Not Null, acmNo1 Int Not Null, acmKidNum NVarChar(20),
    acmAutoPrePayFlag Char(1), acmProdLevelKind Char(1), acmProdVisaKind Char(1), acmFormName NVarChar(50),
    acmMoney Decimal(14, 2), Primary Key (acmYear, acmNo, acmNo1));
Create Table actMainDoc (acmYear Int Not Null, acmNo Int Not Null, acmNo1 Int, amdSubject NVarChar(200), amdContent NVarChar(2000));
Create Table actMainVisa (acmYear Int Not Null, acmNo Int Not Null, acmNo1 Int, acvPlanCode NVarChar(50),
    acvOutlayCode NVarChar(50), acvMoney Decimal(14, 2));
Create Table actDtlProd (acmYear Int Not Null, acmNo Int Not Null, acmNo1 Int, acdProdName NVarChar(200),
    acdQty Decimal(14, 2), acdPrice Decimal(14, 2), acdMoney Decimal(14, 2));
Create Table actPay (acmYear Int Not Null, acmNo Int Not Null, acpPayYear Int Not Null, acpPayNo Int Not Null,
    acpPayNoPrv Int, acmNo1 Int, acpPayMonth Int, acpPayDay Int, acpPayKind NVarChar(10), acpMoney Decimal(14, 2),
    acpMemo NVarChar(200), acpPassFlag Char(1), acpAutoPrePayFlag Char(1), acpEtcPayment Char(1),
    Primary Key (acmYear, acmNo, acpPayYear, acpPayNo));
Create Table actPay1 (acmYear Int Not Null, acmNo Int Not Null, acpPayYear Int Not Null, acpPayNo Int Not Null,
    acpPayNo1 Int Not Null, acpPayYear1 Int, acpPayNoPrv Int, acpPayMonth Int, acpPayDay Int,
    Primary Key (acmYear, acmNo, acpPayYear, acpPayNo, acpPayNo1));
Create Table actPayVisa (acmYear Int Not Null, acmNo Int Not Null, acmNoPrv Int, acpPayYear Int Not Null,
    acpPayNo Int Not Null, acpPayNoPrv Int, acvPlanCode NVarChar(50), acvOutlayYear Int, acvOutlayCode NVarChar(50),
    acvPlanCateCode NVarChar(50), acvPrePayFlag Char(1), acvMoney Decimal(14, 2), acvAdjustMoney Decimal(14, 2));
Create Table actPayVisa1 (acmYear Int Not Null, acmNo Int Not Null, acmNoPrv Int, acpPayYear Int Not Null,
    acpPayNo Int Not Null, acpPayNo1 Int Not Null, acpPayNoPrv Int, acvPlanCode NVarChar(50), acvOutlayYear Int,
    acvOutlayCode NVarChar(50), acvPlanCateCode NVarChar(50), acvPrePayFlag Char(1), acvMoney Decimal(14, 2),
    acvAdjustMoney Decimal(14, 2));
Create Table actPayDtlProd (acmYear Int Not Null, acmNo Int Not Null, acpPayYear Int Not Null, acpPayNo Int Not Null,
    acpPayNo1 Int, apdProdName NVarChar(200), apdQty Decimal(14, 2), apdPrice Decimal(14, 2), apdMoney Decimal(14, 2));
Create Table actMainTrl (acmYear Int Not Null, acmNo Int Not Null, acmTrlNo Int Not Null);
Create Table actPayDtlExtraTrl (acmYear Int Not Null, acmNo Int Not Null, acpPayYear Int Not Null, acpPayNo Int Not Null,
    acpExtNo Int Not Null);
Create Table tsbPayAttPaid (tsbMainCode NVarChar(100) Not Null, tsbKind Int Not Null, tsbFieldName NVarChar(50),
    tsbContent NVarChar(2000));
Create Table codDepartName (dptCode NVarChar(20) Not Null Primary Key, dptName NVarChar(100));
Create Table codPlanCode (codCodeVer Int Not Null, plnPlanCode NVarChar(50) Not Null, plnPlanName NVarChar(200),
    Primary Key (codCodeVer, plnPlanCode));
Create Table codOutlayCode (codCodeVer Int Not Null, oulOutlayCode NVarChar(50) Not Null, oulOutlayName NVarChar(200),
    oulLevel Int, Primary Key (codCodeVer, oulOutlayCode));
