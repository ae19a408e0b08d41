CREATE TABLE [Exp_Ind] ([ID] LONG, [Name] TEXT(50));
CREATE TABLE [Expenses] ([Code] TEXT(10), [Name] TEXT(50), [Rate] DOUBLE);
