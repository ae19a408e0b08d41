''' <summary>
''' Builds a combined data set on disk from several standard folders. It empties a target folder
''' named by frmCombine1.txtName, copies the folder of the standard chosen in
''' frmCombine2.cboStandard into it whole, then merges selected tables into it from each other
''' folder listed in frmCombine2.gridData. CombineData drives the run and sends each grid row to one
''' Copy routine according to the row's kind column; each Copy routine opens one source and one
''' target database through ClassHandleDatabase and passes tables to CopyTable or CopyTableCriInd
''' with optional code filters. When price rows were merged, FixedCriInd renumbers the IDs in
''' Cri_Ind and Cri_IndKB, and then the three database files are compacted. MultiFileCopy,
''' MultiRemoveDir and GetFileName do the folder work, and SetLabelText reports progress on lbl1
''' while letting the window keep processing messages.
''' </summary>
Public Class FormCombine3

    ''' <summary>
    ''' Nothing runs on load; CombineData is Friend and no handler in this form calls it.
    ''' </summary>
    Private Sub frmCombine3_Load( _
                ByVal sender As Object, _
                ByVal e As System.EventArgs) _
            Handles Me.Load

    End Sub

    ''' <summary>
    ''' Moving this form moves frmCombine1 and frmCombine2 to the same top-left corner, so each of
    ''' the three forms appears in the same place when it is shown.
    ''' </summary>
    Private Sub FormCombine3_Move( _
                ByVal sender As Object, _
                ByVal e As System.EventArgs) _
            Handles Me.Move

        ' Only BoundsSpecified.X and Y are set, so the zero width and height arguments are ignored
        ' and the other forms keep their size.
        frmCombine1.SetBounds(Me.Left, Me.Top, 0, 0, _
                BoundsSpecified.X Or BoundsSpecified.Y)
        frmCombine2.SetBounds(Me.Left, Me.Top, 0, 0, _
                BoundsSpecified.X Or BoundsSpecified.Y)

    End Sub

    ''' <summary>
    ''' Back shows frmCombine2 before hiding this form, so one of the two windows is always visible
    ''' during the switch.
    ''' </summary>
    Private Sub cmdBack_Click( _
                ByVal sender As Object, _
                ByVal e As System.EventArgs) _
            Handles cmdBack.Click

        frmCombine2.Show()
        Me.Visible = False

    End Sub

    ''' <summary>
    ''' Runs the whole combine: empty the target folder, copy the base standard folder into it,
    ''' merge each grid row's tables, renumber the price indexes if needed, compact, then close all
    ''' forms. It has no error handler of its own, so cboStandard must have a selected item; with
    ''' SelectedIndex at -1, Items(-1) throws before any copy starts. The Copy routines and the
    ''' folder helpers handle their own errors, so a failing row does not stop later rows.
    ''' </summary>
    Friend Sub CombineData()
        '***** コピー後の処理 *****
        Dim bCri As Boolean
        ' Output folder gsAppPath & "File\" & the name typed in frmCombine1, passed through
        ' AddYenMark; the Copy routines append database file names such as "LpVal.mdb" directly to
        ' it.
        Dim sTargetPath As String
        Dim sGaiStandardCode As String      '外部基準データコード
        Dim sGaiPath As String              '外部基準データパス
        ' Loop index over the grid rows of frmCombine2.gridData.
        Dim lRow As Integer                 '作業用 for

        '***** フォルダのセット *****
        sTargetPath = AddYenMark(gsAppPath & "File\" & _
                ThatsNull(frmCombine1.txtName.Text))

        ' Clearing an existing folder of the same name first keeps files from an earlier run out
        ' of the new set; MultiRemoveDir deletes the files at every level but leaves the folders,
        ' which MultiFileCopy then reuses.
        If System.IO.Directory.Exists(sTargetPath) Then
            Call MultiRemoveDir(sTargetPath)
        End If

        '***** 歩掛データベースのコピー *****
        sGaiStandardCode = ThatsNull(frmCombine2.cboStandard.Items( _
                frmCombine2.cboStandard.SelectedIndex))

        ' The base standard's folder is copied with its subfolders (bSubDir True) and the pattern
        ' *.*, so the target starts as a full copy; the Copy routines below only merge into the
        ' databases this copy put there, and do nothing for a database file the copy did not
        ' produce.
        sGaiPath = AddYenMark(gsAppPath & "File\" & sGaiStandardCode)
        Call MultiFileCopy(sGaiPath & "*.*", sTargetPath, True)

        ' Rows are processed top to bottom, so when several rows have the same kind their tables
        ' are merged into the target in grid order.
        With frmCombine2.gridData
            ' Starting at Rows.Fixed skips the grid's fixed header rows.
            For lRow = .Rows.Fixed To .Rows.Count - 1
                ' The base set chosen in cboStandard was already copied whole, so grid rows for
                ' that same code are skipped. Column 2 holds the standard code, which is also the
                ' folder name under File\. Column 3 holds the row's genumGridData kind, which
                ' selects the copy routine below.
                If ThatsNull(.Item(lRow, 2)) <> sGaiStandardCode Then
                    sGaiPath = AddYenMark(gsAppPath & "File\" & _
                            ThatsNull(.Item(lRow, 2)))

                    ' CInt on column 3 throws for a non-numeric cell; a number matching none of
                    ' the Case values is passed over without a copy.
                    Select Case CInt(.Item(lRow, 3))
                        Case genumGridData.eValStandard ' 外部データベース
                            Call CopyValStandard(sTargetPath, sGaiPath)

                        Case genumGridData.eValPackage '施工パッケージ型'
                            Call CopyValPackage(sTargetPath, sGaiPath)

                        Case genumGridData.eValSijyo ' 市場単価型データベース
                            Call CopyValSijyo(sTargetPath, sGaiPath)

                        Case genumGridData.eCriRoumu ' 単価 - 労務単価データベース
                            Call CopyCriRoumu(sTargetPath, sGaiPath)
                            bCri = True

                        Case genumGridData.eCriSizai ' 単価 - 資材単価データベース
                            Call CopyCriSizai(sTargetPath, sGaiPath)
                            bCri = True

                        Case genumGridData.eCriKikai ' 単価 - 機械損料データベース
                            Call CopyCriKikai(sTargetPath, sGaiPath)
                            bCri = True

                        Case genumGridData.eCriSijyo ' 単価 - 市場単価データベース
                            Call CopyCriSijyo(sTargetPath, sGaiPath)
                            bCri = True

                        Case genumGridData.eCriPackage ' 単価 - 施工パッケージ
                            Call CopyCriPackage(sTargetPath, sGaiPath)

                        Case genumGridData.eCriPref ' 単価 - 県単価データベース
                            Call CopyCriPref(sTargetPath, sGaiPath)

                        Case genumGridData.eExp ' 経費データベース
                            Call CopyExp(sTargetPath, sGaiPath)
                    End Select
                End If
            Next lRow
        End With

        ' bCri is set only for eCriRoumu to eCriSijyo, the sources that copy into Cri_Ind or
        ' Cri_IndKB. Package (eCriPackage) and prefecture (eCriPref) prices do not trigger
        ' renumbering.
        If bCri = True Then     ' 単価データがコンバインされた場合'
            ' Runs once after every row has been merged, because the renumbering depends on the
            ' complete set of rows in Cri_Ind and Cri_IndKB.
            Call FixedCriInd(sTargetPath)
        End If

        '---  ファイル内のデータの再配列
        Call SetLabelText("データベース最適化中　代価データ")
        ' The three database files are compacted one at a time after all merging and renumbering,
        ' each preceded by a label update so the user sees which file is being processed.
        gclsHandleDao.CompactDB(sTargetPath, "LpVal.mdb", "CompactDataBase.tmp", "")
        Call SetLabelText("データベース最適化中　単価データ")
        gclsHandleDao.CompactDB(sTargetPath, "LpCri.mdb", "CompactDataBase.tmp", "")
        Call SetLabelText("データベース最適化中　経費データ")
        gclsHandleDao.CompactDB(sTargetPath, "LpExp.mdb", "CompactDataBase.tmp", "")

        ' The message box is modal, so UnloadAllForm runs only after the user closes it.
        MsgBox("歩掛・経費データを作成しました。", vbOKOnly, "確認メッセージ")
        Call UnloadAllForm()

    End Sub

    ''' <summary>
    ''' Copies files matching a pattern from one folder into another, and with bSubDir True does the
    ''' same for every subfolder by recursion. sMotoFileFullName is a folder path followed by a
    ''' pattern: for "C:\App\File\STD\*.*" GetDirectoryName gives the folder and GetFileName gives
    ''' "*.*". sSakiFileFullDir has file and folder names appended to it directly, so it has to end
    ''' with a separator, as the AddYenMark result from CombineData does. All files already in each
    ''' target folder are deleted before that folder is filled.
    ''' </summary>
    Friend Sub MultiFileCopy( _
                ByVal sMotoFileFullName As String, _
                ByVal sSakiFileFullDir As String, _
                ByVal bSubDir As Boolean)

        ' A failing statement is skipped and the next one runs, so one locked or missing file does
        ' not stop the rest of the copy; the Err check at the end shows only the most recent
        ' error.
        On Error Resume Next

        Dim i As Integer, n As Integer
        Dim j As Integer
        Dim ds() As String
        Dim sSourceDir As String
        Dim sSourceNm As String

        Dim sSubMoto() As String
        Dim sSubSaki() As String
        Dim sDirName As String

        ' Creating the target here lets the recursive calls pass target subfolders that do not
        ' exist yet.
        If Not System.IO.Directory.Exists(sSakiFileFullDir) Then
            System.IO.Directory.CreateDirectory(sSakiFileFullDir)
        End If

        ' AddYenMark is applied to the source folder so file names from the listing can be
        ' appended to it.
        sSourceDir = AddYenMark( _
                System.IO.Path.GetDirectoryName(sMotoFileFullName))
        sSourceNm = GetFileName(sMotoFileFullName)

        ReDim sSubMoto(0)
        ReDim sSubSaki(0)
        n = 0
        ' //////////////////////コピー予定地のファイル全削除
        Dim sFileName As String
        ' Every file in the target folder is deleted, whatever the pattern, before copying;
        ' subfolders are left and their files are handled when the recursion reaches them.
        ds = System.IO.Directory.GetFiles(sSakiFileFullDir)
        For j = 0 To ds.GetUpperBound(0)
            If ds(j) = "." Or ds(j) = ".." Then
            Else
                If Not System.IO.Directory.Exists(ds(j)) Then
                    System.IO.File.Delete(ds(j))
                End If
            End If
        Next
        ReDim ds(0)

        'ファイル
        ds = System.IO.Directory.GetFiles( _
                sSourceDir, sSourceNm)

        ' Each matching source file is copied with overwrite on; the Directory.Exists test skips a
        ' name only when the target already has a folder with that name.
        For j = 0 To ds.GetUpperBound(0)

            sFileName = GetFileName(ds(j))
            If Not System.IO.Directory.Exists(sSakiFileFullDir & sFileName) Then
                ' The label shows each file name, so SetLabelText sees changed text and processes
                ' messages on every file.
                SetLabelText("ファイルコピー中　" & sFileName)
                System.IO.File.Copy( _
                        sSourceDir & sFileName, _
                        sSakiFileFullDir & sFileName, True)
            End If
        Next
        ReDim ds(0)

        ' Subfolders are first collected into sSubMoto and sSubSaki and copied afterwards, each
        ' with the same pattern as this level.
        If bSubDir = True Then
            'ディレクトリ
            ds = System.IO.Directory.GetDirectories( _
                    sSourceDir)
            For j = 0 To ds.GetUpperBound(0)
                sDirName = GetFileName(ds(j))
                If Not System.IO.Directory.Exists( _
                        sSakiFileFullDir & ds(j)) Then
                    ' Source for the recursive call is the subfolder plus the same pattern; the
                    ' target is the matching subfolder under the target, which the recursive call
                    ' creates if missing.
                    sSubMoto(n) = sSourceDir & AddYenMark(sDirName) & sSourceNm
                    sSubSaki(n) = sSakiFileFullDir & AddYenMark(sDirName)
                    ' Both arrays stay one slot ahead of n, so after k folders they hold k entries
                    ' plus an empty last slot. Two subfolders give UBound 2 and recursive calls
                    ' for indexes 0 and 1; no subfolders give UBound 0 and no call.
                    ReDim Preserve sSubMoto(n + 1)
                    ReDim Preserve sSubSaki(n + 1)
                    n = n + 1
                End If
            Next
            ReDim ds(0)

            For i = 0 To UBound(sSubMoto) - 1

                Call MultiFileCopy(sSubMoto(i), sSubSaki(i), bSubDir)

            Next
        End If

        ReDim sSubMoto(0)
        ReDim sSubSaki(0)

        ' One message box per call level reports the error still recorded, and Err.Clear keeps it
        ' from being reported again by the caller.
        If Err.Number <> 0 Then
            MsgBox(Err.Description, , "エラーメッセージ")
            Err.Clear()
        End If

    End Sub

    ''' <summary>
    ''' Deletes every file in the given folder and in all folders below it, but no folder itself;
    ''' the tree of empty folders remains. The files of a folder are deleted before its subfolders
    ''' are visited. A folder that does not exist ends the call at once.
    ''' </summary>
    Friend Sub MultiRemoveDir(ByVal sSakiFileFullDir As String)

        ' Errors such as a locked file are skipped so the remaining files are still deleted; the
        ' last one is shown at the end.
        On Error Resume Next

        Dim i As Integer, n As Integer
        Dim ds() As String
        Dim sDir() As String

        If Not System.IO.Directory.Exists(sSakiFileFullDir) Then _
                Exit Sub

        ReDim sDir(0)
        n = 0

        ' ////////////////////// コピー予定地の存在するすべてのディレクトリを精査し、ディレクトリがすでに存在する場合にはコピー予定地から除外する。
        'ディレクトリ
        ds = System.IO.Directory.GetDirectories( _
                sSakiFileFullDir)
        For i = 0 To ds.GetUpperBound(0)

            If System.IO.Directory.Exists(ds(i)) Then
                ' Subfolder paths get AddYenMark like the top folder, so each recursive call
                ' receives the same form of path.
                sDir(n) = AddYenMark(ds(i))
                ReDim Preserve sDir(n + 1)
                n = n + 1
            End If

        Next
        ReDim ds(0)

        ' //////////////////////コピー予定地のファイル全削除
        ds = System.IO.Directory.GetFiles( _
                sSakiFileFullDir)
        ' All files of this level are removed before recursing; the subfolder list was taken
        ' beforehand.
        For i = 0 To ds.GetUpperBound(0)

            If System.IO.File.Exists(ds(i)) Then
                System.IO.File.Delete(ds(i))
            End If

        Next
        ReDim ds(0)

        ' sDir has one empty last slot, as in MultiFileCopy, so UBound - 1 is the last filled
        ' index; with no subfolders the loop does not run.
        For i = 0 To UBound(sDir) - 1

            Call MultiRemoveDir(sDir(i))

        Next
        ReDim sDir(0)

        If Err.Number <> 0 Then
            MsgBox(Err.Description, , "エラーメッセージ")
            Err.Clear()
        End If

    End Sub

    ''' <summary>
    ''' Returns the part of a path after its last "\" or "/", or the whole string when there is
    ''' none. For "C:\a\b.mdb" the backward scan stops at n = 5, the 1-based position of the last
    ''' "\", and Substring(5, 5) gives "b.mdb". A path ending in a separator gives "", and an empty
    ''' string also gives "". sFileName is ByRef but is not changed.
    ''' </summary>
    Friend Function GetFileName(ByRef sFileName As String) As String

        On Error Resume Next

        Dim n As Integer
        Dim s As String

        ' The scan goes from the last character toward the first and stops at the first separator
        ' found.
        For n = Len(sFileName) To 1 Step -1

            s = Mid(sFileName, n, 1)
            Select Case s
                Case "\", "/"
                    Exit For

            End Select
        Next n
        ' A loop that finds no separator runs to completion and leaves n at 0, which selects the
        ' whole-string case.
        Select Case n
            Case Is < 1
                GetFileName = sFileName
            Case Else
                ' The 1-based separator position n is also the 0-based index of the character
                ' after it, so Substring(n) starts just past the separator.
                GetFileName = sFileName.Substring(n, sFileName.Length - n)
        End Select

        If Err.Number <> 0 Then
            Err.Clear()
        End If

    End Function

    ''' <summary>
    ''' Merges the tables of a standard LpVal.mdb from sSourcePath into the target's LpVal.mdb, each
    ''' table with an empty criterion and sort. A missing source file ends the call before any
    ''' connection is opened; a missing target file means the source is opened and closed with
    ''' nothing copied.
    ''' </summary>
    Private Sub CopyValStandard( _
                ByVal sTargetPath As String, _
                ByVal sSourcePath As String)
        Dim sCriterion As String
        Dim sSort As String
        Dim sPath As String

        ' Errors in one CopyTable call are skipped so the remaining tables are still copied; the
        ' error is then cleared without a message.
        On Error Resume Next
        '***** データベースを開く *****
        Dim clsDbS As New ClassHandleDatabase
        sPath = sSourcePath & "LpVal.mdb"
        If System.IO.File.Exists(sPath) = False Then
            Exit Sub
        End If
        clsDbS.ConnectionPath = sPath
        clsDbS.ConnectionOpen()

        Dim clsDbT As New ClassHandleDatabase
        sPath = sTargetPath & "LpVal.mdb"
        If System.IO.File.Exists(sPath) = True Then
            clsDbT.ConnectionPath = sPath
            clsDbT.ConnectionOpen()

            '_______________________________________________________
            '1. LP 代価データの一覧
            Dim sTableArray(147) As String
            Dim i As Integer

            sTableArray(0) = "AutoSave"
            sTableArray(1) = "AutoSaves"
            sTableArray(2) = "Book"
            sTableArray(3) = "JJDat"

            sTableArray(4) = "PlantTable"

            sTableArray(5) = "Pole_Ind"
            sTableArray(6) = "SpeExe"
            sTableArray(7) = "SpeHistory"
            sTableArray(8) = "Val_Ind"
            sTableArray(9) = "Val_Ind_Top"
            sTableArray(10) = "Val_IndD"
            sTableArray(11) = "Val_IndExplain"
            sTableArray(12) = "Val120"
            sTableArray(13) = "Val120_Ind"
            sTableArray(14) = "Val120s"
            sTableArray(15) = "Val130"
            sTableArray(16) = "Val130_Ind"
            sTableArray(17) = "Val130s"
            sTableArray(18) = "Val140"
            sTableArray(19) = "Val140_Ind"
            sTableArray(20) = "Val140s"
            sTableArray(21) = "Val150"
            sTableArray(22) = "Val150_Ind"
            sTableArray(23) = "Val150s"
            sTableArray(24) = "Val160"
            sTableArray(25) = "Val160_Ind"
            sTableArray(26) = "Val160s"
            sTableArray(27) = "Val180"
            sTableArray(28) = "Val180_Ind"
            sTableArray(29) = "Val180s"
            sTableArray(30) = "Val200"
            sTableArray(31) = "Val200_Ind"
            sTableArray(32) = "Val200s"
            sTableArray(33) = "Val210"
            sTableArray(34) = "Val210_Ind"
            sTableArray(35) = "Val210s"
            sTableArray(36) = "Val230"
            sTableArray(37) = "Val230_Ind"
            sTableArray(38) = "Val230s"
            sTableArray(39) = "Val240"
            sTableArray(40) = "Val240_Ind"
            sTableArray(41) = "Val240s"
            sTableArray(42) = "Val360"
            sTableArray(43) = "Val360_Ind"
            sTableArray(44) = "Val360s"
            sTableArray(45) = "Val400"
            sTableArray(46) = "Val400_Ind"
            sTableArray(47) = "Val400s"

            sTableArray(48) = "Val430"
            sTableArray(49) = "Val430_Ind"
            sTableArray(50) = "Val430s"

            sTableArray(51) = "Val450"
            sTableArray(52) = "Val450_Ind"
            sTableArray(53) = "Val450s"

            sTableArray(54) = "Val500"
            sTableArray(55) = "Val500_Ind"
            sTableArray(56) = "Val500s"
            sTableArray(57) = "Val510"
            sTableArray(58) = "Val510_Ind"
            sTableArray(59) = "Val510s"
            sTableArray(60) = "Val520"
            sTableArray(61) = "Val520_Ind"
            sTableArray(62) = "Val520s"
            sTableArray(63) = "Val530"
            sTableArray(64) = "Val530_Ind"
            sTableArray(65) = "Val530s"
            sTableArray(66) = "Val540"
            sTableArray(67) = "Val540_Ind"
            sTableArray(68) = "Val540s"
            sTableArray(69) = "Val550"
            sTableArray(70) = "Val550_Ind"
            sTableArray(71) = "Val550s"
            sTableArray(72) = "Val560"
            sTableArray(73) = "Val560_Ind"
            sTableArray(74) = "Val560s"
            sTableArray(75) = "Val570"
            sTableArray(76) = "Val570_Ind"
            sTableArray(77) = "Val570s"
            sTableArray(78) = "Val580"
            sTableArray(79) = "Val580_Ind"
            sTableArray(80) = "Val580s"
            sTableArray(81) = "Val600"
            sTableArray(82) = "Val600_Ind"
            sTableArray(83) = "Val600s"
            sTableArray(84) = "Val610"
            sTableArray(85) = "Val610_Ind"
            sTableArray(86) = "Val610s"
            sTableArray(87) = "Val620"
            sTableArray(88) = "Val620_Ind"
            sTableArray(89) = "Val620s"
            sTableArray(90) = "Val700"
            sTableArray(91) = "Val700_Ind"
            sTableArray(92) = "Val700s"
            sTableArray(93) = "Val710"
            sTableArray(94) = "Val710_Ind"
            sTableArray(95) = "Val710s"
            sTableArray(96) = "Val720"
            sTableArray(97) = "Val720_Ind"
            sTableArray(98) = "Val720s"
            sTableArray(99) = "Val730"
            sTableArray(100) = "Val730_Ind"
            sTableArray(101) = "Val730s"

            sTableArray(102) = "Val770"
            sTableArray(103) = "Val770_Ind"
            sTableArray(104) = "Val770s"

            sTableArray(105) = "Val790"
            sTableArray(106) = "Val790_Ind"
            sTableArray(107) = "Val790s"

            sTableArray(108) = "Val800"
            sTableArray(109) = "Val800_Ind"
            sTableArray(110) = "Val800s"

            sTableArray(111) = "Val810"
            sTableArray(112) = "Val810_Ind"
            sTableArray(113) = "Val810s"
            sTableArray(114) = "Val820"
            sTableArray(115) = "Val820_Ind"
            sTableArray(116) = "Val820s"
            sTableArray(117) = "Val830"
            sTableArray(118) = "Val830_Ind"
            sTableArray(119) = "Val830s"

            sTableArray(120) = "Val850"
            sTableArray(121) = "Val850_Ind"
            sTableArray(122) = "Val850s"
            sTableArray(123) = "Val860"
            sTableArray(124) = "Val860_Ind"
            sTableArray(125) = "Val860s"
            sTableArray(126) = "Val870"
            sTableArray(127) = "Val870_Ind"
            sTableArray(128) = "Val870s"
            sTableArray(129) = "Val880"
            sTableArray(130) = "Val880_Ind"
            sTableArray(131) = "Val880s"
            sTableArray(132) = "Val890"
            sTableArray(133) = "Val890_Ind"
            sTableArray(134) = "Val890s"

            sTableArray(135) = "Val910"
            sTableArray(136) = "Val910_Ind"
            sTableArray(137) = "Val910s"
            sTableArray(138) = "Val950"
            sTableArray(139) = "Val950_Ind"
            sTableArray(140) = "Val950s"
            sTableArray(141) = "Val960"
            sTableArray(142) = "Val960_Ind"
            sTableArray(143) = "Val960s"
            sTableArray(144) = "Val970"
            sTableArray(145) = "Val970_Ind"
            sTableArray(146) = "Val970s"

            sTableArray(147) = "Woody_Ind"

            '_______________________________________________________
            '2. LP 代価データを1つづつ取り出して,
            '   それぞれコピーする
            For i = 0 To sTableArray.Length - 1
                ' The label counts tables, for example "( 1 / 148 )" for the first and "( 148 /
                ' 148 )" for the last.
                Call SetLabelText("歩掛データ　基準データ( " & _
                        (i + 1).ToString & " / " & _
                        sTableArray.Length.ToString & " )")

                '_______________________________________________________
                '2'.2 データのコピー
                sCriterion = ""
                sSort = ""
                ' Unlike the Cri routines, no code filter is passed here.
                Call CopyTable(clsDbS, clsDbT, sTableArray(i), _
                        sCriterion, sSort)

            Next

            ' The target is closed inside the branch that opened it; the source is closed below in
            ' both cases.
            clsDbT.ConnectionClose()
            clsDbT.ConnectionDispose()
            clsDbT = Nothing
        End If

        clsDbS.ConnectionClose()
        clsDbS.ConnectionDispose()
        clsDbS = Nothing

        If Err.Number <> 0 Then
            Err.Clear()
        End If

    End Sub

    ''' <summary>
    ''' Merges the Val190 tables of LpVal.mdb and two slices of SpeExe from sSourcePath into the
    ''' target. The same early exits apply as in CopyValStandard: no source file means no action, no
    ''' target file means nothing is copied.
    ''' </summary>
    Private Sub CopyValSijyo( _
                ByVal sTargetPath As String, _
                ByVal sSourcePath As String)

        Dim sTableName As String
        Dim sCriterion As String
        Dim sSort As String
        Dim sPath As String
        On Error Resume Next
        '***** データベースを開く *****
        Dim clsDbS As New ClassHandleDatabase
        sPath = sSourcePath & "LpVal.mdb"
        If System.IO.File.Exists(sPath) = False Then
            Exit Sub
        End If
        clsDbS.ConnectionPath = sPath
        clsDbS.ConnectionOpen()

        Dim clsDbT As New ClassHandleDatabase
        sPath = sTargetPath & "LpVal.mdb"
        If System.IO.File.Exists(sPath) = True Then
            clsDbT.ConnectionPath = sPath
            clsDbT.ConnectionOpen()

            '_______________________________________________________
            '1. LP 代価データの一覧
            Dim sTableArray(2) As String
            Dim i As Integer

            sTableArray(0) = "Val190"
            sTableArray(1) = "Val190_Ind"
            sTableArray(2) = "Val190s"

            '_______________________________________________________
            '2. LP 代価データを1つづつ取り出して,
            '   それぞれコピーする
            For i = 0 To sTableArray.Length - 1
                ' Length + 2 makes the total 5: the three Val190 tables take steps 1 to 3, and the
                ' two SpeExe passes below are labelled 4 and 5.
                Call SetLabelText("歩掛データ　市場単価データ( " & _
                        (i + 1).ToString & " / " & _
                        (sTableArray.Length + 2).ToString & " )")


                '2'.2 データのコピー
                sCriterion = ""
                sSort = ""
                Call CopyTable(clsDbS, clsDbT, sTableArray(i), _
                        sCriterion, sSort)
            Next

            '市場単価データベース
            Call SetLabelText("歩掛データ　市場単価データ( 4 / 5 )")
            sTableName = "SpeExe"
            ' First pass takes SpeExe rows whose Special starts with "120000"; the second takes
            ' rows starting with "190". No value can start with both, so the two passes copy
            ' different rows.
            sCriterion = "MID(Special, 1, 6)='120000'"
            sSort = ""
            Call CopyTable(clsDbS, clsDbT, sTableName, _
                     sCriterion, sSort)

            Call SetLabelText("歩掛データ　市場単価データ( 5 / 5 )")
            sCriterion = "MID(Special, 1, 3)='190'"
            sTableName = "SpeExe"
            sSort = ""

            Call CopyTable(clsDbS, clsDbT, sTableName, _
                    sCriterion, sSort)

            clsDbT.ConnectionClose()
            clsDbT.ConnectionDispose()
            clsDbT = Nothing
        End If

        clsDbS.ConnectionClose()
        clsDbS.ConnectionDispose()
        clsDbS = Nothing

        If Err.Number <> 0 Then
            Err.Clear()
        End If

    End Sub

    ''' <summary>
    ''' Merges Special_Package and the Val770 and Val870 table sets, seven tables in all,
    ''' unfiltered, from the source LpVal.mdb into the target's. Val770 and Val870 also appear in
    ''' CopyValStandard's list, so a grid row of either kind brings these tables in.
    ''' </summary>
    Private Sub CopyValPackage( _
                ByVal sTargetPath As String, _
                ByVal sSourcePath As String)
        Dim sCriterion As String
        Dim sSort As String
        Dim sPath As String

        On Error Resume Next
        '***** データベースを開く *****
        Dim clsDbS As New ClassHandleDatabase
        sPath = sSourcePath & "LpVal.mdb"
        If System.IO.File.Exists(sPath) = False Then
            Exit Sub
        End If
        clsDbS.ConnectionPath = sPath
        clsDbS.ConnectionOpen()

        Dim clsDbT As New ClassHandleDatabase
        sPath = sTargetPath & "LpVal.mdb"
        If System.IO.File.Exists(sPath) = True Then
            clsDbT.ConnectionPath = sPath
            clsDbT.ConnectionOpen()

            '_______________________________________________________
            '1. LP 代価データの一覧
            Dim sTableArray(6) As String
            Dim i As Integer

            sTableArray(0) = "Special_Package"
            sTableArray(1) = "Val770"
            sTableArray(2) = "Val770_Ind"
            sTableArray(3) = "Val770s"
            sTableArray(4) = "Val870"
            sTableArray(5) = "Val870_Ind"
            sTableArray(6) = "Val870s"

            '_______________________________________________________
            '2. LP 代価データを1つづつ取り出して,
            '   それぞれコピーする
            For i = 0 To sTableArray.Length - 1
                ' The label counts the seven tables, from "( 1 / 7 )" to "( 7 / 7 )".
                Call SetLabelText("歩掛データ　施工パッケージデータ( " & _
                        (i + 1).ToString & " / " & _
                        sTableArray.Length.ToString & " )")

                '_______________________________________________________
                '2'.2 データのコピー
                sCriterion = ""
                sSort = ""
                Call CopyTable(clsDbS, clsDbT, sTableArray(i), _
                        sCriterion, sSort)

            Next


            clsDbT.ConnectionClose()
            clsDbT.ConnectionDispose()
            clsDbT = Nothing
        End If

        clsDbS.ConnectionClose()
        clsDbS.ConnectionDispose()
        clsDbS = Nothing

        If Err.Number <> 0 Then
            Err.Clear()
        End If

    End Sub

    ''' <summary>
    ''' Merges from LpCri.mdb the rows whose code starts with "81", across Cri, Cri_Ind and the two
    ''' relation tables, and takes RoumuHosei whole. Each table names its code column differently,
    ''' so one filter text is rewritten per column.
    ''' </summary>
    Private Sub CopyCriRoumu( _
                ByVal sTargetPath As String, _
                ByVal sSourcePath As String)

        Dim sTableName As String
        Dim sCriterion As String
        Dim sSort As String
        Dim sPath As String

        On Error Resume Next
        '***** データベースを開く *****
        Dim clsDbS As New ClassHandleDatabase
        sPath = sSourcePath & "LpCri.mdb"
        If System.IO.File.Exists(sPath) = False Then
            Exit Sub
        End If
        clsDbS.ConnectionPath = sPath
        clsDbS.ConnectionOpen()

        Dim clsDbT As New ClassHandleDatabase
        sPath = sTargetPath & "LpCri.mdb"
        If System.IO.File.Exists(sPath) = True Then
            clsDbT.ConnectionPath = sPath
            clsDbT.ConnectionOpen()

            Dim sCodeFilter As String
            Dim sStrtCodeFilter As String
            sCodeFilter = "MID(Code, 1, 2) = '81'"
            ' Replace changes every "Code" in the text, so "MID(Code, 1, 2) = '81'" becomes
            ' "MID(StrtCode, 1, 2) = '81'" for Cri_Ind and the CodeS form for the relation tables;
            ' the template must not contain "Code" anywhere else.
            sStrtCodeFilter = Replace(sCodeFilter, "Code", "StrtCode")
            Dim sCodeSFilter As String
            sCodeSFilter = Replace(sCodeFilter, "Code", "CodeS")

            Call SetLabelText("単価データ　労務単価データ( 1 / 5 )")
            sCriterion = sCodeFilter
            sTableName = "Cri"
            sSort = ""
            Call CopyTable(clsDbS, clsDbT, sTableName, _
                  sCriterion, sSort)

            Call SetLabelText("単価データ　労務単価データ( 2 / 5 )")
            sTableName = "RoumuHosei"
            sCriterion = ""
            sSort = ""
            Call CopyTable(clsDbS, clsDbT, sTableName, _
                    sCriterion, sSort)

            Call SetLabelText("単価データ　労務単価データ( 3 / 5 )")
            sTableName = "Cri_Ind"
            ' Cri_Ind goes through CopyTableCriInd with the StrtCode filter instead of CopyTable;
            ' the resulting IDs are renumbered later by FixedCriInd, because this kind sets bCri
            ' in CombineData.
            Call CopyTableCriInd(clsDbS, clsDbT, sTableName, _
                    sStrtCodeFilter)

            Call SetLabelText("単価データ　労務単価データ( 4 / 5 )")
            sTableName = "Cri_IndRelation"
            sCriterion = ""
            sSort = ""
            ' The filter passed here is sCodeSFilter; the empty sCriterion set just above is not
            ' used in this call.
            Call CopyTable(clsDbS, clsDbT, sTableName, _
                   sCodeSFilter, sSort)

            Call SetLabelText("単価データ　労務単価データ( 5 / 5 )")
            sTableName = "Cri_Relation"
            sCriterion = ""
            sSort = ""
            Call CopyTable(clsDbS, clsDbT, sTableName, _
                    sCodeSFilter, sSort)

            clsDbT.ConnectionClose()
            clsDbT.ConnectionDispose()
            clsDbT = Nothing
        End If

        clsDbS.ConnectionClose()
        clsDbS.ConnectionDispose()
        clsDbS = Nothing

        If Err.Number <> 0 Then
            Err.Clear()
        End If

    End Sub

    ''' <summary>
    ''' Merges the material code ranges from LpCri.mdb: filtered Cri, Cri_KB and Cri_Memo, the four
    ''' Woody tables whole, Cri_Ind and Cri_IndKB through CopyTableCriInd, and the two relation
    ''' tables by CodeS.
    ''' </summary>
    Private Sub CopyCriSizai( _
                ByVal sTargetPath As String, _
                ByVal sSourcePath As String)

        Dim sTableName As String
        Dim sCriterion As String
        Dim sSort As String
        Dim sPath As String

        On Error Resume Next
        '***** データベースを開く *****
        Dim clsDbS As New ClassHandleDatabase
        sPath = sSourcePath & "LpCri.mdb"
        If System.IO.File.Exists(sPath) = False Then
            Exit Sub
        End If
        clsDbS.ConnectionPath = sPath
        clsDbS.ConnectionOpen()

        Dim clsDbT As New ClassHandleDatabase
        sPath = sTargetPath & "LpCri.mdb"
        If System.IO.File.Exists(sPath) = True Then
            clsDbT.ConnectionPath = sPath
            clsDbT.ConnectionOpen()

            Dim sCodeFilter As String
            Dim sStrtCodeFilter As String
            ' Comparisons are on text prefixes. A code starting "0450" is in the first range;
            ' "8150" is not, since it is at or above "8100" and its "81" prefix is taken by
            ' CopyCriRoumu; "9612" fails the "< '9600'" test and is left to CopyCriSijyo's "96"
            ' filter; "0000" is below "0001" and is excluded.
            sCodeFilter = "(MID(Code, 1, 4)>='0001' And MID(Code, 1, 4)<'8100') OR " & _
                    "MID(Code, 1, 2) = '85' OR " & _
                    "MID(Code, 1, 2) = '87' OR " & _
                    "(MID(Code, 1,4)>='8900' And MID(Code, 1,4)<'9600')"
            sStrtCodeFilter = Replace(sCodeFilter, "Code", "StrtCode")
            Dim sCodeSFilter As String
            sCodeSFilter = Replace(sCodeFilter, "Code", "CodeS")

            Call SetLabelText("単価データ　資材単価データ( 1 / 11 )")
            sCriterion = sCodeFilter
            sTableName = "Cri"
            sSort = ""
            Call CopyTable(clsDbS, clsDbT, sTableName, _
                  sCriterion, sSort)

            Call SetLabelText("単価データ　資材単価データ( 2 / 11 )")
            sCriterion = sCodeFilter
            sTableName = "Cri_KB"
            sSort = ""
            Call CopyTable(clsDbS, clsDbT, sTableName, _
                    sCriterion, sSort)

            Call SetLabelText("単価データ　資材単価データ( 3 / 11 )")
            sCriterion = sCodeFilter
            sTableName = "Cri_Memo"
            sSort = ""
            Call CopyTable(clsDbS, clsDbT, sTableName, _
                    sCriterion, sSort)

            Call SetLabelText("単価データ　資材単価データ( 4 / 11 )")
            sCriterion = ""
            sTableName = "Woody"
            sSort = ""
            Call CopyTable(clsDbS, clsDbT, sTableName, _
                    sCriterion, sSort)

            Call SetLabelText("単価データ　資材単価データ( 5 / 11 )")
            sTableName = "Woody_Index"
            sCriterion = ""
            sSort = ""
            Call CopyTable(clsDbS, clsDbT, sTableName, _
                    sCriterion, sSort)

            Call SetLabelText("単価データ　資材単価データ( 6 / 11 )")
            sTableName = "Woody_KB"
            sCriterion = ""
            sSort = ""
            Call CopyTable(clsDbS, clsDbT, sTableName, _
                    sCriterion, sSort)

            Call SetLabelText("単価データ　資材単価データ( 7 / 11 )")
            sTableName = "WoodySub"
            sCriterion = ""
            sSort = ""
            Call CopyTable(clsDbS, clsDbT, sTableName, _
                    sCriterion, sSort)

            Call SetLabelText("単価データ　資材単価データ( 8 / 11 )")
            sTableName = "Cri_Ind"
            ' Both index tables use the same StrtCode filter; FixedCriInd later reads the same
            ' ranges to find where material rows begin.
            Call CopyTableCriInd(clsDbS, clsDbT, sTableName, sStrtCodeFilter)
            Call SetLabelText("単価データ　資材単価データ( 9 / 11 )")
            sTableName = "Cri_IndKB"
            Call CopyTableCriInd(clsDbS, clsDbT, sTableName, sStrtCodeFilter)

            Call SetLabelText("単価データ　資材単価データ( 10 / 11 )")
            sCriterion = ""
            sTableName = "Cri_IndRelation"
            sSort = ""
            Call CopyTable(clsDbS, clsDbT, sTableName, _
                    sCodeSFilter, sSort)
            Call SetLabelText("単価データ　資材単価データ( 11 / 11 )")
            sCriterion = ""
            sTableName = "Cri_Relation"
            sSort = ""
            Call CopyTable(clsDbS, clsDbT, sTableName, _
                    sCodeSFilter, sSort)

            clsDbT.ConnectionClose()
            clsDbT.ConnectionDispose()
            clsDbT = Nothing
        End If

        clsDbS.ConnectionClose()
        clsDbS.ConnectionDispose()
        clsDbS = Nothing

        If Err.Number <> 0 Then
            Err.Clear()
        End If

    End Sub

    ''' <summary>
    ''' Merges the code ranges 8200 to 8499, "86" and "88" from LpCri.mdb into Cri, Cri_Ind and the
    ''' two relation tables, and takes ChangeCode and AutoSave whole.
    ''' </summary>
    Private Sub CopyCriKikai( _
                ByVal sTargetPath As String, _
                ByVal sSourcePath As String)

        Dim sTableName As String
        Dim sCriterion As String
        Dim sSort As String
        Dim sPath As String

        On Error Resume Next
        '***** データベースを開く *****
        Dim clsDbS As New ClassHandleDatabase
        sPath = sSourcePath & "LpCri.mdb"
        If System.IO.File.Exists(sPath) = False Then
            Exit Sub
        End If
        clsDbS.ConnectionPath = sPath
        clsDbS.ConnectionOpen()

        Dim clsDbT As New ClassHandleDatabase
        sPath = sTargetPath & "LpCri.mdb"
        If System.IO.File.Exists(sPath) = True Then
            clsDbT.ConnectionPath = sPath
            clsDbT.ConnectionOpen()

            Dim sCodeFilter As String
            Dim sStrtCodeFilter As String
            ' A code starting "8499" is in the first range and "8500" is not; the "85" prefix is
            ' one of CopyCriSizai's ranges.
            sCodeFilter = "(MID(Code, 1, 4)>='8200' And MID(Code, 1, 4)<'8500') OR " & _
                    "MID(Code, 1, 2) = '86' OR " & _
                    "MID(Code, 1, 2) = '88'"
            sStrtCodeFilter = Replace(sCodeFilter, "Code", "StrtCode")
            Dim sCodeSFilter As String
            sCodeSFilter = Replace(sCodeFilter, "Code", "CodeS")


            Call SetLabelText("単価データ　機械損料データ( 1 / 6 )")
            sCriterion = sCodeFilter
            sTableName = "Cri"
            sSort = ""
            Call CopyTable(clsDbS, clsDbT, sTableName, _
                  sCriterion, sSort)

            Call SetLabelText("単価データ　機械損料データ( 2 / 6 )")
            sCriterion = ""
            sTableName = "ChangeCode"
            sSort = ""
            Call CopyTable(clsDbS, clsDbT, sTableName, _
                    sCriterion, sSort)

            Call SetLabelText("単価データ　機械損料データ( 3 / 6 )")
            sTableName = "Cri_Ind"
            Call CopyTableCriInd(clsDbS, clsDbT, sTableName, sStrtCodeFilter)

            Call SetLabelText("単価データ　機械損料データ( 4 / 6 )")
            sTableName = "Cri_IndRelation"
            sCriterion = ""
            sSort = ""
            Call CopyTable(clsDbS, clsDbT, sTableName, _
                     sCodeSFilter, sSort)

            Call SetLabelText("単価データ　機械損料データ( 5 / 6 )")
            sCriterion = ""
            sTableName = "Cri_Relation"
            sSort = ""
            Call CopyTable(clsDbS, clsDbT, sTableName, _
                    sCodeSFilter, sSort)

            Call SetLabelText("単価データ　機械損料データ( 6 / 6 )")
            sCriterion = ""
            sTableName = "AutoSave"
            sSort = ""
            Call CopyTable(clsDbS, clsDbT, sTableName, _
                    sCriterion, sSort)

            clsDbT.ConnectionClose()
            clsDbT.ConnectionDispose()
            clsDbT = Nothing
        End If

        clsDbS.ConnectionClose()
        clsDbS.ConnectionDispose()
        clsDbS = Nothing

        If Err.Number <> 0 Then
            Err.Clear()
        End If

    End Sub

    ''' <summary>
    ''' Merges codes starting with "96" from LpCri.mdb into Cri and Cri_KB, into Cri_Ind and
    ''' Cri_IndKB through CopyTableCriInd, and into the two relation tables by CodeS. FixedCriInd
    ''' moves these "96" rows behind the material rows when needed.
    ''' </summary>
    Private Sub CopyCriSijyo( _
                ByVal sTargetPath As String, _
                ByVal sSourcePath As String)

        Dim sTableName As String
        Dim sCriterion As String
        Dim sSort As String
        Dim sPath As String

        On Error Resume Next
        '***** データベースを開く *****
        Dim clsDbS As New ClassHandleDatabase
        sPath = sSourcePath & "LpCri.mdb"
        If System.IO.File.Exists(sPath) = False Then
            Exit Sub
        End If
        clsDbS.ConnectionPath = sPath
        clsDbS.ConnectionOpen()

        Dim clsDbT As New ClassHandleDatabase
        sPath = sTargetPath & "LpCri.mdb"
        If System.IO.File.Exists(sPath) = True Then
            clsDbT.ConnectionPath = sPath
            clsDbT.ConnectionOpen()

            Dim sCodeFilter As String
            Dim sStrtCodeFilter As String
            sCodeFilter = "MID(Code, 1, 2) = '96'"
            sStrtCodeFilter = Replace(sCodeFilter, "Code", "StrtCode")
            Dim sCodeSFilter As String
            sCodeSFilter = Replace(sCodeFilter, "Code", "CodeS")


            Call SetLabelText("単価データ　市場単価データ( 1 / 6 )")
            sCriterion = sCodeFilter
            sTableName = "Cri"
            sSort = ""
            Call CopyTable(clsDbS, clsDbT, sTableName, _
                  sCriterion, sSort)

            Call SetLabelText("単価データ　市場単価データ( 2 / 6 )")
            sTableName = "Cri_KB"
            sCriterion = sCodeFilter
            sSort = ""
            Call CopyTable(clsDbS, clsDbT, sTableName, _
                    sCriterion, sSort)

            Call SetLabelText("単価データ　市場単価データ( 3 / 6 )")
            sTableName = "Cri_Ind"
            Call CopyTableCriInd(clsDbS, clsDbT, sTableName, sStrtCodeFilter)

            Call SetLabelText("単価データ　市場単価データ( 4 / 6 )")
            sTableName = "Cri_IndKB"
            Call CopyTableCriInd(clsDbS, clsDbT, sTableName, sStrtCodeFilter)

            Call SetLabelText("単価データ　市場単価データ( 5 / 6 )")
            sTableName = "Cri_IndRelation"
            sCriterion = ""
            sSort = ""
            Call CopyTable(clsDbS, clsDbT, sTableName, _
                     sCodeSFilter, sSort)

            Call SetLabelText("単価データ　市場単価データ( 6 / 6 )")
            sTableName = "Cri_Relation"
            sCriterion = ""
            sSort = ""
            Call CopyTable(clsDbS, clsDbT, sTableName, _
                     sCodeSFilter, sSort)

            clsDbT.ConnectionClose()
            clsDbT.ConnectionDispose()
            clsDbT = Nothing
        End If

        clsDbS.ConnectionClose()
        clsDbS.ConnectionDispose()
        clsDbS = Nothing

        If Err.Number <> 0 Then
            Err.Clear()
        End If

    End Sub

    ''' <summary>
    ''' Merges only Cri_PackageStand from the source LpCri.mdb; the open and close steps are the
    ''' same as in the other Cri routines.
    ''' </summary>
    Private Sub CopyCriPackage( _
                ByVal sTargetPath As String, _
                ByVal sSourcePath As String)

        Dim sTableName As String
        Dim sCriterion As String
        Dim sSort As String
        Dim sPath As String

        On Error Resume Next
        '***** データベースを開く *****
        Dim clsDbS As New ClassHandleDatabase
        sPath = sSourcePath & "LpCri.mdb"
        If System.IO.File.Exists(sPath) = False Then
            Exit Sub
        End If
        clsDbS.ConnectionPath = sPath
        clsDbS.ConnectionOpen()

        Dim clsDbT As New ClassHandleDatabase
        sPath = sTargetPath & "LpCri.mdb"
        If System.IO.File.Exists(sPath) = True Then
            clsDbT.ConnectionPath = sPath
            clsDbT.ConnectionOpen()

            ' Cri_PackageStand is copied whole. eCriPackage does not set bCri, so no renumbering
            ' follows.
            Call SetLabelText("単価データ　施工パッケージデータ")
            sTableName = "Cri_PackageStand"
            sSort = ""
            sCriterion = ""
            Call CopyTable(clsDbS, clsDbT, sTableName, _
                  sCriterion, sSort)


            clsDbT.ConnectionClose()
            clsDbT.ConnectionDispose()
            clsDbT = Nothing
        End If

        clsDbS.ConnectionClose()
        clsDbS.ConnectionDispose()
        clsDbS = Nothing

        If Err.Number <> 0 Then
            Err.Clear()
        End If

    End Sub

    ''' <summary>
    ''' Merges Cri_Base and Cri_Base_Ind whole from the source LpCri.mdb; both tables are copied
    ''' under the single label set first, and this kind does not set bCri, so no renumbering
    ''' follows.
    ''' </summary>
    Private Sub CopyCriPref( _
                ByVal sTargetPath As String, _
                ByVal sSourcePath As String)

        Dim sTableName As String
        Dim sCriterion As String
        Dim sSort As String
        Dim sPath As String

        On Error Resume Next
        '***** データベースを開く *****
        Dim clsDbS As New ClassHandleDatabase
        sPath = sSourcePath & "LpCri.mdb"
        If System.IO.File.Exists(sPath) = False Then
            Exit Sub
        End If
        clsDbS.ConnectionPath = sPath
        clsDbS.ConnectionOpen()

        Dim clsDbT As New ClassHandleDatabase
        sPath = sTargetPath & "LpCri.mdb"
        If System.IO.File.Exists(sPath) = True Then
            clsDbT.ConnectionPath = sPath
            clsDbT.ConnectionOpen()

            Call SetLabelText("単価データ　県単価データ")
            sTableName = "Cri_Base"
            sSort = ""
            sCriterion = ""
            Call CopyTable(clsDbS, clsDbT, sTableName, _
                  sCriterion, sSort)

            sTableName = "Cri_Base_Ind"
            sSort = ""
            sCriterion = ""
            Call CopyTable(clsDbS, clsDbT, sTableName, _
                  sCriterion, sSort)


            clsDbT.ConnectionClose()
            clsDbT.ConnectionDispose()
            clsDbT = Nothing
        End If

        clsDbS.ConnectionClose()
        clsDbS.ConnectionDispose()
        clsDbS = Nothing

        If Err.Number <> 0 Then
            Err.Clear()
        End If

    End Sub


    ''' <summary>
    ''' Merges five expense tables from the source LpExp.mdb into the target's, each unfiltered; the
    ''' early exits match the other Copy routines.
    ''' </summary>
    Private Sub CopyExp( _
                ByVal sTargetPath As String, _
                ByVal sSourcePath As String)

        Dim sTableName As String
        Dim sCriterion As String
        Dim sSort As String
        Dim sPath As String

        On Error Resume Next
        '***** データベースを開く *****
        Dim clsDbS As New ClassHandleDatabase
        sPath = sSourcePath & "LpExp.mdb"
        If System.IO.File.Exists(sPath) = False Then
            Exit Sub
        End If
        clsDbS.ConnectionPath = sPath
        clsDbS.ConnectionOpen()


        Dim clsDbT As New ClassHandleDatabase
        sPath = sTargetPath & "LpExp.mdb"
        If System.IO.File.Exists(sPath) = True Then
            clsDbT.ConnectionPath = sPath
            clsDbT.ConnectionOpen()

            ' Expense tables are copied whole. The last eExp row in the grid is applied last.
            Call SetLabelText("経費データ( 1 / 5 )")
            sTableName = "Exp_Ind"
            sCriterion = ""
            sSort = ""
            Call CopyTable(clsDbS, clsDbT, sTableName, _
                    sCriterion, sSort)

            Call SetLabelText("経費データ( 2 / 5 )")
            sTableName = "Exp_Marume"
            sCriterion = ""
            sSort = ""
            Call CopyTable(clsDbS, clsDbT, sTableName, _
                    sCriterion, sSort)

            Call SetLabelText("経費データ( 3 / 5 )")
            sTableName = "Expenses"
            sCriterion = ""
            sSort = ""
            Call CopyTable(clsDbS, clsDbT, sTableName, _
                    sCriterion, sSort)

            Call SetLabelText("経費データ( 4 / 5 )")
            sTableName = "ExpOption"
            sCriterion = ""
            sSort = ""
            Call CopyTable(clsDbS, clsDbT, sTableName, _
                    sCriterion, sSort)

            Call SetLabelText("経費データ( 5 / 5 )")
            sTableName = "MinPrice"
            sCriterion = ""
            sSort = ""
            Call CopyTable(clsDbS, clsDbT, sTableName, _
                    sCriterion, sSort)

            clsDbT.ConnectionClose()
            clsDbT.ConnectionDispose()
            clsDbT = Nothing
        End If

        clsDbS.ConnectionClose()
        clsDbS.ConnectionDispose()
        clsDbS = Nothing

        If Err.Number <> 0 Then
            Err.Clear()
        End If

    End Sub

    ''' <summary>
    ''' On No nothing changes and the form stays; on Yes the form is hidden first and then
    ''' UnloadAllForm closes the forms. Because SetLabelText processes messages, this handler can
    ''' also run while CombineData is still working.
    ''' </summary>
    Private Sub cmdCancel_Click( _
            ByVal sender As System.Object, _
            ByVal e As System.EventArgs) Handles cmdCancel.Click

        If MsgBox("処理を中止して終了します。よろしいですか？", vbYesNo, "確認メッセージ") = MsgBoxResult.Yes Then
            Me.Visible = False
            Call UnloadAllForm()
        End If

    End Sub

    ''' <summary>
    ''' Shows progress text on lbl1 and repaints it at once with Refresh. Window messages are
    ''' processed when the text differs from the previous text or when the call counter kept in
    ''' lbl1.Tag is a multiple of 10. With unchanged text they run on counts 0, 10, 20 and so on;
    ''' with text that changes on every call, such as the file names in MultiFileCopy, they run on
    ''' every call.
    ''' </summary>
    Private Sub SetLabelText(ByVal sText As String)

        Dim sBefText As String

        sBefText = ThatsNull(lbl1.Text)
        lbl1.Text = sText
        lbl1.Refresh()

        If ThatsNullNum(lbl1.Tag) Mod 10 = 0 OrElse sText <> sBefText Then
            My.Application.DoEvents()
        End If

        ' The counter is stored back as text in Tag and read through ThatsNullNum on the next
        ' call.
        lbl1.Tag = (ThatsNullNum(lbl1.Tag) + 1).ToString

    End Sub

    ''' <summary>
    ''' Next has an empty handler, so clicking it does nothing on this form.
    ''' </summary>
    Private Sub cmdNext_Click( _
            ByVal sender As System.Object, _
            ByVal e As System.EventArgs) Handles cmdNext.Click

    End Sub

    ''' <summary>
    ''' Renumbers the ID column of Cri_Ind and then Cri_IndKB in the target LpCri.mdb so that IDs
    ''' run in blocks: a BigIndex row starts a new block of 10000, a MdlIndex row a new block of 100
    ''' inside it, and each SmlIndex row adds 1. Before renumbering, it moves the "96" rows behind
    ''' the material rows when needed, and moves the rows with StrtCode from "9850000000" and
    ''' EndCode up to "9900000000" to the end, so that they end up in those positions in the new
    ''' numbering. Nothing happens when the target has no LpCri.mdb.
    ''' </summary>
    Private Sub FixedCriInd(ByVal sTargetPath As String)
        '********************************************************************
        '* 機能：単価データの一式目次での飛び番を修正する
        '*
        '*     Data/Cri_Ind
        '*     で一式目次が見つかった時に
        '*     次に出てくる一式目次の(ID / 10000)が大きすぎる時
        '*     一式目次番号をつぶしていく
        '********************************************************************
        Dim clsDb As New ClassHandleDatabase
        Dim sCriTableName As String

        Dim sPath As String
        sPath = sTargetPath & "LpCri.mdb"
        If System.IO.File.Exists(sPath) = True Then
            clsDb.ConnectionPath = sPath
            clsDb.ConnectionOpen()

            Dim lStartID As Integer

            ' Pass 1 handles Cri_Ind and pass 2 Cri_IndKB, with identical steps on each table.
            For lPass As Integer = 1 To 2
                If lPass = 1 Then
                    sCriTableName = "Cri_Ind"
                Else
                    sCriTableName = "Cri_IndKB"
                End If

                Dim lMinIDSizai As Integer
                Dim lMinID96 As Integer
                Dim lMaxId As Integer
                Dim lIDShift As Integer

                lMinIDSizai = clsDb.ExecuteScalarInteger( _
                        "SELECT MIN([ID]) FROM " & sCriTableName & _
                        " WHERE (MID(StrtCode, 1, 4)>='0001' And MID(StrtCode, 1, 4)<'8100') OR " & _
                                "MID(StrtCode, 1, 2) = '85' OR " & _
                                "MID(StrtCode, 1, 2) = '87' OR " & _
                                "(MID(StrtCode, 1,4)>='8900' And MID(StrtCode, 1,4)<'9600');")

                lMinID96 = clsDb.ExecuteScalarInteger( _
                        "SELECT MIN([ID]) FROM " & sCriTableName & _
                                " WHERE MID(StrtCode, 1, 2) = '96';")


                lMaxId = clsDb.ExecuteScalarInteger( _
                        "SELECT MAX([ID]) FROM " & sCriTableName & _
                                ";")
                ' The filter for lMinIDSizai is the same code range that CopyCriSizai copies.
                ' When material rows start at a higher ID than the 96 rows, the 96 rows must be
                ' moved behind them before renumbering.
                If lMinIDSizai > lMinID96 Then

                    lMaxId = clsDb.ExecuteScalarInteger( _
                        "SELECT MAX([ID]) FROM " & sCriTableName & _
                                ";")

                    ' Moves the "96" rows to the first 10000 block after the block holding the
                    ' current highest ID, keeping their offsets inside the block. Example: lMaxId
                    ' 53012 and lMinID96 20001 give (5 - 2 + 1) * 10000 = 40000, so 20001 becomes
                    ' 60001.
                    lIDShift = (CInt(Int(lMaxId * 0.0001)) - CInt(Int(lMinID96 * 0.0001)) + 1) * 10000
                    clsDb.Execute( _
                            "UPDATE " & sCriTableName & _
                            " SET [ID]=[ID]+" & lIDShift & _
                            " WHERE MID(StrtCode, 1, 2) = '96';")
                End If

                ' Lowest ID among the rows in the StrtCode 9850000000 to EndCode 9900000000 range;
                ' these rows are then shifted past every other row in the same way as the "96"
                ' rows.
                lStartID = clsDb.ExecuteScalarInteger( _
                        "SELECT MIN([ID]) FROM " & sCriTableName & _
                        " WHERE StrtCode>='9850000000' AND EndCode<='9900000000';")

                lMaxId = clsDb.ExecuteScalarInteger( _
                        "SELECT MAX([ID]) FROM " & sCriTableName & _
                        ";")
                ' Example: lMaxId 60230 and lStartID 30001 give (6 - 3 + 1) * 10000 = 40000, so
                ' the range moves to 70001 and above, after all other blocks.
                lIDShift = (CInt(Int(lMaxId * 0.0001)) - CInt(Int(lStartID * 0.0001)) + 1) * 10000
                clsDb.Execute( _
                        "UPDATE " & sCriTableName & _
                        " SET [ID]=[ID]+" & lIDShift & _
                        " WHERE StrtCode>='9850000000' AND EndCode<='9900000000';")


                ' lIDNow is the new ID being assigned; numbering starts at 1 for the first row in
                ' ID order.
                Dim lIDNow As Integer = 1
                Dim lIDOld As Integer

                Dim dt As DataTable
                ' The rows are read once in ID order before any update, so each lIDOld comes from
                ' this snapshot and not from IDs changed during the walk.
                dt = clsDb.EditTable( _
                        "SELECT * FROM " & sCriTableName & " ORDER BY [ID];")
                Try
                    If dt.Rows.Count > 0 Then

                        lIDOld = ThatsNullInt(dt.Rows(0)("ID"))
                        ' The first row always receives ID 1, whatever its index columns hold.
                        If lIDOld <> lIDNow Then
                            clsDb.Execute( _
                                        "UPDATE " & sCriTableName & _
                                        " SET [ID]=" & lIDNow & _
                                        " WHERE [ID]=" & lIDOld.ToString & ";")
                        End If

                        For i As Integer = 1 To dt.Rows.Count - 1
                            If ThatsNull(dt.Rows(i)("BigIndex")).Length > 0 Then
                                ' Jumps to the start of the next 10000 block plus 1: lIDNow 1
                                ' gives Int(10001 * 0.0001) * 10000 + 1 = 10001, and 10057 gives
                                ' 20001.
                                lIDNow = CInt(Int((lIDNow + 10000) * 0.0001)) * 10000 + 1
                            ElseIf ThatsNull(dt.Rows(i)("MdlIndex")).Length > 0 Then
                                ' Jumps to the start of the next 100 block plus 1: lIDNow 10001
                                ' gives Int(10101 * 0.01) * 100 + 1 = 10101, and 10157 gives
                                ' 10201.
                                lIDNow = CInt(Int((lIDNow + 100) * 0.01)) * 100 + 1
                            ElseIf ThatsNull(dt.Rows(i)("SmlIndex")).Length > 0 Then
                                ' A row with none of BigIndex, MdlIndex or SmlIndex filled leaves
                                ' lIDNow unchanged and is given the same value as the row before
                                ' it.
                                lIDNow = lIDNow + 1
                            End If
                            lIDOld = ThatsNullInt(dt.Rows(i)("ID"))
                            ' An UPDATE is issued only for rows whose ID actually changes, matched
                            ' by the old ID from the snapshot.
                            If lIDOld <> lIDNow Then
                                clsDb.Execute( _
                                        "UPDATE " & sCriTableName & _
                                        " SET [ID]=" & lIDNow & _
                                        " WHERE [ID]=" & lIDOld.ToString & ";")
                            End If
                        Next

                    End If
                    dt.Dispose()
                Finally
                    If dt IsNot Nothing Then
                        dt.Dispose()
                    End If
                End Try
            Next

            ' The connection is closed once, after both passes.
            clsDb.ConnectionClose()
            clsDb.ConnectionDispose()

        End If
    End Sub
End Class
