''' <summary>
''' The rules that the Create job rests on: which rows a copy takes, how copied index IDs are rebased
''' and rebuilt, each kind's code ranges, and the file work around them.
''' </summary>
Public Class CopyRulesTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets a fresh folder named by a new GUID under the temp path, so no test sees
    ''' another's databases. msSource and msTarget are appended to it directly as subfolder paths.
    ''' </summary>
    Private ReadOnly msFolder As String = AddYenMark(IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N")))
    Private ReadOnly msSource As String = msFolder & "S\"
    Private ReadOnly msTarget As String = msFolder & "T\"

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The folder exists only if the test wrote something (the name and WHERE tests write
        ' nothing), so the delete is guarded; it is recursive and takes both databases with it.
        If IO.Directory.Exists(msFolder) Then IO.Directory.Delete(msFolder, True)
    End Sub

    ' Opens the source and target LpCri.mdb as the copy routines do and runs the copy between them.
    Private Sub Copy(ByVal copy As Action(Of ClassHandleDatabase, ClassHandleDatabase))
        ' Both connections are opened before the copy runs and stay open through the assertion
        ' after it, so the routine under test gets live handles just as it does in the program.
        Dim clsDbS As New ClassHandleDatabase With {.ConnectionPath = msSource & "LpCri.mdb"}
        Dim clsDbT As New ClassHandleDatabase With {.ConnectionPath = msTarget & "LpCri.mdb"}
        clsDbS.ConnectionOpen()
        clsDbT.ConnectionOpen()
        copy(clsDbS, clsDbT)
        ' Every copy routine must leave no LinkHikitugi table in the target, whatever it does on
        ' the way.
        Assert.False(clsDbT.IsExistTable("LinkHikitugi"))
        clsDbT.ConnectionClose()
        clsDbS.ConnectionClose()
    End Sub

    <Fact>
    Public Sub CopyTableReplacesTheFilteredRowsAndKeepsTheTargetWhenTheSourceHasNone()
        MakeDatabase(msSource & "LpCri.mdb", "CREATE TABLE [Cri] ([Code] TEXT(10), [Price] DOUBLE)", _
                "INSERT INTO [Cri] VALUES ('8101', 2), ('8103', 2), ('0001', 2)")
        MakeDatabase(msTarget & "LpCri.mdb", "CREATE TABLE [Cri] ([Code] TEXT(10), [Price] DOUBLE)", _
                "INSERT INTO [Cri] VALUES ('8101', 1), ('8102', 1), ('8201', 1), ('0001', 1)")

        ' Target rows that match the filter are replaced by the source's matching rows: 8102 goes
        ' because the source lacks it, 8101 takes price 2, 8103 arrives, and 8201 and 0001 are
        ' untouched.
        Copy(Sub(s, t) CopyTable(s, t, "Cri", "MID(Code, 1, 2) = '81'", ""))
        Assert.Equal({"0001=1", "8101=2", "8103=2", "8201=1"}, ReadRows(msTarget & "LpCri.mdb", "SELECT * FROM Cri ORDER BY Code"))

        ' The source has no row starting with 82, so the target's 8201 survives rather than being
        ' deleted with nothing to replace it.
        Copy(Sub(s, t) CopyTable(s, t, "Cri", "MID(Code, 1, 2) = '82'", ""))
        Assert.Equal({"0001=1", "8101=2", "8103=2", "8201=1"}, ReadRows(msTarget & "LpCri.mdb", "SELECT * FROM Cri ORDER BY Code"))
    End Sub

    <Fact>
    Public Sub CopyTableRoundsASingleIntoADoubleColumnToFourDecimals()
        ' The source column is SINGLE and the target's is DOUBLE, so the copy has to convert the
        ' value; 1.23456 should land as 1.2346.
        MakeDatabase(msSource & "LpCri.mdb", "CREATE TABLE [RoumuHosei] ([Code] TEXT(10), [Rate] SINGLE)", "INSERT INTO [RoumuHosei] VALUES ('8101', 1.23456)")
        MakeDatabase(msTarget & "LpCri.mdb", "CREATE TABLE [RoumuHosei] ([Code] TEXT(10), [Rate] DOUBLE)")

        Copy(Sub(s, t) CopyTable(s, t, "RoumuHosei", "", ""))

        Assert.Equal({"8101=1.2346"}, ReadRows(msTarget & "LpCri.mdb", "SELECT * FROM RoumuHosei"))
    End Sub

    <Fact>
    Public Sub CopyTableCriIndRebasesTheCopiedIDsIntoANewBlock()
        ' Only the source IDs 10005 and 10006 match the 81 filter; the source's ID 5 row must not
        ' be copied.
        MakeDatabase(msSource & "LpCri.mdb", "CREATE TABLE [Cri_Ind] " & CriIndColumns, _
                "INSERT INTO [Cri_Ind] ([ID], [StrtCode]) VALUES (10005, '8101000000'), (10006, '8102000000'), (5, '0001000000')")
        MakeDatabase(msTarget & "LpCri.mdb", "CREATE TABLE [Cri_Ind] " & CriIndColumns, _
                "INSERT INTO [Cri_Ind] ([ID], [StrtCode]) VALUES (1, '8100000000'), (10001, '0001000000'), (23456, '0002000000')")

        Copy(Sub(s, t) CopyTableCriInd(s, t, "Cri_Ind", "MID(StrtCode, 1, 2) = '81'"))

        ' The target's 8100000000 row (ID 1) matches the filter and is dropped. The copies then
        ' take 30005 and 30006: their last four digits are kept on a 30000 base, the first
        ' multiple of 10000 above the largest remaining ID, 23456.
        Assert.Equal({"10001=0001000000", "23456=0002000000", "30005=8101000000", "30006=8102000000"}, _
                ReadRows(msTarget & "LpCri.mdb", "SELECT [ID], [StrtCode] FROM Cri_Ind ORDER BY [ID]"))
    End Sub

    <Fact>
    Public Sub FixedCriIndMovesThe96And985RowsBehindAndRebuildsTheIDs()
        ' Cri_IndKB is created but left empty; only Cri_Ind carries rows here.
        MakeDatabase(msTarget & "LpCri.mdb", "CREATE TABLE [Cri_IndKB] " & CriIndColumns, "CREATE TABLE [Cri_Ind] " & CriIndColumns, _
                "INSERT INTO [Cri_Ind] VALUES (10001, '9600000000', '9699999999', '市場単価', NULL, NULL), " & _
                "(10002, '9601000000', '9601999999', NULL, NULL, '鉄筋工'), (20001, '0001000000', '0999999999', '資材', NULL, NULL), " & _
                "(20101, '0001000000', '0001999999', NULL, 'セメント', NULL), (20102, '0001000000', '0001099999', NULL, NULL, '普通'), " & _
                "(30001, '9850000000', '9899999999', 'その他', NULL, NULL), (35000, '8100000000', '8199999999', '労務', NULL, NULL)")

        Using frmStep3 As New FormCombine3
            ' FixedCriInd is private, so it is reached by reflection and given the target folder.
            GetType(FormCombine3).GetMethod("FixedCriInd", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frmStep3, {msTarget})
        End Using

        ' The 0001 group moves to the front with IDs 1, 101 and 102, and the 81 row becomes 10001.
        ' The two 96 rows follow as 20001 and 20002, and the 985 row comes last as 30001.
        Assert.Equal({"1=0001000000", "101=0001000000", "102=0001000000", "10001=8100000000", "20001=9600000000", "20002=9601000000", "30001=9850000000"}, _
                ReadRows(msTarget & "LpCri.mdb", "SELECT [ID], [StrtCode] FROM Cri_Ind ORDER BY [ID]"))
    End Sub

    <Theory>
    <InlineData("CopyCriRoumu", "8100,8199")>
    <InlineData("CopyCriSizai", "0001,8099,8500,8700,8900,9599")>
    <InlineData("CopyCriKikai", "8200,8499,8600,8800,8899")>
    <InlineData("CopyCriSijyo", "9600")>
    Public Sub EachUnitPriceKindTakesItsOwnCodesAndNoOthers(ByVal sCopy As String, ByVal sCodes As String)
        ' Both databases hold the same 16 codes, at price 2 in the source and 1 in the target, so
        ' a price of 2 after the copy marks a row that came from the source. 0000 and 9700 belong
        ' to no kind.
        Dim sAll() As String = {"0000", "0001", "8099", "8100", "8199", "8200", "8499", "8500", "8600", "8700", "8800", "8899", "8900", "9599", "9600", "9700"}
        For Each sFolder As String In {msSource, msTarget}
            MakeDatabase(sFolder & "LpCri.mdb", "CREATE TABLE [Cri] ([Code] TEXT(10), [Price] DOUBLE)", _
                    "INSERT INTO [Cri] VALUES " & String.Join(", ", sAll.Select(Function(c) "('" & c & "000001', " & If(sFolder = msSource, 2, 1) & ")")))
        Next

        Using frmStep3 As New FormCombine3
            ' The copy methods take the target folder first and the source second.
            GetType(FormCombine3).GetMethod(sCopy, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frmStep3, {msTarget, msSource})
        End Using

        Assert.Equal(sCodes.Split(","c).Select(Function(c) c & "000001=2"), _
                ReadRows(msTarget & "LpCri.mdb", "SELECT * FROM Cri WHERE Price = 2 ORDER BY Code"))
        ' The row count stays at 16, so the copied rows replace the target's rows instead of being
        ' added beside them.
        Assert.Equal(sAll.Length, ReadRows(msTarget & "LpCri.mdb", "SELECT * FROM Cri").Length)
    End Sub

    <Fact>
    Public Sub GetZenkakuFileNameTurnsEveryUnsafeCharacterFullWidth()
        ' Each of / \ : * ? < > | ! % # ' becomes its full-width form, the double quote becomes a
        ' blank, and letters pass through unchanged.
        Assert.Equal("a／／b￥c：＊？ ＜＞｜！％＃’", GetZenkakuFileName("a//b\c:*?""<>|!%#'"))
    End Sub

    <Theory>
    <InlineData("WHERE Code='A' AND Sub='B'", "Code,Sub", "WHERE L.Code='A' AND L.Sub='B'")>
    <InlineData("WHERE T.Code='A' OR Code='B'", "Code", "WHERE T.Code='A' OR L.Code='B'")>
    Public Sub MS_WhereNormalizeQualifiesEachBareKeyOnce(ByVal sWhere As String, ByVal sKey As String, ByVal sExpected As String)
        ' Each column named in the comma-separated key list gets the alias prefix "L." when it
        ' stands bare. A name that is already qualified, as T.Code is, is left as it is.
        Assert.Equal(sExpected, MS_WhereNormalize(sWhere, "L", sKey))
    End Sub

    <Fact>
    Public Sub GetFoldersListsTheSubfolderNamesFromIndexOne()
        IO.Directory.CreateDirectory(msSource & "sub")
        IO.File.WriteAllText(msSource & "LpVal.mdb", "v")
        Dim sFolders() As String = Nothing

        ' sFolders is filled through its argument. Only subfolders are listed, and the first name
        ' goes at index 1.
        GetFolders(msSource, sFolders)

        ' Slot 0 stays Nothing, and the file LpVal.mdb is not listed.
        Assert.Equal({Nothing, "sub"}, sFolders)
    End Sub

    <Fact>
    Public Sub MultiFileCopyReplacesTheTargetsFilesWithTheTreeAndMultiRemoveDirEmptiesItKeepingFolders()
        IO.Directory.CreateDirectory(msSource & "sub")
        IO.File.WriteAllText(msSource & "LpVal.mdb", "v")
        IO.File.WriteAllText(msSource & "sub\LpCri.mdb", "c")

        Using frmStep3 As New FormCombine3
            ' The form's MultiFileCopy and the module's four-argument MultiFileCopy are both held
            ' to the same rules. Each run starts from a target that holds a stale old.mdb.
            For Each copy As Action In {Sub() frmStep3.MultiFileCopy(msSource & "*.*", msTarget, True), Sub() MultiFileCopy(msSource & "*.*", msTarget, True, False)}
                IO.Directory.CreateDirectory(msTarget)
                IO.File.WriteAllText(msTarget & "old.mdb", "o")
                ' No buttons are given, so any message box would be closed and recorded; an empty
                ' list means the copy showed none.
                Assert.Empty(Answering({}, copy))
                ' old.mdb is gone after the copy, so the target is replaced rather than merged,
                ' and the subfolder's file is copied too.
                Assert.False(IO.File.Exists(msTarget & "old.mdb"))
                Assert.Equal("v", IO.File.ReadAllText(msTarget & "LpVal.mdb"))
                Assert.Equal("c", IO.File.ReadAllText(msTarget & "sub\LpCri.mdb"))
            Next

            ' MultiRemoveDir must show no message box.
            Assert.Empty(Answering({}, Sub() frmStep3.MultiRemoveDir(msTarget)))
            Assert.Empty(IO.Directory.GetFiles(msTarget, "*", IO.SearchOption.AllDirectories))
            ' MultiRemoveDir deletes every file in the tree but leaves the directories in place.
            Assert.True(IO.Directory.Exists(msTarget & "sub"))
        End Using
    End Sub

End Class
