-- The report pages' database: every table and column that their SQL names (T-SQL; the stand-in
-- database loads it as it stands after stubs/tsql.sql).

-- Code tables
Create Table codDepartName (dptCode varchar(10) Not Null Primary Key, dptName varchar(50) Null, dptStopDate datetime Null);
Create Table codAccKind (acdCode varchar(10) Not Null Primary Key, acdName varchar(50) Null);
Create Table codBgtSource (codCodeVer int Not Null, bsoCode varchar(10) Not Null, bsoName varchar(50) Null, Primary Key (codCodeVer, bsoCode));
Create Table codTeam (teaCode varchar(10) Not Null Primary Key, teaName varchar(50) Null);
Create Table codBiz (codCodeVer int Not Null, BizCode int Not Null, BizName varchar(50) Null, Primary Key (codCodeVer, BizCode));
Create Table codDepBiz (codCodeVer int Not Null, dpzDepCode varchar(10) Not Null, dpzBizCode int Not Null, Primary Key (codCodeVer, dpzDepCode, dpzBizCode));
Create Table codPlanCode (codCodeVer int Not Null, plnPlanCode varchar(20) Not Null, plnAliasNo varchar(20) Null, plnPlanName varchar(100) Null, plnLevel int Null,
    plnCreateDate datetime Null, plnStopFlag char(1) Null, plnStopDate datetime Null, Primary Key (codCodeVer, plnPlanCode));
Create Table codOutlayCode (codCodeVer int Not Null, oulOutlayCode varchar(20) Not Null, oulOutlayName varchar(100) Null, oulLevel int Null,
    oulCreateDate datetime Null, oulStopFlag char(1) Null, oulStopDate datetime Null, Primary Key (codCodeVer, oulOutlayCode));
Create Table codPlanLevelName (plnLevel int Not Null Primary Key, plnLevelName varchar(20) Null);
Create Table codOulLevelName (oulLevel int Not Null Primary Key, oulLevelName varchar(20) Null);
Create Table sysMenu (mnuNo varchar(20) Not Null Primary Key, mnuName varchar(50) Null, mnuMode varchar(100) Null);

-- Vouchers (M stage), their amendments (M1), documents, lines and product rows
Create Table actMain (acmYear int Not Null, acmNo int Not Null, acmWordNum varchar(30) Null, acmKidNum varchar(10) Null, acmTopWordNum varchar(30) Null, acmSourWordNum varchar(30) Null,
    acmAutoPrePayFlag char(1) Null, acmProdLevelKind char(1) Null, acmProdKind varchar(10) Null, acmBgtUnitNo varchar(10) Null, acmWorkUnitNo varchar(10) Null, acmTeaCode varchar(10) Null,
    acmBgtKind char(1) Null, acmEtcPayment char(1) Null, acmPayKind char(1) Null, acmFinalStatus char(1) Null, acmUserNo varchar(20) Null, acmMemo varchar(200) Null,
    Primary Key (acmYear, acmNo));
Create Table actMain1 (acmYear int Not Null, acmNo int Not Null, acmNo1 int Not Null, AcmKidNum varchar(10) Null, acmAutoPrePayFlag char(1) Null, acmProdLevelKind char(1) Null,
    Primary Key (acmYear, acmNo, acmNo1));
Create Table actMainDoc (acmYear int Not Null, acmNo int Not Null, acmNo1 int Null, docNo varchar(30) Null, docSubject varchar(200) Null, docContent varchar(1000) Null);
Create Table actMainTrl (acmYear int Not Null, acmNo int Not Null, acmTrlNo int Not Null, Primary Key (acmYear, acmNo, acmTrlNo));
Create Table actVisa (acmYear int Not Null, acmNo int Not Null, acvSerNo int Not Null, acvOutlayYear int Null, acvPlanCode varchar(20) Null, acvOutlayCode varchar(20) Null,
    acvBgtSourceCode varchar(10) Null, acvAccKind varchar(10) Null, acvBizCode varchar(20) Null, acvBgtKindSet char(1) Null, acmPassFlag char(1) Null, acvMoney decimal(18,0) Null, acvMemo varchar(200) Null,
    Primary Key (acmYear, acmNo, acvSerNo));
Create Table actDtlProd (acmYear int Not Null, acmNo int Not Null, acmNo1 int Null, prdSerNo int Not Null, prdName varchar(100) Null, prdSpec varchar(100) Null, prdUnit varchar(10) Null,
    prdQty decimal(18,0) Null, prdPrice decimal(18,0) Null, prdMoney decimal(18,0) Null);

-- Payments (P stage), their parts (P1), lines and product rows
Create Table actPay (acmYear int Not Null, acmNo int Not Null, acmNo1 int Null, acpPayYear int Not Null, acpPayNo int Not Null, acpMoney decimal(18,0) Null, acpMemo varchar(200) Null,
    acpPassFlag char(1) Null, acpAutoPrePayFlag char(1) Null, Primary Key (acmYear, acmNo, acpPayYear, acpPayNo));
Create Table actPayVisa (acmYear int Not Null, acmNo int Not Null, acmNoPrv int Null, acpPayYear int Not Null, acpPayNo int Not Null, acvSerNo int Not Null, acvOutlayYear int Null,
    acvPlanCode varchar(20) Null, acvPlanCateCode varchar(20) Null, acvOutlayCode varchar(20) Null, acvBgtUnitNo varchar(10) Null, acvBgtSourceCode varchar(10) Null,
    acvPrePayFlag char(1) Null, acvMoney decimal(18,0) Null, acvMemo varchar(200) Null);
Create Table actPay1 (acmYear int Not Null, acmNo int Not Null, acpPayYear int Not Null, acpPayNo int Not Null, acpPayNo1 int Not Null, acpMoney decimal(18,0) Null, acpMemo varchar(200) Null,
    Primary Key (acmYear, acmNo, acpPayYear, acpPayNo, acpPayNo1));
Create Table actPayVisa1 (acmYear int Not Null, acmNo int Not Null, acmNoPrv int Null, acpPayYear int Not Null, acpPayNo int Not Null, acpPayNo1 int Not Null, acvSerNo int Not Null, acvOutlayYear int Null,
    acvPlanCode varchar(20) Null, acvPlanCateCode varchar(20) Null, acvOutlayCode varchar(20) Null, acvBgtUnitNo varchar(10) Null, acvBgtSourceCode varchar(10) Null,
    acvMoney decimal(18,0) Null, acvMemo varchar(200) Null);
Create Table actPayDtlProd (acmYear int Not Null, acmNo int Not Null, acpPayYear int Not Null, acpPayNo int Not Null, acpPayNo1 int Not Null, prdSerNo int Not Null, prdName varchar(100) Null,
    prdSpec varchar(100) Null, prdUnit varchar(10) Null, prdQty decimal(18,0) Null, prdPrice decimal(18,0) Null, prdMoney decimal(18,0) Null);
Create Table actPayDtlExtraTrl (acmYear int Not Null, acmNo int Not Null, acpPayYear int Not Null, acpPayNo int Not Null, acpExtNo int Not Null);

-- Budgets, their month allocations and budget sets
Create Table bgtBudget (bgtYear int Not Null, bgtNo int Not Null, bgtDate datetime Null, bgtOutlayYear int Null, bgtPlanCode varchar(20) Null, bgtOutlayCode varchar(20) Null,
    bgtDepCode varchar(10) Null, bgtWorkUnitNo varchar(10) Null, bgtTeaCode varchar(10) Null, bgtBgtSourceCode varchar(10) Null, bgtAccKind varchar(10) Null, bgtBizCode varchar(20) Null,
    bgtKind char(1) Null, bgtMoney decimal(18,0) Null, bgtIndepFlag char(1) Null, PassFlag char(1) Null, BgtKindSet char(1) Null, bgsNo int Null, bgtMemo varchar(200) Null,
    Primary Key (bgtYear, bgtNo));
Create Table bgtMonth (bgtYear int Not Null, bgtNo int Not Null, bgtmMonth int Not Null, bgtmMoney decimal(18,0) Null, Primary Key (bgtYear, bgtNo, bgtmMonth));
Create Table bgtBudgetSet (bgsYear int Not Null, bgsNo int Not Null, bgsMemo varchar(200) Null, Primary Key (bgsYear, bgsNo));
