' The forms share mdlMain's globals, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives the wizard as its user does, on data sets that the tests make.
''' </summary>
Friend Module Wizard

    ' The program reads its sets from File\ beside itself; under the test runner that is the
    ' runner's own temporary copy of the program.
    Friend ReadOnly FileFolder As String = AddYenMark(IO.Path.GetDirectoryName(GetType(FormCombine1).Assembly.Location)) & "File\"

    ' The columns of Cri_Ind and Cri_IndKB.
    Friend Const CriIndColumns As String = "([ID] LONG, [StrtCode] TEXT(10), [EndCode] TEXT(10), [BigIndex] TEXT(50), [MdlIndex] TEXT(50), [SmlIndex] TEXT(50))"

    ' Makes a database for the engine (for its stand-in an empty file is an empty database) and runs
    ' the SQL in it.
    Friend Sub MakeDatabase(ByVal sPath As String, ByVal ParamArray sSqls() As String)
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(sPath))
        IO.File.WriteAllBytes(sPath, New Byte() {})
        Dim clsDb As New ClassHandleDatabase With {.ConnectionPath = sPath}
        clsDb.ConnectionOpen()
        For Each sSql As String In sSqls
            clsDb.Execute(sSql)
        Next
        clsDb.ConnectionClose()
    End Sub

    ' "Code=Price" for each row of the query, in order.
    Friend Function ReadRows(ByVal sPath As String, ByVal sSql As String) As String()
        Dim clsDb As New ClassHandleDatabase With {.ConnectionPath = sPath}
        clsDb.ConnectionOpen()
        Try
            Return clsDb.DataTable(sSql).Rows.Cast(Of DataRow)().Select(Function(r) CStr(r(0)) & "=" & CStr(r(1))).ToArray()
        Finally
            clsDb.ConnectionClose()
        End Try
    End Function

    ' Creates the three steps as the program's start does and shows step 1.
    Friend Sub StartWizard()
        frmCombine1 = New FormCombine1
        frmCombine2 = New FormCombine2
        frmCombine3 = New FormCombine3
        frmCombine1.Show()
    End Sub

    Friend Sub CloseWizard()
        For Each objForm As Form In {frmCombine1, frmCombine2, frmCombine3}
            If objForm IsNot Nothing Then objForm.Dispose()
        Next
        If IO.Directory.Exists(FileFolder) Then IO.Directory.Delete(FileFolder, True)
    End Sub

    ''' <summary>
    ''' Runs the action, answering the message boxes that it shows with the buttons given, in turn
    ''' ("Yes", "No", "OK"), and returns their texts. A box past the last answer is closed.
    ''' </summary>
    Friend Function Answering(ByVal sButtons() As String, ByVal action As Action) As List(Of String)
        Dim sTexts As New List(Of String)
        Dim objTextField As FieldInfo = GetType(MessageBox).GetNestedType("MessageBoxForm", BindingFlags.NonPublic) _
                .GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        Using objTimer As New Timer With {.Interval = 50}
            AddHandler objTimer.Tick, _
                Sub()
                    For Each objForm As Form In Application.OpenForms.Cast(Of Form)().ToList()
                        If objForm.Visible AndAlso objForm.GetType() Is objTextField.DeclaringType AndAlso objForm.Tag Is Nothing Then
                            objForm.Tag = "answered"
                            sTexts.Add(objTextField.GetValue(objForm))
                            If sTexts.Count > sButtons.Length Then
                                objForm.Close()
                            Else
                                objForm.Controls.OfType(Of Button)().First(Function(b) b.Text = sButtons(sTexts.Count - 1)).PerformClick()
                            End If
                        End If
                    Next
                End Sub
            objTimer.Start()
            action()
        End Using
        Return sTexts
    End Function

    ' Makes the row's source cell current and, when its drop-down shows, chooses sSet there.
    Friend Function ChooseSource(ByVal iRow As Integer, ByVal sSet As String) As Boolean
        With frmCombine2.gridData
            .Row = iRow
            .Col = 2
            Dim objEditor As ComboBox = .Controls.OfType(Of ComboBox)().Single()
            If Not objEditor.Visible Then Return False
            objEditor.SelectedItem = sSet
            Return True
        End With
    End Function

    Friend Function SourceCells() As String()
        Return Enumerable.Range(1, 10).Select(Function(r) CStr(frmCombine2.gridData(r, 2))).ToArray()
    End Function

End Module
