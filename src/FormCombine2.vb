''' <summary>
''' Second step of a three-form wizard, where the user picks which dataset folder under File\ each
''' data category is taken from. Load builds an 11-row grid whose hidden column 3 holds a
''' genumGridData value per row. It fills the top combo and the grid's column-2 dropdown from the
''' folder names, and hides the prefecture unit price row when the selected dataset's LpCri.mdb has
''' no Cri_KB rows. Choosing in the top combo sets every row's source, while grid edits keep the two
''' package rows matched. Next passes control to frmCombine3 and its CombineData, Back returns to
''' frmCombine1, and moving this form moves both to the same position.
''' </summary>
Public Class FormCombine2

#Region "定数"
#End Region

#Region "変数"
    ''' <summary>
    ''' Pipe-joined folder names with a leading bar, so folders A and B give "|A|B". The leading bar
    ''' is dropped before the list becomes column 2's ComboList.
    ''' </summary>
    Private msComboList As String = ""
#End Region

Private Sub FormCombine2_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    Dim crRange As C1.Win.C1FlexGrid.CellRange
    Dim strDirs() As String
    Dim n As Integer
    Dim strSetName As String
    Dim objErr As System.Exception
    Dim iRow As Integer

    'グリッドの初期化
    With gridData
        ' Row 0 holds the headers and rows 1 to 10 hold data. Code finds rows by the hidden column
        ' 3 value, not by their display text.
        .Rows.Count = 11
        .Cols.Count = 4
        .AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Custom
        .Rows(0).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
        .Cols(0).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
        .Cols(1).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
        .Cols(2).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
        .Cols(3).Width = 0
        .Cols(3).Visible = False
        .Item(0, 0) = "種別"
        .Item(0, 1) = "分類"
        .Item(0, 2) = "取得元"
        .Item(1, 0) = "歩掛データ"
        .Item(1, 1) = "下記以外の基本データ"
        .Item(1, 3) = genumGridData.eValStandard
        .Item(2, 1) = "市場単価"
        .Item(2, 3) = genumGridData.eValSijyo
        .Item(3, 1) = "施工パッケージ"
        .Item(3, 3) = genumGridData.eValPackage
        ' These merges work because AllowMerging is Custom. The kind label in column 0 then spans
        ' its whole group of rows.
        .MergedRanges.Add(.GetCellRange(1, 0, 3, 0))
        ' OwnerDrawCell draws a separator line on rows marked "DrawLine", which are the first row
        ' of each later group.
        .Rows(4).UserData = "DrawLine"
        .Item(4, 0) = "単価データ"
        .Item(4, 1) = "労務"
        .Item(4, 3) = genumGridData.eCriRoumu
        .Item(5, 1) = "資材"
        .Item(5, 3) = genumGridData.eCriSizai
        .Item(6, 1) = "機械"
        .Item(6, 3) = genumGridData.eCriKikai
        .Item(7, 1) = "市場単価"
        .Item(7, 3) = genumGridData.eCriSijyo
        .Item(8, 1) = "施工パッケージ"
        .Item(8, 3) = genumGridData.eCriPackage
        .Item(9, 1) = "県単価"
        .Item(9, 3) = genumGridData.eCriPref
        .MergedRanges.Add(.GetCellRange(4, 0, 9, 0))
        .Rows(10).UserData = "DrawLine"
        .Item(10, 0) = "経費データ"
        .Item(10, 3) = genumGridData.eExp
        .MergedRanges.Add(.GetCellRange(10, 0, 10, 1))

        .Styles.Add("NotEnabledCell", .Styles.Normal)
        .Styles("NotEnabledCell").BackColor = System.Drawing.SystemColors.ButtonFace
        ' Rows 1 and 6 get the grey style in the source column. RowColChange checks this style
        ' name to keep those cells from being edited, so they can only change through the top
        ' combo.
        crRange = .GetCellRange(1, 2)
        crRange.Style = .Styles("NotEnabledCell")
        crRange = .GetCellRange(6, 2)
        crRange.Style = .Styles("NotEnabledCell")

        .AutoSizeCol(0)
        .AutoSizeCol(1)
    End With

    '取得元コンボの初期化
    cboStandard.Items.Clear()
    Try
        ' Each subfolder of File\ is a candidate dataset, named by the text after its last
        ' "\" or "/". If the folder cannot be read, the combo stays empty.
        strDirs = System.IO.Directory.GetDirectories(gsAppPath & "File\")
        For n = 0 To strDirs.GetUpperBound(0)
            If ThatsNull(strDirs(n)).Length() > 0 Then
                If strDirs(n).IndexOf("\") > -1 Then
                    strSetName = GetFileName(strDirs(n))
                    cboStandard.Items.Add(strSetName)
                    msComboList = msComboList & "|" & strSetName
                End If
            End If
        Next n
    Catch objErr
        ' The error is dropped, and the combo and list keep whatever was added before the failure.
        Err.Clear()
    End Try
    ' With no folders the string is empty, so ComboList is left unset.
    If msComboList.Length() > 1 Then
        gridData.Cols(2).ComboList = msComboList.Substring(1, msComboList.Length() - 1)
    End If
    ' Setting SelectedIndex raises SelectedIndexChanged, which writes this name into every data
    ' row. It must run before IsExistCriPref, which reads the selected item.
    If cboStandard.Items.Count() > 0 Then cboStandard.SelectedIndex = 0

    '県単価がなければ行を非表示にする
    If (IsExistCriPref() = False) Then
        ' This runs only at load, so later combo changes never show or hide the row again.
        For iRow = 1 To gridData.Rows.Count - 1
            ' Only the first eCriPref row is hidden.
            If (ThatsNullInt(gridData.Item(iRow, 3)) = genumGridData.eCriPref) Then
                gridData.Rows(iRow).Visible = False
                Exit For
            End If
        Next
    End If
End Sub

Private Sub FormCombine2_Move(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Move
    ' Width and height of 0 are ignored because only X and Y are specified.
    frmCombine1.SetBounds(Me.Left, Me.Top, 0, 0, System.Windows.Forms.BoundsSpecified.X Or System.Windows.Forms.BoundsSpecified.Y)
    frmCombine3.SetBounds(Me.Left, Me.Top, 0, 0, System.Windows.Forms.BoundsSpecified.X Or System.Windows.Forms.BoundsSpecified.Y)
End Sub

Private Sub cmdNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNext.Click
    Dim strMsg As String = "歩掛・経費データ「" & frmCombine1.txtName.Text & "」を作成します。" & vbCrLf & _
        "作成には時間がかかる場合があります。" & vbCrLf & _
        "作成してもよろしいですか？"
    If (MsgBox(strMsg, MsgBoxStyle.YesNo, "確認メッセージ") = MsgBoxResult.No) Then Exit Sub
    ' frmCombine3 is shown before CombineData is called, so it is on screen when the combining
    ' begins.
    frmCombine3.Show()
    Me.Visible = False
    frmCombine3.CombineData()
End Sub

Private Sub cmdBack_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdBack.Click
    frmCombine1.Show()
    Me.Visible = False
End Sub

Private Sub cboStandard_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboStandard.SelectedIndexChanged
    Dim i As Integer
    If cboStandard.Items.Count() > 0 Then
        If cboStandard.SelectedIndex >= 0 Then
            ' Starting at Rows.Fixed skips the header row. Any per-row choice made earlier in the
            ' grid is overwritten.
            For i = gridData.Rows.Fixed To gridData.Rows.Count - 1
                gridData.Item(i, 2) = cboStandard.Items(cboStandard.SelectedIndex)
            Next
        End If
    End If
End Sub

Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
    If ((MsgBox("処理を中止して終了します。よろしいですか？", MsgBoxStyle.YesNo, "確認メッセージ") = MsgBoxResult.Yes)) Then
        Me.Visible = False
        UnloadAllForm()
    End If
End Sub

''' <summary>
''' Column 3 holds each row's category value. When the edited row is eValPackage, its source is
''' copied to the eCriPackage row, and when it is eCriPackage, to the eValPackage row, so the two
''' construction-package rows keep the same source.
''' </summary>
Private Sub gridData_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridData.AfterEdit
    'AfterEdit ｲﾍﾞﾝﾄは、編集を受け付けなかった時も発生する。（コンボリストにないor[ESC]キー押下等）
    Dim intRow As Integer
    ' eFixed means "no partner row". Unless the edited row is a package row it stays eFixed, and
    ' nothing is copied.
    Dim enumFixType As genumGridData = genumGridData.eFixed

    With gridData
        If .Rows.Count() > 0 Then
            If .Row > 0 Then
                ' The check .Row > 0 keeps the header row, which has no numeric column 3, out of
                ' CInt.
                Select Case CInt(.Item(.Row, 3))
                    Case genumGridData.eValPackage
                        enumFixType = genumGridData.eCriPackage
                    Case genumGridData.eCriPackage
                        enumFixType = genumGridData.eValPackage
                End Select

                If (enumFixType <> genumGridData.eFixed) Then
                    For intRow = .Rows.Fixed To .Rows.Count - 1
                        ' Editing row 3 (eValPackage) to "B" sets row 8 (eCriPackage) to "B". When
                        ' an edit was rejected, this copies the unchanged value again.
                        If (CInt(.Item(intRow, 3)) = enumFixType) Then .Item(intRow, 2) = .Item(.Row, 2)
                    Next
                End If
            End If
        End If
    End With
End Sub

Private Sub gridData_OwnerDrawCell(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.OwnerDrawCellEventArgs) Handles gridData.OwnerDrawCell
    With gridData
        If .Rows.Count() > 0 Then
            If e.Row > 0 Then
                'グリッドに引く線
                If (ThatsNull(.Rows(e.Row).UserData) = "DrawLine") Then DrawGridLine(gridData, e, System.Drawing.SystemColors.ControlText, 1, 0, 0, 0) '部分　横線 
            End If
        End If
    End With
End Sub

Private Sub gridData_RowColChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridData.RowColChange
    With gridData
        ' Editing is off by default. It is turned back on only for column 2 below Rows.Fixed, in
        ' cells without the NotEnabledCell style.
        .AllowEditing = False
        If .Rows.Count() > 0 Then
            If .Row > .Rows.Fixed Then
                If .Col = 2 Then
                    .AllowEditing = Not (.GetCellRange(.Row, 2).StyleDisplay.Name = "NotEnabledCell")
                End If
            End If
        End If
    End With
End Sub

Private Function IsExistCriPref() As Boolean
    ' A missing selection (Items(-1)), a failed open or a missing table all leave the result at
    ' its default False, and so does a missing LpCri.mdb. In each case the prefecture row is
    ' hidden.
    On Error Resume Next
    Dim strPath As String
    Dim strFileName As String
    Dim Handle As New ClassHandleDatabase
    Dim strCbo As String

    strCbo = ThatsNull(cboStandard.Items(cboStandard.SelectedIndex))
    strPath = gsAppPath & "File\" & strCbo

    strFileName = AddYenMark(strPath) & "LpCri.mdb"
    If System.IO.File.Exists(strFileName) Then
        Handle.ConnectionPath = strFileName
        Handle.ConnectionOpen()
        ' True only when Cri_KB has at least one non-null Code.
        IsExistCriPref = (Handle.ExecuteScalarInteger("SELECT COUNT(Code) FROM Cri_KB") > 0)
        Handle.ConnectionClose()
        Handle.ConnectionDispose()
    End If

    If Err.Number <> 0 Then Err.Clear()
End Function


End Class
