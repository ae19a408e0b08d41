''' <summary>
''' Collects a name for new data and rejects any name already used as a folder under the
''' application's File folder. Loading sets the shared gsAppPath and fills gridUsedName with those
''' folder names, and the Next button checks the typed name against that grid before showing
''' frmCombine2 and hiding this form. Moving this form moves frmCombine2 and frmCombine3 to the same
''' position.
''' </summary>
Public Class FormCombine1

    Private Sub frmCombine1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' アプリケーションのパスを取得
        gsAppPath = AddYenMark(My.Application.Info.DirectoryPath)

        ' 使用されている名称を取得
        gridUsedName.Rows.Count = 0
        Try
            Dim vsDir() As String
            Dim iCnt As Integer

            ' If the File folder is missing, GetDirectories throws, and the catch leaves the grid
            ' empty, so every name passes the duplicate check.
            vsDir = System.IO.Directory.GetDirectories(gsAppPath & "File\")
            For iCnt = 0 To vsDir.GetUpperBound(0)
                If ThatsNull(vsDir(iCnt)).Length > 0 AndAlso vsDir(iCnt).IndexOf("\") > -1 Then
                    gridUsedName.AddItem(GetFileName(vsDir(iCnt)))
                End If
            Next
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub
    Private Sub FormCombine1_Move(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Move
        ' With BoundsSpecified.Location, the zero width and height are ignored, so only the
        ' position changes.
        Call frmCombine2.SetBounds(Me.Left, Me.Top, 0, 0, System.Windows.Forms.BoundsSpecified.Location)
        Call frmCombine3.SetBounds(Me.Left, Me.Top, 0, 0, System.Windows.Forms.BoundsSpecified.Location)
    End Sub
    Private Sub cmdNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNext.Click
        If ThatsNull(txtName.Text).Length = 0 Then
            MsgBox("歩掛・経費データの名称に文字を入力してください。", MsgBoxStyle.OkOnly, "確認メッセージ")
            Exit Sub
        End If
        ' The name is converted first, so the check compares the name that the folder will have, and
        ' case is ignored there as it is in folder names.
        txtName.Text = GetZenkakuFileName(ThatsNull(txtName.Text))
        For iCnt As Integer = 0 To gridUsedName.Rows.Count - 1
            If String.Equals(txtName.Text, ThatsNull(gridUsedName.Item(iCnt, 0)), StringComparison.OrdinalIgnoreCase) Then
                MsgBox("その名称はすでに使用されています。" & vbNewLine & "歩掛・経費データの名称を変更してください。", MsgBoxStyle.OkOnly, "確認メッセージ")
                Exit Sub
            End If
        Next

        frmCombine2.Show()
        ' Hiding rather than closing keeps this form and its txtName value loaded.
        Visible = False
    End Sub
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        If MsgBox("処理を中止して終了します。よろしいですか？", MsgBoxStyle.YesNo, "確認メッセージ") = MsgBoxResult.Yes Then
            Visible = False
            UnloadAllForm()
        End If
    End Sub
End Class
