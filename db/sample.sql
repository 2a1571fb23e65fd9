-- The smallest sample data that lets each page open: code tables, a menu row for each MenuID-guarded
-- page (RPT30: case status report, BGT01: monthly budget report), and voucher B115001 of unit B01 in
-- year 115 with its payment 115/1, lines, product rows, document and a budget with month allocations.
Insert Into codDepartName (dptCode, dptName) Values ('A01', '會計室'), ('B01', '總務處'), ('C01', '資訊中心');
Insert Into codAccKind (acdCode, acdName) Values ('1', '經常門'), ('2', '資本門');
Insert Into codBgtSource (codCodeVer, bsoCode, bsoName) Values (115, '10', '公務預算'), (115, '30', '資訊預算');
Insert Into codTeam (teaCode, teaName) Values ('1', '普通公務');
Insert Into codBiz (codCodeVer, BizCode, BizName) Values (115, 1, '行政業務');
Insert Into codDepBiz (codCodeVer, dpzDepCode, dpzBizCode) Values (115, 'B01', 1);
Insert Into codPlanCode (codCodeVer, plnPlanCode, plnPlanName, plnLevel) Values (115, 'P01', '一般行政', 1), (115, 'P0101', '行政管理', 2), (114, 'P01', '一般行政', 1);
Insert Into codOutlayCode (codCodeVer, oulOutlayCode, oulOutlayName, oulLevel) Values (115, 'O1', '業務費', 1), (115, 'O101', '辦公費', 2), (114, 'O1', '業務費', 1);
Insert Into codPlanLevelName (plnLevel, plnLevelName) Values (1, '一級'), (2, '二級');
Insert Into codOulLevelName (oulLevel, oulLevelName) Values (1, '一級'), (2, '二級');
Insert Into sysMenu (mnuNo, mnuName, mnuMode) Values ('RPT30', '案件狀態表', 'mod=2'), ('BGT01', '月分配預算表', 'mod=2&RptStyle=1');

Insert Into actMain (acmYear, acmNo, acmWordNum, acmKidNum, acmProdLevelKind, acmBgtUnitNo, acmWorkUnitNo, acmTeaCode, acmBgtKind, acmEtcPayment, acmFinalStatus, acmUserNo, acmMemo)
    Values (115, 1, 'B115001', 'Prod', '1', 'B01', 'B01', '1', '0', '0', '0', 'U001', '購置辦公用品');
Insert Into actVisa (acmYear, acmNo, acvSerNo, acvOutlayYear, acvPlanCode, acvOutlayCode, acvBgtSourceCode, acvAccKind, acvMoney, acvMemo)
    Values (115, 1, 1, 115, 'P0101', 'O101', '10', '1', 5000, '辦公用品');
Insert Into actDtlProd (acmYear, acmNo, acmNo1, prdSerNo, prdName, prdUnit, prdQty, prdPrice, prdMoney) Values (115, 1, 0, 1, '影印紙', '箱', 10, 500, 5000);
Insert Into actMainDoc (acmYear, acmNo, acmNo1, docNo, docSubject, docContent) Values (115, 1, 0, '1150000001', '購置辦公用品', '請核示。');
Insert Into actPay (acmYear, acmNo, acmNo1, acpPayYear, acpPayNo, acpMoney, acpMemo, acpPassFlag) Values (115, 1, 0, 115, 1, 5000, '影印紙款', '1');
Insert Into actPayVisa (acmYear, acmNo, acpPayYear, acpPayNo, acvSerNo, acvOutlayYear, acvPlanCode, acvOutlayCode, acvBgtSourceCode, acvMoney, acvMemo)
    Values (115, 1, 115, 1, 1, 115, 'P0101', 'O101', '10', 5000, '影印紙');
Insert Into actPayDtlProd (acmYear, acmNo, acpPayYear, acpPayNo, acpPayNo1, prdSerNo, prdName, prdUnit, prdQty, prdPrice, prdMoney) Values (115, 1, 115, 1, 0, 1, '影印紙', '箱', 10, 500, 5000);

Insert Into bgtBudget (bgtYear, bgtNo, bgtDate, bgtOutlayYear, bgtPlanCode, bgtOutlayCode, bgtDepCode, bgtWorkUnitNo, bgtTeaCode, bgtBgtSourceCode, bgtAccKind, bgtKind, bgtMoney, bgtIndepFlag, PassFlag)
    Values (115, 1, '2026/01/02', 115, 'P0101', 'O101', 'B01', 'B01', '1', '10', '1', '0', 120000, '0', '1');
Insert Into bgtMonth (bgtYear, bgtNo, bgtmMonth, bgtmMoney) Values (115, 1, 1, 10000), (115, 1, 2, 10000), (115, 1, 3, 10000), (115, 1, 4, 10000), (115, 1, 5, 10000), (115, 1, 6, 10000),
    (115, 1, 7, 10000), (115, 1, 8, 10000), (115, 1, 9, 10000), (115, 1, 10, 10000), (115, 1, 11, 10000), (115, 1, 12, 10000);
