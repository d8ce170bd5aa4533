-- The tests' own rows (year 113), loaded over src/App_Data/schema.sql.
Insert Into codDepartName Values ('D01', '總務處'), ('D02', '會計室');
Insert Into codPlanCode Values (113, '1', '一般行政'), (113, '11', '行政管理'), (113, '111', '業務管理'), (113, '1111', '基本行政'),
    (113, 'P1', '計畫甲'), (113, 'P2', '計畫乙');
Insert Into codOutlayCode Values (113, '1', '業務費', 1), (113, '11', '辦公費', 2), (113, '111', '文具', 3), (113, '112', '郵資', 3),
    (113, '2', '設備費', 1), (113, '21', '資訊設備', 2), (113, '211', '電腦', 3);

-- A1: a Case at M, with budget lines and a document
Insert Into actMain (acmYear, acmNo, acmWordNum, acmKidNum, acmWorkUnitNo, acmProdLevelKind, acmMoney)
    Values (113, 1, 'A1', 'Case', 'D01', '0', 1000);
Insert Into actMainVisa Values (113, 1, 0, 'P1', '111', 100), (113, 1, 0, 'P1', '112', 50), (113, 1, 0, 'P2', '211', 200);
Insert Into actMainDoc Values (113, 1, 0, '採購簽呈', '擬購文具一批');

-- S1: a Study case at P, budget unit D02; payment 1 has advance, actual and transfer lines, payment 2 actual lines
Insert Into actMain (acmYear, acmNo, acmWordNum, acmKidNum, acmWorkUnitNo, acmBgtUnitNo, acmMoney, acmFormName)
    Values (113, 2, 'S1', 'Study', 'D01', 'D02', 2000, '請修單');
Insert Into actPay (acmYear, acmNo, acpPayYear, acpPayNo, acmNo1, acpPayMonth, acpPayDay, acpMoney, acpMemo, acpPassFlag, acpAutoPrePayFlag, acpEtcPayment)
    Values (113, 2, 113, 1, 0, 3, 5, 600, '學分費第一期', '1', '0', '0'),
           (113, 2, 113, 2, 0, 6, 9, 400, '學分費第二期', '0', '0', '0');
Insert Into actPayVisa (acmYear, acmNo, acpPayYear, acpPayNo, acvPlanCode, acvOutlayCode, acvPrePayFlag, acvMoney, acvAdjustMoney)
    Values (113, 2, 113, 1, 'P1', '111', '0', 300, 0), (113, 2, 113, 1, 'P2', '112', '0', 200, -20),
           (113, 2, 113, 1, 'P1', '111', '1', 100, 0), (113, 2, 113, 2, 'P1', '112', '0', 400, 0);
Insert Into actPay1 (acmYear, acmNo, acpPayYear, acpPayNo, acpPayNo1, acpPayYear1, acpPayMonth, acpPayDay)
    Values (113, 2, 113, 1, 1, 113, 4, 1);
Insert Into actPayVisa1 (acmYear, acmNo, acpPayYear, acpPayNo, acpPayNo1, acvPlanCode, acvOutlayCode, acvMoney, acvAdjustMoney)
    Values (113, 2, 113, 1, 1, 'P2', '211', 70, 0);
Insert Into actPayDtlProd Values (113, 2, 113, 1, 0, '冷氣維修', 1, 300, 300), (113, 2, 113, 1, 0, '濾網', 2, 50, 100);
Insert Into tsbPayAttPaid Values ('113:2:0:113:2:S1', 1, '備註', '分兩期付款');

-- S1-1: a Study case added under S1 (top word number S1), paid in its own payment 1
Insert Into actMain (acmYear, acmNo, acmWordNum, acmKidNum, acmWorkUnitNo, acmBgtUnitNo, acmTopWordNum, acmMoney)
    Values (113, 5, 'S1-1', 'Study', 'D01', 'D02', 'S1', 500);
Insert Into actPay (acmYear, acmNo, acpPayYear, acpPayNo, acmNo1, acpMoney, acpMemo, acpPassFlag)
    Values (113, 5, 113, 1, 0, 500, '追加學分費', '0');
Insert Into actPayVisa (acmYear, acmNo, acpPayYear, acpPayNo, acvPlanCode, acvOutlayCode, acvPrePayFlag, acvMoney)
    Values (113, 5, 113, 1, 'P2', '211', '0', 500);

-- R4: a Prod case with five product lines, a purchase request form
Insert Into actMain (acmYear, acmNo, acmWordNum, acmKidNum, acmWorkUnitNo, acmFormName, acmMoney, acmEtcPayment)
    Values (113, 4, 'R4', 'Prod', 'D01', '請購單', 750, '1');
Insert Into actDtlProd Values (113, 4, 0, '原子筆', 10, 10, 100), (113, 4, 0, '便條紙', 5, 20, 100), (113, 4, 0, '資料夾', 10, 15, 150),
    (113, 4, 0, '碳粉', 1, 300, 300), (113, 4, 0, '膠帶', 10, 10, 100);

-- F6: a Fee1 (health check) case at P, with an automatic advance payment 3
Insert Into actMain (acmYear, acmNo, acmWordNum, acmKidNum, acmWorkUnitNo, acmMoney)
    Values (113, 6, 'F6', 'Fee1', 'D01', 3000);
Insert Into actPay (acmYear, acmNo, acpPayYear, acpPayNo, acmNo1, acpMoney, acpMemo, acpAutoPrePayFlag)
    Values (113, 6, 113, 3, 0, 3000, '健檢費', '1');
Insert Into actPayVisa (acmYear, acmNo, acpPayYear, acpPayNo, acvPlanCode, acvOutlayCode, acvPrePayFlag, acvMoney)
    Values (113, 6, 113, 3, 'P1', '111', '1', 1000), (113, 6, 113, 3, 'P1', '112', '1', 2000);

-- Q8: a Case at M with a sub-case (actMain1) under its word number
Insert Into actMain (acmYear, acmNo, acmWordNum, acmKidNum, acmWorkUnitNo) Values (113, 8, 'Q8', 'Case', 'D01');
Insert Into actMain1 (acmYear, acmNo, acmNo1, acmKidNum) Values (113, 8, 1, 'Case');

-- O7: an Other case whose source word number is A1
Insert Into actMain (acmYear, acmNo, acmWordNum, acmKidNum, acmWorkUnitNo, acmSourWordNum) Values (113, 7, 'O7', 'Other', 'D01', 'A1');
