CREATE TABLE [Val_Ind] ([ID] LONG, [Code] TEXT(20), [Name] TEXT(100));
CREATE TABLE [Val120] ([Code] TEXT(20), [Name] TEXT(100), [ValPrice1] DOUBLE);
CREATE TABLE [Val190] ([Code] TEXT(20), [Name] TEXT(100), [ValPrice1] DOUBLE);
CREATE TABLE [SpeExe] ([Special] TEXT(20), [Name] TEXT(100));
CREATE TABLE [Special_Package] ([Code] TEXT(20), [Name] TEXT(100), [Price] DOUBLE);
CREATE TABLE [Val770] ([Code] TEXT(20), [Name] TEXT(100), [ValPrice1] DOUBLE);
