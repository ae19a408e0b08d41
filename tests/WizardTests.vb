''' <summary>
''' One test for each of the wizard's jobs, run through its forms as its user runs them.
''' </summary>
Public Class WizardTests
    Implements IDisposable

    ''' <summary>
    ''' This is the start of the message for a name already in use. The test checks with StartsWith,
    ''' so the box may add more text after it.
    ''' </summary>
    Private Const UsedNameMessage As String = "その名称はすでに使用されています。"

    Public Sub Dispose() Implements IDisposable.Dispose
        ' CloseWizard disposes the forms and deletes File\, so every test starts with no sets.
        CloseWizard()
    End Sub

    Private Shared Sub MakeSets(ByVal ParamArray sNames() As String)
        For Each sName As String In sNames
            ' A set is just a folder under File\; that is all step 1 needs to list it.
            IO.Directory.CreateDirectory(FileFolder & sName)
        Next
    End Sub

    <Fact>
    Public Sub StartListsTheSetsUnderFile()
        MakeSets("SetA", "SetB")
        StartWizard()

        Dim sNames = Enumerable.Range(0, frmCombine1.gridUsedName.Rows.Count).Select(Function(r) CStr(frmCombine1.gridUsedName(r, 0)))
        ' The grid's order is not part of the rule, so the names are sorted before they are
        ' compared.
        Assert.Equal({"SetA", "SetB"}, sNames.OrderBy(Function(s) s))
    End Sub

    <Fact>
    Public Sub NextRefusesAnEmptyOrUsedNameAndMovesOnWithTheConvertedName()
        MakeSets("SetA", "A＊")
        StartWizard()

        ' "seta" is refused the same as "SetA", so the comparison ignores case. "A*" is refused
        ' because it is converted to A＊ before the check.
        For Each sName As String In {"", "SetA", "seta", "A*"}
            frmCombine1.txtName.Text = sName
            Dim sMessages = Answering({"OK"}, AddressOf frmCombine1.cmdNext.PerformClick)
            Assert.StartsWith(If(sName = "", "歩掛・経費データの名称に文字を入力してください。", UsedNameMessage), Assert.Single(sMessages))
            ' After each refusal, step 2 must stay hidden.
            Assert.False(frmCombine2.Visible)
        Next

        frmCombine1.txtName.Text = "New/1*"
        Assert.Empty(Answering({}, AddressOf frmCombine1.cmdNext.PerformClick))
        ' The accepted name is written back into the text box in its full-width form.
        Assert.Equal("New／1＊", frmCombine1.txtName.Text)
        Assert.True(frmCombine2.Visible)
        Assert.False(frmCombine1.Visible)
    End Sub

    <Fact>
    Public Sub CancelAsksAndYesEndsTheProgram()
        MakeSets("SetA")
        StartWizard()
        Answering({"No"}, AddressOf frmCombine1.cmdCancel.PerformClick)
        Assert.True(frmCombine1.Visible)
        Answering({"Yes"}, AddressOf frmCombine1.cmdCancel.PerformClick)
        ' Answering Yes disposes step 1 instead of merely hiding it.
        Assert.True(frmCombine1.IsDisposed)

        StartWizard()
        frmCombine1.txtName.Text = "New"
        frmCombine1.cmdNext.PerformClick()
        Answering({"No"}, AddressOf frmCombine2.cmdCancel.PerformClick)
        Assert.True(frmCombine2.Visible)
        Answering({"Yes"}, AddressOf frmCombine2.cmdCancel.PerformClick)
        ' Cancelling from step 2 disposes all three forms.
        Assert.True(frmCombine1.IsDisposed AndAlso frmCombine2.IsDisposed AndAlso frmCombine3.IsDisposed)
    End Sub

    <Fact>
    Public Sub BaseSetFillsEverySourceAndPrefRowShowsOnlyWithCriKB()
        For Each bCriKB As Boolean In {False, True}
            ' The wizard is closed at the top of each round so the second round starts from a
            ' fresh File\.
            CloseWizard()
            ' Cri_KB exists in both rounds; in the first, DELETE leaves it empty.
            MakeDatabase(FileFolder & "SetA\LpCri.mdb", "CREATE TABLE [Cri_KB] ([Code] TEXT(10))", _
                    If(bCriKB, "INSERT INTO [Cri_KB] VALUES ('0001000001')", "DELETE FROM [Cri_KB]"))
            StartWizard()
            frmCombine1.txtName.Text = "New"
            frmCombine1.cmdNext.PerformClick()

            Assert.All(SourceCells(), Sub(s) Assert.Equal("SetA", s))
            ' Row 9 shows only when Cri_KB has a row.
            Assert.Equal(bCriKB, frmCombine2.gridData.Rows(9).Visible)
        Next
    End Sub

    <Fact>
    Public Sub EditingKeepsRowsOneAndSixAndTiesThePackageRows()
        MakeSets("SetA", "SetB")
        StartWizard()
        frmCombine1.txtName.Text = "New"
        frmCombine1.cmdNext.PerformClick()
        frmCombine2.cboStandard.SelectedItem = "SetA"

        ' Rows 1 and 6 show no drop-down, so they always keep the base set.
        Assert.False(ChooseSource(1, "SetB"))
        Assert.False(ChooseSource(6, "SetB"))
        Assert.True(ChooseSource(3, "SetB"))
        ' Rows 3 and 8 are tied: a choice made in either one is copied to the other.
        Assert.Equal("SetB", frmCombine2.gridData(8, 2))
        Assert.True(ChooseSource(8, "SetA"))
        Assert.Equal("SetA", frmCombine2.gridData(3, 2))
        Assert.True(ChooseSource(4, "SetB"))
        ' Row 8 set back to SetA also reset row 3, so only row 4 keeps SetB.
        Assert.Equal({"SetA", "SetA", "SetA", "SetB", "SetA", "SetA", "SetA", "SetA", "SetA", "SetA"}, SourceCells())
    End Sub

    <Fact>
    Public Sub BackReturnsToStepOne()
        MakeSets("SetA")
        StartWizard()
        frmCombine1.txtName.Text = "New"
        frmCombine1.cmdNext.PerformClick()
        frmCombine2.cmdBack.PerformClick()

        Assert.True(frmCombine1.Visible)
        Assert.False(frmCombine2.Visible)
        Assert.Equal("New", frmCombine1.txtName.Text)
    End Sub

    <Fact>
    Public Sub CreateMakesTheNewSetFromTheBaseWithRowsOfAnother()
        ' SetA's prices and rates are 1 and SetB's are 2, so each row of the new set shows where
        ' it came from.
        For Each sSet As String In {"SetA", "SetB"}
            MakeDatabase(FileFolder & sSet & "\LpVal.mdb", "CREATE TABLE [Val120] ([Code] TEXT(20), [Price] DOUBLE)", _
                    "INSERT INTO [Val120] VALUES ('1200000001', " & If(sSet = "SetA", 1, 2) & ")")
            MakeDatabase(FileFolder & sSet & "\LpCri.mdb", "CREATE TABLE [Cri_Ind] " & CriIndColumns, "CREATE TABLE [Cri_IndKB] " & CriIndColumns, _
                    "CREATE TABLE [Cri] ([Code] TEXT(10), [Price] DOUBLE)", _
                    "INSERT INTO [Cri] VALUES ('8101000001', " & If(sSet = "SetA", 1, 2) & "), ('0001000001', " & If(sSet = "SetA", 1, 2) & ")")
            MakeDatabase(FileFolder & sSet & "\LpExp.mdb", "CREATE TABLE [Expenses] ([Code] TEXT(10), [Rate] DOUBLE)", _
                    "INSERT INTO [Expenses] VALUES ('0001', " & If(sSet = "SetA", 1, 2) & ")")
        Next
        StartWizard()
        frmCombine1.txtName.Text = "New"
        frmCombine1.cmdNext.PerformClick()
        frmCombine2.cboStandard.SelectedItem = "SetA"
        ChooseSource(4, "SetB")
        ChooseSource(10, "SetB")

        ' The first box is a confirmation answered Yes; the second, answered OK, reports that the
        ' set was made.
        Dim sMessages = Answering({"Yes", "OK"}, AddressOf frmCombine2.cmdNext.PerformClick)

        Assert.Equal("歩掛・経費データを作成しました。", sMessages(1))
        Assert.True(frmCombine1.IsDisposed)
        Dim sNew As String = FileFolder & "New\"
        Assert.Equal({"LpCri.mdb", "LpExp.mdb", "LpVal.mdb"}, IO.Directory.GetFiles(sNew).Select(Function(f) IO.Path.GetFileName(f)).OrderBy(Function(f) f))
        Assert.Equal({"1200000001=1"}, ReadRows(sNew & "LpVal.mdb", "SELECT * FROM Val120"))
        ' With rows 4 and 10 switched to SetB, the 81 Cri row and the Expenses row come from SetB,
        ' while everything else stays from SetA.
        Assert.Equal({"0001000001=1", "8101000001=2"}, ReadRows(sNew & "LpCri.mdb", "SELECT * FROM Cri ORDER BY Code"))
        Assert.Equal({"0001=2"}, ReadRows(sNew & "LpExp.mdb", "SELECT * FROM Expenses"))
    End Sub

End Class
