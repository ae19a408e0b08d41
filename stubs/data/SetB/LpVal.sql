INSERT INTO [Val_Ind] VALUES (1, '120000', 'B 土工'), (2, '770000', 'B 施工パッケージ');
INSERT INTO [Val120] VALUES ('1200000001', 'B 掘削', 550), ('1200000002', 'B 盛土', 440);
INSERT INTO [Val190] VALUES ('1900000001', 'B 鉄筋工 市場単価', 1320);
INSERT INTO [SpeExe] VALUES ('1200000001', 'B 掘削 特記'), ('1900000001', 'B 鉄筋工 特記'), ('5000000001', 'B その他 特記');
INSERT INTO [Special_Package] VALUES ('7700000001', 'B 舗装 パッケージ', 3300);
INSERT INTO [Val770] VALUES ('7700000001', 'B 舗装', 3300);
