INSERT INTO [Exp_Ind] VALUES (1, 'B 共通仮設費');
INSERT INTO [Expenses] VALUES ('0001', 'B 共通仮設費率', 0.055);
