<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormCombine1
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormCombine1))
        Me.cmdBack = New System.Windows.Forms.Button
        Me.cmdNext = New System.Windows.Forms.Button
        Me.txtName = New System.Windows.Forms.TextBox
        Me.lblExplain3 = New System.Windows.Forms.Label
        Me.lblLine = New System.Windows.Forms.Label
        Me.lblExplain1 = New System.Windows.Forms.Label
        Me.lblExplain2 = New System.Windows.Forms.Label
        Me.lblUsedName = New System.Windows.Forms.Label
        Me.gridUsedName = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.lblName = New System.Windows.Forms.Label
        Me.cmdCancel = New System.Windows.Forms.Button
        CType(Me.gridUsedName, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdBack
        '
        Me.cmdBack.Enabled = False
        Me.cmdBack.Location = New System.Drawing.Point(12, 292)
        Me.cmdBack.Name = "cmdBack"
        Me.cmdBack.Size = New System.Drawing.Size(75, 30)
        Me.cmdBack.TabIndex = 3
        Me.cmdBack.Text = "戻る"
        Me.cmdBack.UseVisualStyleBackColor = True
        '
        'cmdNext
        '
        Me.cmdNext.Location = New System.Drawing.Point(93, 292)
        Me.cmdNext.Name = "cmdNext"
        Me.cmdNext.Size = New System.Drawing.Size(75, 30)
        Me.cmdNext.TabIndex = 2
        Me.cmdNext.Text = "次へ"
        Me.cmdNext.UseVisualStyleBackColor = True
        '
        'txtName
        '
        Me.txtName.ImeMode = System.Windows.Forms.ImeMode.[On]
        Me.txtName.Location = New System.Drawing.Point(152, 94)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(245, 19)
        Me.txtName.TabIndex = 4
        '
        'lblExplain3
        '
        Me.lblExplain3.AutoSize = True
        Me.lblExplain3.Location = New System.Drawing.Point(13, 73)
        Me.lblExplain3.Name = "lblExplain3"
        Me.lblExplain3.Size = New System.Drawing.Size(347, 12)
        Me.lblExplain3.TabIndex = 5
        Me.lblExplain3.Text = "組み合わせて新しく作成する歩掛・経費データの名称を入力してください。"
        '
        'lblLine
        '
        Me.lblLine.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblLine.Location = New System.Drawing.Point(11, 280)
        Me.lblLine.Name = "lblLine"
        Me.lblLine.Size = New System.Drawing.Size(570, 1)
        Me.lblLine.TabIndex = 19
        '
        'lblExplain1
        '
        Me.lblExplain1.AutoSize = True
        Me.lblExplain1.Location = New System.Drawing.Point(12, 20)
        Me.lblExplain1.Name = "lblExplain1"
        Me.lblExplain1.Size = New System.Drawing.Size(374, 12)
        Me.lblExplain1.TabIndex = 20
        Me.lblExplain1.Text = "更新日の違う歩掛・経費データを組み合わせて目的に合うデータを作成します。"
        '
        'lblExplain2
        '
        Me.lblExplain2.AutoSize = True
        Me.lblExplain2.Location = New System.Drawing.Point(13, 41)
        Me.lblExplain2.Name = "lblExplain2"
        Me.lblExplain2.Size = New System.Drawing.Size(425, 12)
        Me.lblExplain2.TabIndex = 21
        Me.lblExplain2.Text = "例えば、古い施工パッケージのデータを利用している発注者に対応する場合に使用します。"
        '
        'lblUsedName
        '
        Me.lblUsedName.AutoSize = True
        Me.lblUsedName.Location = New System.Drawing.Point(152, 125)
        Me.lblUsedName.Name = "lblUsedName"
        Me.lblUsedName.Size = New System.Drawing.Size(429, 12)
        Me.lblUsedName.TabIndex = 22
        Me.lblUsedName.Text = "下の名称はすでに使用されていますので、それ以外の分かりやすい名称を入力してください。"
        '
        'gridUsedName
        '
        Me.gridUsedName.BackColor = System.Drawing.SystemColors.Control
        Me.gridUsedName.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle
        Me.gridUsedName.ColumnInfo = "1,0,0,0,0,90,Columns:"
        Me.gridUsedName.Enabled = False
        Me.gridUsedName.ExtendLastCol = True
        Me.gridUsedName.HighLight = C1.Win.C1FlexGrid.HighLightEnum.Never
        Me.gridUsedName.Location = New System.Drawing.Point(154, 140)
        Me.gridUsedName.Name = "gridUsedName"
        Me.gridUsedName.Rows.Count = 0
        Me.gridUsedName.Rows.DefaultSize = 18
        Me.gridUsedName.Rows.Fixed = 0
        Me.gridUsedName.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.ListBox
        Me.gridUsedName.Size = New System.Drawing.Size(245, 128)
        Me.gridUsedName.StyleInfo = resources.GetString("gridUsedName.StyleInfo")
        Me.gridUsedName.TabIndex = 23
        '
        'lblName
        '
        Me.lblName.AutoSize = True
        Me.lblName.Location = New System.Drawing.Point(19, 97)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(127, 12)
        Me.lblName.TabIndex = 24
        Me.lblName.Text = "歩掛・経費データの名称："
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(506, 292)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 30)
        Me.cmdCancel.TabIndex = 25
        Me.cmdCancel.Text = "中止"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'FormCombine1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(592, 334)
        Me.ControlBox = False
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.lblName)
        Me.Controls.Add(Me.gridUsedName)
        Me.Controls.Add(Me.lblUsedName)
        Me.Controls.Add(Me.lblExplain2)
        Me.Controls.Add(Me.lblExplain1)
        Me.Controls.Add(Me.lblLine)
        Me.Controls.Add(Me.lblExplain3)
        Me.Controls.Add(Me.txtName)
        Me.Controls.Add(Me.cmdBack)
        Me.Controls.Add(Me.cmdNext)
        Me.Name = "FormCombine1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "歩掛・経費データを組み合わせる"
        CType(Me.gridUsedName, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdBack As System.Windows.Forms.Button
    Friend WithEvents cmdNext As System.Windows.Forms.Button
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents lblExplain3 As System.Windows.Forms.Label
    Friend WithEvents lblLine As System.Windows.Forms.Label
    Friend WithEvents lblExplain1 As System.Windows.Forms.Label
    Friend WithEvents lblExplain2 As System.Windows.Forms.Label
    Friend WithEvents lblUsedName As System.Windows.Forms.Label
    Friend WithEvents gridUsedName As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
End Class
