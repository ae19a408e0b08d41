INSERT INTO [Val_Ind] VALUES (1, '120000', 'A 土工'), (2, '770000', 'A 施工パッケージ');
INSERT INTO [Val120] VALUES ('1200000001', 'A 掘削', 500), ('1200000002', 'A 盛土', 400);
INSERT INTO [Val190] VALUES ('1900000001', 'A 鉄筋工 市場単価', 1200);
INSERT INTO [SpeExe] VALUES ('1200000001', 'A 掘削 特記'), ('1900000001', 'A 鉄筋工 特記'), ('5000000001', 'A その他 特記');
INSERT INTO [Special_Package] VALUES ('7700000001', 'A 舗装 パッケージ', 3000);
INSERT INTO [Val770] VALUES ('7700000001', 'A 舗装', 3000);
