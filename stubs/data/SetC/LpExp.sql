INSERT INTO [Exp_Ind] VALUES (1, 'C 共通仮設費');
INSERT INTO [Expenses] VALUES ('0001', 'C 共通仮設費率', 0.06);
