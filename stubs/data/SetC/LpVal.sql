INSERT INTO [Val_Ind] VALUES (1, '120000', 'C 土工'), (2, '770000', 'C 施工パッケージ');
INSERT INTO [Val120] VALUES ('1200000001', 'C 掘削', 600), ('1200000002', 'C 盛土', 480);
INSERT INTO [Val190] VALUES ('1900000001', 'C 鉄筋工 市場単価', 1440);
INSERT INTO [SpeExe] VALUES ('1200000001', 'C 掘削 特記'), ('1900000001', 'C 鉄筋工 特記'), ('5000000001', 'C その他 特記');
INSERT INTO [Special_Package] VALUES ('7700000001', 'C 舗装 パッケージ', 3600);
INSERT INTO [Val770] VALUES ('7700000001', 'C 舗装', 3600);
