' Shared helpers for the combine tool. They cover Windows and common-data folder paths with a
' trailing backslash, conversions that tolerate nulls, recursive file copy and file delete,
' settings read and written in an XML file under a Root element, and table transfer between two
' ClassHandleDatabase connections. The table routines follow one sequence: MakeLinkTable links a
' source table into the target under a temporary name, GetFieldList pairs the target's columns
' with the linked ones, target rows are deleted and re-inserted by SQL, and the link is dropped.
' Most routines trap errors with On Error and clear them, so on failure they fall back to a
' default without raising. HikitugiUserDataBefore must run before HikitugiUserDataAfter for the
' same table, because the second reads and then drops the Old copy that the first creates.
Imports System.IO
Imports System.Xml
Imports System.Globalization

Imports LpCombineData2016.mdlMain

Module mdlProc

    '''' <summary>
    '''' Win9X/XP/Vista対応。Windowsフォルダを取得する関数
    '''' </summary>
    '''' <returns>Windowsフォルダパス終端にYenを付加</returns>
    Friend Function GetPathWindows() As [String]
        ' Any exception moves on to the next line, and Err is cleared before the return, so the
        ' caller never sees an error from this lookup.
        On Error Resume Next
        Dim sRet As [String] = [Environment].ExpandEnvironmentVariables("%SystemRoot%")
        ' ExpandEnvironmentVariables returns the token unchanged when the variable is not defined,
        ' so comparing with the literal detects a missing variable.
        If sRet.Length = 0 OrElse sRet = "%SystemRoot%" Then
            sRet = [Environment].ExpandEnvironmentVariables("%windir%")
            If sRet.Length = 0 OrElse sRet = "%windir%" Then
                sRet = [Environment].GetFolderPath([Environment].SpecialFolder.System)
                ' Last resort: the parent of the System folder, e.g. "C:\Windows\System32" becomes
                ' "C:\Windows".
                sRet = sRet.Substring(0, sRet.LastIndexOf("\"))
            End If
        End If
        If Err.Number <> 0 Then Err.Clear()
        ' Callers can append a file or folder name directly because the result ends with a
        ' separator.
        Return AddYenMark(sRet)
    End Function

    '''' <summary>
    '''' Win9X/XP/Vista対応。System32フォルダを取得する関数
    '''' </summary>
    '''' <returns>Windowsフォルダパス終端にYenを付加</returns>
    Friend Function GetPathWindowsSys() As [String]
        On Error Resume Next
        Dim sRet As [String] = [Environment].GetFolderPath([Environment].SpecialFolder.System)
        If Err.Number <> 0 Then Err.Clear()
        Return AddYenMark(sRet)
    End Function

    '''' <summary>
    '''' YenMark付加プロシジャー
    '''' </summary>
    '''' <param name="sPath">付加対象のPath</param>
    '''' <returns>付加したPath</returns>
    Friend Function AddYenMark(ByVal sPath As [String]) As [String]
        On Error Resume Next
        ' ThatsNull turns Nothing or DBNull into "", and RTrim drops trailing blanks, so a blank
        ' input returns "" with no separator added.
        sPath = RTrim(ThatsNull(sPath))
        Dim sRet As [String] = sPath
        If sPath.Length > 0 Then
            ' Either slash counts as a separator, so "C:\Data/" is kept as it is, while "C:\Data"
            ' becomes "C:\Data\".
            If Right(sPath, 1) = "\" Or Right(sPath, 1) = "/" Then
                sRet = sPath
            Else
                sRet = sPath + "\"
            End If
        End If
        If Err.Number <> 0 Then Err.Clear()
        Return sRet
    End Function

    '''' <summary>
    '''' YenMark除去プロシジャー
    '''' </summary>
    '''' <param name="sPath">除去対象のPath</param>
    '''' <returns>除去したPath</returns>
    Friend Function DeleteYenMark(ByVal sPath As [String]) As [String]
        On Error Resume Next
        sPath = RTrim(ThatsNull(sPath))
        Dim sRet As [String] = sPath
        If sPath.Length > 0 Then
            If Right(sPath, 1) = "\" Or Right(sPath, 1) = "/" Then
                ' Only one trailing separator is removed: "C:\Data\" gives "C:\Data", "C:\" gives
                ' "C:", and "C:\Data\\" gives "C:\Data\".
                sRet = Left(sPath, Len(sPath) - 1)
            Else
                sRet = sPath
            End If
        End If
        If Err.Number <> 0 Then Err.Clear()
        Return sRet
    End Function

    ''' <summary>
    ''' Converts any value to text for string handling; Nothing and DBNull give "", and a ToString
    ''' that throws also gives "".
    ''' </summary>
    Friend Function ThatsNull(ByVal vValue As Object) As String
        Dim sRet As String
        Try
            If vValue Is Nothing OrElse IsDBNull(vValue) Then
                Return ""
            End If
            sRet = vValue.ToString()
        Catch ex As Exception
            sRet = ""
            Err.Clear()
        End Try
        Return sRet
    End Function

    Friend Function ThatsNullNum(ByVal vValue As Object) As Decimal
        Dim dRet As Decimal = 0
        Try
            ' IsNumeric screens out Nothing, DBNull and text such as "abc", which all give 0;
            ' "12.5" gives 12.5, and a value too large for Decimal is caught and also gives 0.
            If Not IsNumeric(vValue) Then
                Return 0
            End If
            dRet = CDec(vValue)
        Catch ex As Exception
            dRet = 0
            Err.Clear()
        End Try
        Return dRet
    End Function

    Friend Function ThatsNullInt(ByVal vValue As Object) As Integer
        Dim iRet As Integer = 0
        Try
            If Not IsNumeric(vValue) Then
                Return 0
            End If
            ' Int floors before CInt, so 3.7 gives 3 and -3.7 gives -4; a value outside the
            ' Integer range overflows and is caught as 0.
            iRet = CInt(Int(vValue))
        Catch ex As Exception
            iRet = 0
            Err.Clear()
        End Try
        Return iRet
    End Function

    ''' <summary>
    ''' Checks run in a fixed order: Nothing or DBNull give bInitValue, a real Boolean is returned
    ''' as is, the words true and false are matched in any case, and anything else goes to CBool.
    ''' </summary>
    Friend Function ThatsNullBln(ByVal vValue As Object, Optional ByVal bInitValue As Boolean = False) As Boolean
        Dim bRet As Boolean
        Try
            If vValue Is Nothing Then
                Return bInitValue
            End If
            If IsDBNull(vValue) Then
                Return bInitValue
            End If
            If vValue.GetType() Is Type.GetType("System.Boolean") Then
                Return CBool(vValue)
            End If
            If ThatsNull(vValue).ToUpper(CultureInfo.CurrentCulture) = "TRUE" Then
                Return True
            End If
            If ThatsNull(vValue).ToUpper(CultureInfo.CurrentCulture) = "FALSE" Then
                Return False
            End If
            ' CBool turns numbers into False for zero and True otherwise; text such as "yes" makes
            ' CBool throw, and the catch returns bInitValue.
            bRet = CBool(vValue)
        Catch ex As Exception
            bRet = bInitValue
            Err.Clear()
        End Try
        Return bRet
    End Function

    Friend Function FormatVersion(ByVal sVersion As String) As Integer
        Dim sChar As String
        Dim i As Integer
        Dim iPos As Integer
        Dim iVers(3) As Integer
        Dim sNum As String = ""
        On Error Resume Next
        iPos = 0
        ' Len of Nothing is 0, so a null version skips the loop and yields 0.
        For i = 1 To Len(sVersion)
            sChar = Mid(sVersion, i, 1)
            Select Case sChar
                Case "0" To "9"
                    sNum = sNum & sChar
                ' A dot or comma closes the current part; an empty part, as in "1..3", leaves that
                ' slot at 0.
                Case ".", ","
                    If sNum.Length > 0 Then iVers(iPos) = CInt(sNum)
                    sNum = ""
                    iPos = iPos + 1
                ' A semicolon ends parsing, so "1,2;x" gives 1020000.
                Case ";"
                    Exit For
            End Select
        Next
        ' Stores the trailing part, which has no separator after it.
        If sNum.Length > 0 Then iVers(iPos) = CInt(sNum)
        FormatVersion = CInt(Format(iVers(0), "0000") & Format(iVers(1), "00") & Format(iVers(2), "00") & Format(iVers(3), "00"))
        If Err.Number <> 0 Then Err.Clear()
    End Function

    ''' <summary>
    ''' Returns the folder part of a path without its trailing separator, or the whole input when it
    ''' has no separator.
    ''' </summary>
    Friend Function GetFilePath(ByRef sFileName As String) As String
        On Error Resume Next
        Dim sChar As String
        Dim i As Integer
        ' Scans from the end for the last separator; when the loop runs out, i is 0, and an empty
        ' string also leaves i at 0.
        For i = Len(sFileName) To 1 Step -1
            sChar = Mid(sFileName, i, 1)
            Select Case sChar
                Case "\"
                    Exit For
                Case "/"
                    Exit For
            End Select
        Next
        Select Case i
            Case Is < 1
                GetFilePath = sFileName
            ' A separator at position 3 is kept, so a drive root stays a root: "C:\file.txt" gives
            ' "C:\", while "C:\a\b.txt" gives "C:\a".
            Case 3
                GetFilePath = Left(sFileName, i)
            Case Else
                GetFilePath = Left(sFileName, i - 1)
        End Select
        If Err.Number <> 0 Then Err.Clear()
    End Function

    Friend Function GetFileName(ByRef sFileName As String) As String
        On Error Resume Next
        Dim sChar As String
        Dim i As Integer
        For i = Len(sFileName) To 1 Step -1
            sChar = Mid(sFileName, i, 1)
            Select Case sChar
                Case "\"
                    Exit For
                Case "/"
                    Exit For
            End Select
        Next
        Select Case i
            Case Is < 1
                GetFileName = sFileName
            Case Else
                ' Takes everything after the last separator: "C:\a\b.txt" gives "b.txt", and a
                ' path ending in a separator gives "".
                GetFileName = Right(sFileName, Len(sFileName) - i)
        End Select
        If Err.Number <> 0 Then Err.Clear()
    End Function

    ''' <summary>
    ''' Copies the files that match the name pattern in sMotoFileFullName (e.g. a wildcard such as
    ''' "*.dll") into sSakiFileFullDir, and with bSubDir repeats the same pattern in each subfolder.
    ''' sSakiFileFullDir is joined directly to file names, so it must end with a separator.
    ''' </summary>
    Friend Sub MultiFileCopy(ByVal sMotoFileFullName As String, ByVal sSakiFileFullDir As String, ByVal bSubDir As Boolean, Optional ByVal bShowMessage As Boolean = True)
        On Error Resume Next
        If Not Directory.Exists(sSakiFileFullDir) Then
            Directory.CreateDirectory(sSakiFileFullDir)
        End If
        Dim i As Integer
        Dim iDirCount As Integer
        Dim sFiles() As String
        Dim sMotoDir As String = GetFilePath(sMotoFileFullName)
        sMotoDir = AddYenMark(sMotoDir)
        Dim sMotoFile As String = GetFileName(sMotoFileFullName)
        Dim sSubMoto(0) As String
        Dim sSubSaki(0) As String
        iDirCount = 0
        ' Every plain file already in the destination is deleted before copying, so the
        ' destination holds only this run's files; subfolders are not touched.
        sFiles = Directory.GetFiles(sSakiFileFullDir)
        Dim ii As Integer
        Dim jj As Integer
        Dim sName As String
        Dim kk As Integer
        Dim sDirName As String
        If sFiles IsNot Nothing Then
            For ii = 0 To sFiles.GetUpperBound(0)
                If sFiles(ii) <> "." And sFiles(ii) <> ".." Then
                    If Not Directory.Exists(sFiles(ii)) Then
                        File.Delete(sFiles(ii))
                    End If
                End If
            Next
            sFiles = Nothing
        End If
        ' The name part of the source path is used as the search pattern inside its folder.
        sFiles = Directory.GetFiles(sMotoDir, sMotoFile)
        If sFiles IsNot Nothing Then
            For jj = 0 To sFiles.GetUpperBound(0)
                sName = GetFileName(sFiles(jj))
                ' A file is skipped when a folder of the same name exists at the destination.
                If Not Directory.Exists(sSakiFileFullDir & sName) Then
                    If bShowMessage Then
                        ' Progress is shown on frmCombine3's label, and Refresh repaints it while
                        ' the copy loop is still running.
                        frmCombine3.lbl1.Text = sFiles(jj) & "をインストール中..."
                        frmCombine3.Refresh()
                    End If
                    ' Overwrite is True, so a file with the same name is replaced.
                    File.Copy(sMotoDir & sName, sSakiFileFullDir & sName, True)
                End If
            Next
        End If
        sFiles = Nothing
        If bSubDir Then
            sFiles = Directory.GetDirectories(sMotoDir)
            If sFiles IsNot Nothing Then
                For kk = 0 To sFiles.GetUpperBound(0)
                    sDirName = GetFileName(sFiles(kk))
                    If Not Directory.Exists(sSakiFileFullDir & sFiles(kk)) Then
                        ' Each pending subfolder pair is stored first, and then the arrays grow by
                        ' one, so the last slot is always empty; with no subfolders the arrays
                        ' keep a single empty slot.
                        sSubMoto(iDirCount) = sMotoDir & AddYenMark(sDirName) & sMotoFile
                        sSubSaki(iDirCount) = sSakiFileFullDir & AddYenMark(sDirName)
                        ReDim Preserve sSubMoto(iDirCount + 1)
                        ReDim Preserve sSubSaki(iDirCount + 1)
                        iDirCount = iDirCount + 1
                    End If
                Next
            End If
            sFiles = Nothing
            ' Stops at UBound - 1 to skip the empty trailing slot; each call creates its
            ' destination subfolder and carries the same pattern and flags down.
            For i = 0 To UBound(sSubMoto) - 1
                MultiFileCopy(sSubMoto(i), sSubSaki(i), bSubDir, bShowMessage)
            Next
        End If
        sSubMoto = Nothing
        sSubSaki = Nothing
        ' Under Resume Next a failed copy does not stop the loop; only the last error at this
        ' level is shown, once, after all the work.
        If Err.Number <> 0 Then
            MsgBox(Err.Description, MsgBoxStyle.OkOnly, "エラーメッセージ")
            Err.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Deletes every file under the folder tree, depth first by level; only files are removed, and
    ''' the folders themselves remain.
    ''' </summary>
    Friend Sub MultiRmDir(ByVal sSakiFileFullDir As String)
        On Error Resume Next
        If Not Directory.Exists(sSakiFileFullDir) Then
            Exit Sub
        End If
        Dim i As Integer
        Dim iDirCount As Integer
        Dim sDirs() As String
        Dim sFiles() As String
        Dim sSubDirs(0) As String
        iDirCount = 0
        ' Subfolders are gathered before this level's files are deleted, using the same
        ' grow-by-one array as MultiFileCopy.
        sDirs = Directory.GetDirectories(sSakiFileFullDir)
        Dim ii As Integer
        Dim jj As Integer
        For ii = 0 To sDirs.GetUpperBound(0)
            If Directory.Exists(sDirs(ii)) Then
                sSubDirs(iDirCount) = AddYenMark(sDirs(ii))
                ReDim Preserve sSubDirs(iDirCount + 1)
                iDirCount = iDirCount + 1
            End If
        Next
        sDirs = Nothing
        sFiles = Directory.GetFiles(sSakiFileFullDir)
        For jj = 0 To sFiles.GetUpperBound(0)
            If File.Exists(sFiles(jj)) Then
                File.Delete(sFiles(jj))
            End If
        Next
        sFiles = Nothing
        ' The recursion runs after this level's files are gone; UBound - 1 skips the empty
        ' trailing slot.
        For i = 0 To UBound(sSubDirs) - 1
            MultiRmDir(sSubDirs(i))
        Next
        sSubDirs = Nothing
        If Err.Number <> 0 Then
            MsgBox(Err.Description, MsgBoxStyle.OkOnly, "エラーメッセージ")
            Err.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Replaces every occurrence of sFind in sText with sReplacement. For example, ("a$(X)b",
    ''' "$(X)", "C") gives "aCb".
    ''' </summary>
    Friend Function GS_Tikan(ByRef sText As String, ByRef sFind As String, ByRef sReplacement As String) As String
        Dim iPos As Integer
        Dim sLeft As String
        Dim sWork As String = sText
        iPos = 1
        ' InStr is 1-based and returns 0 when nothing is found, which ends the loop.
        iPos = InStr(iPos, sText, sFind)
        While iPos <> 0
            sLeft = Left(sWork, iPos - 1)
            ' The right part keeps what follows the match: total length minus the (iPos - 1)
            ' characters before it minus the match length.
            Dim sRight As String = Right(sWork, Len(sWork) - iPos - Len(sFind) + 1)
            sWork = sLeft + sReplacement + sRight
            ' The search restarts at the start of the inserted text in the rebuilt string. For
            ' example, "x-y-z" with "-" replaced by "+" becomes "x+y-z", and the next search from
            ' position 2 finds the second dash at 4.
            iPos = InStr(iPos, sWork, sFind)
        End While
        Return sWork
    End Function

    ''' <summary>
    ''' Splits a command line into arguments and keeps spaces inside double quotes as part of an
    ''' argument.
    ''' </summary>
    Friend Function GS_CommandArray(ByRef sCommand As String) As String()
        Dim iQuote As Integer
        On Error GoTo L0
        Dim sChar As String
        Dim i As Integer
        Dim iIdx As Integer
        Dim sRet(0) As String
        ' With no quotes, this is a plain split on single spaces, so two spaces in a row produce
        ' an empty entry.
        If InStr(sCommand, """") = 0 Then
            sRet = Split(sCommand, " ")
            Return sRet
        End If
        iIdx = -1
        For i = 1 To Len(sCommand)
            sChar = Mid(sCommand, i, 1)
            Select Case sChar
                ' Each odd-numbered quote opens a new element; each even-numbered quote closes it.
                ' For example, "a b" "c" gives {a b, c}.
                Case """"
                    iQuote = iQuote + 1
                    If iQuote Mod 2 = 1 Then
                        iIdx = iIdx + 1
                        ReDim Preserve sRet(iIdx)
                    End If
                ' A space is kept only inside quotes; a space outside quotes is dropped.
                Case " "
                    If iQuote Mod 2 = 1 Then
                        sRet(iIdx) = sRet(iIdx) & sChar
                    End If
                ' Other characters go to the most recently opened element even outside quotes, so
                ' "x" y gives a single element xy.
                Case Else
                    sRet(iIdx) = sRet(iIdx) & sChar
            End Select
        Next
        Return sRet
' Reached on an error, such as text before the first quote, where index -1 is used; no value is
' assigned, so Nothing is returned.
L0:
        Err.Clear()
    End Function

    Friend Sub MakeShortCut(ByVal sExePath As String, ByVal sLinkPath As String, ByVal sLinkName As String)
        On Error Resume Next
        ' The Windows Script Host shell object is created by late binding; if creation fails,
        ' Resume Next leaves oShell as Nothing and the Else branch runs.
        Dim oShell As Object = CreateObject("WScript.Shell")
        If oShell IsNot Nothing Then
            Dim oLink As Object
            ' The shortcut file is "<sLinkPath>\<sLinkName>.lnk"; AddYenMark makes sure a
            ' separator sits between folder and name.
            oLink = oShell.CreateShortcut(AddYenMark(sLinkPath) & sLinkName & ".lnk")
            oLink.TargetPath = sExePath
            ' ",0" selects the first icon embedded in the target executable.
            oLink.IconLocation = sExePath & ",0"
            oLink.Save()
            oLink = Nothing
            oShell = Nothing
        Else
            MakeShortCut2(sExePath, sLinkPath, sLinkName)
        End If
        If Err.Number <> 0 Then Err.Clear()
    End Sub

    Friend Sub MakeShortCut2(ByVal sExePath As String, ByVal sLinkPath As String, ByVal sLinkName As String)
    End Sub

    '''' <summary>
    '''' 統合データからの相対パスを実パスに復元する
    '''' </summary>
    Friend Function ToRealPath(ByRef sFancyPath As String) As [String]
        ' Expands the placeholders $(AppPath), $(WinPath) and $(WinSysPath) stored in the combined
        ' data into real folders. For example, "$(AppPath)\Data" with gsAppPath "C:\App\" gives
        ' "C:\App\Data\".
        On Error Resume Next
        Dim sPath As [String] = sFancyPath
        Dim sRet As String
        ' Each folder has its trailing separator removed before substitution, so a stored
        ' "$(AppPath)\Data" does not end up with a doubled backslash.
        sPath = GS_Tikan(sPath, "$(AppPath)", DeleteYenMark(gsAppPath))
        sPath = GS_Tikan(sPath, "$(WinPath)", DeleteYenMark(GetPathWindows()))
        sPath = GS_Tikan(sPath, "$(WinSysPath)", DeleteYenMark(GetPathWindowsSys()))
        ' The result always ends with a separator unless it is empty.
        sRet = AddYenMark(sPath)
        If Err.Number <> 0 Then Err.Clear()
        Return sRet
    End Function

    '''' <summary>
    '''' リンクテーブル(クリ)をコピー(テーブル作成)するプロシジャー
    '''' </summary>
    '''' <param name="clsDbSource">ソース側</param>
    '''' <param name="clsDbTarget">データ用テーブル作成先</param>
    '''' <param name="sTableName">テーブル名</param>
    Friend Sub MakeTableAndCopy(ByRef clsDbSource As ClassHandleDatabase, ByRef clsDbTarget As ClassHandleDatabase, ByVal sTableName As String)
        On Error Resume Next

        ' gclsHandleDao.CloneTable is given both connection paths before CopyTable, which copies
        ' rows only if the table exists on both sides.
        gclsHandleDao.CloneTable(clsDbSource.ConnectionPath, clsDbTarget.ConnectionPath, sTableName, sTableName)
        CopyTable(clsDbSource, clsDbTarget, sTableName, "", "")
        If Err.Number <> 0 Then Err.Clear()
    End Sub

    '''' <summary>
    '''' リンクテーブル(クリ)をコピー(テーブル作成)するプロシジャー
    '''' </summary>
    '''' <param name="clsDbSource">ソース側</param>
    '''' <param name="clsDbTarget">データ用テーブル作成先</param>
    '''' <param name="sSourceTableName">ソーステーブル名</param>
    '''' <param name="sTargetTableName">ディスティネーションテーブル名</param>
    Friend Sub MakeTableAndCopy2(ByRef clsDbSource As ClassHandleDatabase, ByRef clsDbTarget As ClassHandleDatabase, ByVal sSourceTableName As String, ByVal sTargetTableName As String)
        On Error Resume Next
        gclsHandleDao.CloneTable(clsDbSource.ConnectionPath, clsDbTarget.ConnectionPath, sSourceTableName, sTargetTableName)
        ' Joining the names as "source,target" is the form CopyTable splits to tell the two tables
        ' apart.
        CopyTable(clsDbSource, clsDbTarget, sSourceTableName + "," + sTargetTableName, "", "")
        If Err.Number <> 0 Then Err.Clear()
    End Sub

    '''' <summary>
    '''' リンクテーブル(クリ)をコピー(データを転記のみ)するプロシジャー
    '''' </summary>
    '''' <param name="clsDbSource">ソース側</param>
    '''' <param name="clsDbTarget">転記先</param>
    '''' <param name="sTable">テーブル名</param>
    '''' <param name="sWhere">Where文</param>
    '''' <param name="sKey">キー一覧</param>
    Friend Sub CopyTable(ByRef clsDbSource As ClassHandleDatabase, ByRef clsDbTarget As ClassHandleDatabase, ByRef sTable As String, ByRef sWhere As String, ByRef sKey As String)
        ' Replaces target rows with rows from the source table. If sKey is given, the rows to
        ' delete are found by matching key values; if not, they are found by sWhere alone. Then
        ' the linked rows that pass sWhere are inserted.
        Dim sJoin As String = ""
        Dim sFieldLists(1) As String
        Dim ii As Integer
        Dim sTables() As String
        Dim iCount As Integer
        Dim sKeys() As String

        On Error GoTo L1
        '0=Source 1=Target
        If InStr(sTable, ",") <> 0 Then
            sTables = Split(sTable, ",")
        Else
            ReDim sTables(1)
            sTables(0) = sTable
            sTables(1) = sTable
        End If
        ' The routine exits quietly, with nothing changed and no link made, when either table is
        ' missing.
        If Not clsDbSource.IsExistTable(sTables(0)) Then Exit Sub
        If Not clsDbTarget.IsExistTable(sTables(1)) Then Exit Sub
        ' This call waits until LinkHikitugi appears in the target, so every later statement runs
        ' only on the target connection.
        MakeLinkTable(clsDbSource, clsDbTarget, sTables(0), "LinkHikitugi")

        If (Len(Trim(sWhere)) > 0) Then
            ' A bare condition gets a "WHERE " prefix. sWhere is ByRef, so the caller's variable
            ' is changed as well.
            If UCase(Left(sWhere, 6)) <> "WHERE " Then sWhere = "WHERE " + sWhere
        End If

        'フィールドリストを作成、件数かぞえる
        Using dt2 As DataTable = clsDbTarget.DataTable("SELECT * FROM " + sTables(1) + ";") '構造のため
            Using dt3 As DataTable = clsDbTarget.DataTable("SELECT * FROM LinkHikitugi " + sWhere + ";") '引き継ぎデータ明細集合
                GetFieldList("", "LinkHikitugi", dt2, dt3, sFieldLists(0), sFieldLists(1))
                iCount = dt3.Rows.Count
            End Using
        End Using

        ' When no linked rows pass the filter, nothing is deleted or inserted, and the link is
        ' still dropped.
        If iCount <> 0 Then
            If sKey.Length > 0 Then
                sKeys = Split(sKey, ",")
                For ii = 0 To UBound(sKeys)
                    If Len(sJoin) = 0 Then
                        ' Builds one equality per key. For example, keys "A,B" on table T give
                        ' ([T].[A]=[LinkHikitugi].[A]) AND ([T].[B]=[LinkHikitugi].[B]).
                        sJoin = "([" + sTables(1) + "].[" + sKeys(ii) + "]=[LinkHikitugi].[" + sKeys(ii) + "])"
                    Else
                        sJoin = sJoin + " AND ([" + sTables(1) + "].[" + sKeys(ii) + "]=[LinkHikitugi].[" + sKeys(ii) + "])"
                    End If
                Next
            End If

            ' With no keys, sWhere is applied to the target table itself, so the column names in
            ' the condition must exist there.
            If Len(sJoin) = 0 Then
                clsDbTarget.Execute("DELETE * FROM [" + sTables(1) + "] " + sWhere + ";")
            ElseIf sKey.IndexOf(",") = -1 Then
                Dim sInWhere As String
                sInWhere = " [" + sTables(1) + "].[" + sKey + "] IN (SELECT [" + sKey + "] FROM LinkHikitugi)"
                If Len(Trim(sWhere)) = 0 Then
                    sInWhere = "WHERE" + sInWhere
                Else
                    sInWhere = sWhere + " AND" + sInWhere
                End If
                clsDbTarget.Execute("DELETE [" + sTables(1) + "].* FROM [" + sTables(1) + "] " + sInWhere + ";")
            Else
                ' Several keys use a join delete; MS_WhereNormalize qualifies the key names in
                ' sWhere with LinkHikitugi so they are not ambiguous in the join.
                clsDbTarget.Execute("DELETE [" + sTables(1) + "].* FROM [" + sTables(1) + "] INNER JOIN [LinkHikitugi] ON " + sJoin + " " + MS_WhereNormalize(sWhere, "LinkHikitugi", sKey) + ";")
            End If

            ' "*" means every target column matched the same position in the link, so the INSERT
            ' needs no column list.
            If sFieldLists(0) = "*" Then
                clsDbTarget.Execute("INSERT INTO [" + sTables(1) + "] SELECT " + sFieldLists(1) + " FROM [LinkHikitugi] " + sWhere + ";")
            Else
                clsDbTarget.Execute("INSERT INTO [" + sTables(1) + "] (" + sFieldLists(0) + ") SELECT " + sFieldLists(1) + " FROM [LinkHikitugi] " + sWhere + ";")
            End If
        End If

        ' The temporary link is dropped so the next transfer can create it again under the same
        ' name.
        If clsDbTarget.IsExistTable("LinkHikitugi") Then clsDbTarget.Execute("DROP Table LinkHikitugi;")
' Errors raised anywhere above jump here, past the drop, and are cleared, so the caller gets no
' failure signal.
L1:
        If Err.Number <> 0 Then Err.Clear() 'エラーは消す
    End Sub

    '''' <summary>
    '''' リンクテーブルにオートナンバー付で複数レコードをコピー(データを転記のみ)するプロシジャー
    '''' </summary>
    '''' <param name="clsDbSource">ソース側</param>
    '''' <param name="clsDbTarget">転記先</param>
    '''' <param name="sTable">テーブル名</param>
    '''' <param name="sWhere">Where文</param>
    Friend Sub CopyTableCriInd(ByRef clsDbSource As ClassHandleDatabase, ByRef clsDbTarget As ClassHandleDatabase, ByRef sTable As String, ByRef sWhere As String)
        ' Like CopyTable but for a table with an ID column. Target rows that pass sWhere are
        ' deleted, and the linked rows are inserted with their IDs moved into a new block of 10000
        ' numbers.
        Dim iCount As Integer
        Dim iIDShift As Integer
        Dim iidOffset As Integer
        Dim iidFirst As Integer
        Dim sFieldLists(1) As String
        Dim sFieldListZ As String = ""

        On Error GoTo L1

        If (Not clsDbSource.IsExistTable(sTable)) Then Exit Sub
        If (Not clsDbTarget.IsExistTable(sTable)) Then Exit Sub
        MakeLinkTable(clsDbSource, clsDbTarget, sTable, "LinkHikitugi")

        If (Len(Trim(sWhere)) > 0) Then
            If UCase(Left(sWhere, 6)) <> "WHERE " Then sWhere = "WHERE " + sWhere
        End If

        Dim ii As Integer
        ' Builds a bracketed list of every linked column, for example ,[ID],[Name]; the leading
        ' comma is cut off just below.
        Using dtLink As DataTable = clsDbTarget.DataTable("SELECT * FROM LinkHikitugi;")
            For ii = 0 To dtLink.Columns.Count - 1
                sFieldListZ = sFieldListZ + ",[" + dtLink.Columns(ii).Caption + "]"
            Next
        End Using
        sFieldListZ = sFieldListZ.Substring(1, sFieldListZ.Length - 1)

        ' The ID is selected twice, the first time as IDDUMMY. This moves every following column
        ' one place, so when an ID column exists, GetFieldList cannot pair all columns by
        ' position, returns explicit lists, and the source list contains LinkHikitugi.[ID] for the
        ' shift below.
        sFieldListZ = Replace(sFieldListZ, "[ID]", "[ID] AS [IDDUMMY],[ID]", 1, -1)

        Using dt2 As DataTable = clsDbTarget.DataTable("SELECT * FROM " & sTable & ";") '構造のため
            Using dt3 As DataTable = clsDbTarget.DataTable("SELECT " + sFieldListZ + " FROM LinkHikitugi " + sWhere + ";") '引き継ぎデータ明細集合
                GetFieldList("", "LinkHikitugi", dt2, dt3, sFieldLists(0), sFieldLists(1))
                iCount = dt3.Rows.Count
            End Using
        End Using

        If iCount <> 0 Then
            ' The delete runs before the maximum is read, so removed rows do not count toward the
            ' new ID block.
            clsDbTarget.Execute("DELETE * FROM [" + sTable + "] " + sWhere + ";")

            iidFirst = clsDbTarget.ExecuteScalarInteger("SELECT MAX([ID]) FROM " + sTable + ";")
            ' Rounds down to a multiple of 10000, since Int floors the scaled value.
            iidFirst = Int(iidFirst * 0.0001) * 10000

            ' Uses the lowest ID among the rows that will be copied, rounded down the same way.
            iidOffset = clsDbTarget.ExecuteScalarInteger("SELECT MIN([ID]) FROM [LinkHikitugi] " + sWhere + ";")
            iidOffset = Int(iidOffset * 0.0001) * 10000
            ' Rebases the copied IDs into a fresh block of 10000 above the target's highest block.
            ' Example: target MAX(ID) 23456 gives 20000, link MIN(ID) 10005 gives 10000, so
            ' iIDShift = 20000 - 10000 + 10000 = 20000 and source ID 10005 is inserted as 30005.
            iIDShift = iidFirst - iidOffset + 10000

            ' The shift is zero only when the linked IDs already start one block above the
            ' target's highest block.
            If iIDShift <> 0 Then
                ' Appends the offset to the source ID expression, e.g. LinkHikitugi.[ID] becomes
                ' LinkHikitugi.[ID]+20000; [ID1] is not affected because the match includes the
                ' closing bracket.
                sFieldLists(1) = Replace(sFieldLists(1), "LinkHikitugi.[ID]", "LinkHikitugi.[ID]+" + iIDShift.ToString)
            End If

            If sFieldLists(0) = "*" Then
                clsDbTarget.Execute("INSERT INTO [" + sTable + "] SELECT " + sFieldLists(1) + " FROM [LinkHikitugi] " + sWhere + ";")
            Else
                clsDbTarget.Execute("INSERT INTO [" + sTable + "] (" + sFieldLists(0) + ") SELECT " + sFieldLists(1) + " FROM [LinkHikitugi] " + sWhere + ";")
            End If
        End If

        If clsDbTarget.IsExistTable("LinkHikitugi") Then clsDbTarget.Execute("DROP Table LinkHikitugi;")
L1:
        If Err.Number <> 0 Then Err.Clear() 'エラーは消す
    End Sub

    ''' <summary>
    ''' Pairs dt1's columns with dt2's by caption, ignoring case. It returns two comma lists of
    ''' matched captions, or "*" when the layouts line up; dt1 columns with no match are left out of
    ''' both lists.
    ''' </summary>
    Private Sub GetFieldList(ByVal dt1 As DataTable, ByVal dt2 As DataTable, ByRef spFieldList1 As String, ByRef spFieldList2 As String)
        Dim ii As Integer
        Dim jj As Integer
        Dim iCount As Integer

        On Error GoTo L0

        spFieldList1 = ""
        spFieldList2 = ""

        For ii = 0 To dt1.Columns.Count - 1
            For jj = 0 To dt2.Columns.Count - 1
                ' Exit For leaves jj at the matching index; if no caption matches, jj ends at
                ' Columns.Count.
                If UCase(dt1.Columns(ii).Caption) = UCase(dt2.Columns(jj).Caption) Then 'フィールド名が同一ならそのまま
                    Exit For
                End If
                If UCase(dt1.Columns(ii).Caption) = UCase(dt2.Columns(jj).Caption) + "1" And Right(dt1.Columns(ii).Caption, 1) <> "1" Then
                    Exit For
                End If
                If UCase(dt1.Columns(ii).Caption) + "1" = UCase(dt2.Columns(jj).Caption) And Right(dt2.Columns(jj).Caption, 1) <> "1" Then
                    Exit For
                End If
            Next jj
            ' jj within range means a matching dt2 column was found.
            If jj <= dt2.Columns.Count - 1 Then 'このフイールド共通
                'あるので
                If ii = jj Then 'フィールド位置が同じ
                    iCount = iCount + 1
                End If
                If Len(spFieldList1) = 0 Then
                    spFieldList1 = dt1.Columns(ii).Caption
                Else
                    spFieldList1 = spFieldList1 + "," + dt1.Columns(ii).Caption
                End If
                If Len(spFieldList2) = 0 Then
                    spFieldList2 = dt2.Columns(jj).Caption
                Else
                    spFieldList2 = spFieldList2 + "," + dt2.Columns(jj).Caption
                End If

            End If
        Next ii
        ' Every dt1 column matched at the same index: the dt1 list becomes "*", and the dt2 list
        ' becomes "*" only if dt2 has no extra columns. For example, dt1 (A,B) and dt2 (A,B,C)
        ' give "*" and "A,B".
        If iCount = dt1.Columns.Count Then
            ' 双方とも全てのフィールドが同じ位置にあるんで"*"
            spFieldList1 = "*"
            If dt1.Columns.Count = dt2.Columns.Count Then
                ' 双方ともフィールド数が同じであれば
                ' 列が完全に一致してるんで"*"
                spFieldList2 = "*"
            End If
        End If
        Exit Sub
' Any error falls back to "*" for both lists, which makes callers use a plain INSERT ... SELECT *.
L0:
        spFieldList1 = "*"
        spFieldList2 = "*"
        Err.Clear()

    End Sub

    ''' <summary>
    ''' Same pairing as the four-argument overload, but names are bracketed and optionally qualified
    ''' by table. A Double target column fed from a Single source column is wrapped in CCur. For
    ''' example, qualifiers "" and "LinkHikitugi" give [A],[B] and
    ''' LinkHikitugi.[A],LinkHikitugi.[B].
    ''' </summary>
    Private Sub GetFieldList(ByVal sTable1 As String, ByVal sTable2 As String, ByVal dt1 As DataTable, ByVal dt2 As DataTable, ByRef spFieldList1 As String, ByRef spFieldList2 As String)
        Dim iCount As Integer
        Dim bCCur As Boolean
        Dim bAnyCCur As Boolean
        Dim ii As Integer
        Dim jj As Integer

        On Error GoTo L0

        spFieldList1 = ""
        spFieldList2 = ""
        bAnyCCur = False
        ' The dot is added only for a non-empty qualifier, so an empty one gives bare [Name].
        If Len(sTable1) <> 0 Then sTable1 += "."
        If Len(sTable2) <> 0 Then sTable2 += "."

        For ii = 0 To dt1.Columns.Count - 1
            For jj = 0 To dt2.Columns.Count - 1
                If UCase(dt1.Columns(ii).Caption) = UCase(dt2.Columns(jj).Caption) Then 'フィールド名が同一ならそのまま
                    Exit For
                End If
                If UCase(dt1.Columns(ii).Caption) = UCase(dt2.Columns(jj).Caption) + "1" And Right(dt1.Columns(ii).Caption, 1) <> "1" Then
                    Exit For
                End If
                If UCase(dt1.Columns(ii).Caption) + "1" = UCase(dt2.Columns(jj).Caption) And Right(dt2.Columns(jj).Caption, 1) <> "1" Then
                    Exit For
                End If
            Next jj
            If jj <= dt2.Columns.Count - 1 Then 'このフイールド共通
                If ii = jj Then 'フィールド位置が同じ
                    iCount = iCount + 1
                End If
                bCCur = False
                ' dt1 is the target layout and dt2 the source in every caller here, so this
                ' converts Single source values through Currency on their way into a Double
                ' column.
                If dt1.Columns(ii).DataType Is GetType(Double) And dt2.Columns(jj).DataType Is GetType(Single) Then
                    bAnyCCur = True
                    bCCur = True
                End If
                If Len(spFieldList1) = 0 Then
                    spFieldList1 = sTable1 + "[" + dt1.Columns(ii).Caption + "]"
                Else
                    spFieldList1 = spFieldList1 + "," + sTable1 + "[" + dt1.Columns(ii).Caption + "]"
                End If
                If Not bCCur Then
                    If Len(spFieldList2) = 0 Then
                        spFieldList2 = sTable2 + "[" + dt2.Columns(jj).Caption + "]"
                    Else
                        spFieldList2 = spFieldList2 + "," + sTable2 + "[" + dt2.Columns(jj).Caption + "]"
                    End If
                ElseIf Len(spFieldList2) = 0 Then
                    ' The CCur call is written into the SQL text, so the conversion is done by the
                    ' database engine during the INSERT ... SELECT.
                    spFieldList2 = "CCur(" + sTable2 + "[" + dt2.Columns(jj).Caption + "])"
                Else
                    spFieldList2 = spFieldList2 + ",CCur(" + sTable2 + "[" + dt2.Columns(jj).Caption + "])"
                End If
            End If
        Next ii
        ' A CCur conversion disables the "*" shortcut, because SELECT * would drop the conversion.
        If Not bAnyCCur AndAlso iCount = dt1.Columns.Count Then
            ' 双方とも全てのフィールドが同じ位置にあるんで"*"
            spFieldList1 = "*"
            If dt1.Columns.Count = dt2.Columns.Count Then
                spFieldList2 = "*"
            End If
        End If
        Exit Sub
' Any error falls back to "*" for both lists.
L0:
        spFieldList1 = "*"
        spFieldList2 = "*"
        Err.Clear()
    End Sub

    ''' <summary>
    ''' Prefixes each key name found in sWhere with sTable, so that the condition refers to that
    ''' table inside a join. For example, "WHERE Code=1" with table LinkHikitugi and key Code gives
    ''' "WHERE LinkHikitugi.Code=1".
    ''' </summary>
    Friend Function MS_WhereNormalize(ByRef sWhere As String, ByRef sTable As String, ByRef sKey As String) As String
        'フィールドシェアを抜き出す
        '.! 前であればなにもしない
        '   無い場合sTableをシェア
        Dim sWork As String
        Dim ii As Integer
        Dim iPos As Integer


        On Error GoTo L0

        sWork = sWhere

        ' sKey は データの項目と一致している事が前提となっている
        Dim sKeys() As String = Split(sKey, ",")
        For ii = 0 To UBound(sKeys) Step 1
            ' The key is searched for as a plain substring of the condition text.
            iPos = InStr(sWork, sKeys(ii))
            While iPos > 0
                ' A name already preceded by "." or "!" is taken as qualified and left unchanged.
                Select Case Mid(sWork, iPos - 1, 1)
                    Case "."
                    Case "!"
                    Case Else
                        sWork = Left(sWork, iPos - 1) & sTable & "." & Right(sWork, Len(sWork) - iPos + 1)
                        ' Moves iPos past the inserted prefix so the same occurrence is not
                        ' prefixed twice.
                        iPos = iPos + Len(sTable & ".")
                End Select
                iPos = InStr(iPos + 1, sWork, sKeys(ii))
            End While
        Next ii
        Return sWork
' On an error the original condition is returned unchanged.
L0:
        MS_WhereNormalize = sWhere
        Err.Clear()
    End Function

    ''' <summary>
    ''' Works like CopyTable, but the linked table is always the source table Cri, named LinkTemp in
    ''' the target; sTables(0) is used only for the existence check. SQL names are unbracketed, and
    ''' keys always use the join delete.
    ''' </summary>
    Friend Sub G_TableCopy(ByRef clsDbSource As ClassHandleDatabase, ByRef clsDbTarget As ClassHandleDatabase, ByRef sTable As String, ByRef sWhere As String, ByRef sKey As String)
        Dim sKeys() As String
        Dim sTables() As String
        Dim ii As Integer
        Dim iCount As Integer
        Dim sJoin As String = ""
        Dim sFieldLists(1) As String

        On Error GoTo L1

        '0=Source 1=Target
        If InStr(sTable, ",") <> 0 Then
            sTables = Split(sTable, ",")
        Else
            ReDim sTables(1)
            sTables(0) = sTable
            sTables(1) = sTable
        End If
        If Not clsDbSource.IsExistTable(sTables(0)) Then Exit Sub
        If Not clsDbTarget.IsExistTable(sTables(1)) Then Exit Sub
        MakeLinkTable(clsDbSource, clsDbTarget, "Cri", "LinkTemp")
        ' And evaluates both sides, which is harmless here because Left accepts strings shorter
        ' than 6 characters; sWhere is ByRef, so the caller's variable gets the prefix.
        If (Len(Trim(sWhere)) > 0) And (UCase(Left(sWhere, 6)) <> "WHERE ") Then sWhere = "WHERE " + sWhere

        'フィールドリストを作成、件数かぞえる
        Using dt2 As DataTable = clsDbTarget.DataTable("SELECT * FROM " + sTables(1) + ";") '構造のため
            Using dt3 As DataTable = clsDbTarget.DataTable("SELECT * FROM LinkTemp " + sWhere + ";") '引き継ぎデータ明細集合
                GetFieldList("", "LinkTemp", dt2, dt3, sFieldLists(0), sFieldLists(1))
                iCount = dt3.Rows.Count
            End Using
        End Using

        If iCount <> 0 Then
            If sKey.Length > 0 Then
                sKeys = Split(sKey, ",")
                For ii = 0 To UBound(sKeys)
                    If Len(sJoin) = 0 Then
                        ' For example, keys "A,B" on T give (T.A=LinkTemp.A) AND (T.B=LinkTemp.B).
                        sJoin = "(" + sTables(1) + "." + sKeys(ii) + "=LinkTemp." + sKeys(ii) + ")"
                    Else
                        sJoin = sJoin + " AND " + "(" + sTables(1) + "." + sKeys(ii) + "=LinkTemp." + sKeys(ii) + ")"
                    End If
                Next
            End If

            If Len(sJoin) = 0 Then
                clsDbTarget.Execute("DELETE * FROM " + sTables(1) + " " + sWhere + ";")
            Else
                ' The key names in the condition are qualified with LinkTemp so they are not
                ' ambiguous between the two joined tables.
                clsDbTarget.Execute("DELETE " + sTables(1) + ".* FROM " + sTables(1) + " INNER JOIN LinkTemp ON " + sJoin + " " + MS_WhereNormalize(sWhere, "LinkTemp", sKey) + ";")
            End If

            If sFieldLists(0) = "*" Then
                clsDbTarget.Execute("INSERT INTO " + sTables(1) + " SELECT " + sFieldLists(1) + " FROM LinkTemp " + sWhere + ";")
            Else
                clsDbTarget.Execute("INSERT INTO " + sTables(1) + " (" + sFieldLists(0) + ") SELECT " + sFieldLists(1) + " FROM LinkTemp " + sWhere + ";")
            End If
        End If

        ' Dropped without an existence check; errors jump past this drop to the label.
        clsDbTarget.Execute("DROP Table LinkTemp;")
L1:
        If Err.Number <> 0 Then Err.Clear()
    End Sub

    '''' <summary>
    '''' SQL(クリ)をコピー(データを転記のみ)するプロシジャー
    '''' </summary>
    '''' <param name="clsDbSource">ソース側</param>
    '''' <param name="clsDbTarget">転記先</param>
    '''' <param name="sTable">テーブル名</param>
    '''' <param name="sSqls">Sql文(配列)</param>
    Friend Sub CopyDbSql(ByRef clsDbSource As ClassHandleDatabase, ByRef clsDbTarget As ClassHandleDatabase, ByVal sTable As [String], ByVal ParamArray sSqls As [String]())
        ' Links the source table into the target as LinkHikitugi and runs the caller's statements
        ' in order on the target; the statements can read from LinkHikitugi. Empty strings are
        ' skipped.
        On Error GoTo L0
        Dim sTables() As [String]
        '0=Source 1=Target
        If InStr(sTable, ",") <> 0 Then
            sTables = Split(sTable, ",")
        Else
            ReDim sTables(1)
            sTables(0) = sTable
            sTables(1) = sTable
        End If
        If Not clsDbSource.IsExistTable(sTables(0)) Then Exit Sub
        If Not clsDbTarget.IsExistTable(sTables(1)) Then Exit Sub
        MakeLinkTable(clsDbSource, clsDbTarget, sTables(0), "LinkHikitugi")

        Dim sSql As [String]
        For Each sSql In sSqls
            If Len(sSql) <> 0 Then clsDbTarget.Execute(sSql)
        Next
        If clsDbTarget.IsExistTable("LinkHikitugi") Then clsDbTarget.Execute("DROP Table LinkHikitugi;")
' The first failing statement jumps here, so the rest of the statements and the drop are skipped.
L0:
        If Err.Number <> 0 Then Err.Clear() 'エラーは消す
    End Sub

    '''' <summary>
    '''' バックファイル作成プロシジャー
    '''' </summary>
    '''' <param name="sPath">ファイルパス</param>
    '''' <param name="bEraseSource">True の場合ファイル削除、False の場合コピーする</param>
    Friend Sub MakeBackupFile(ByVal sPath As [String], ByVal bEraseSource As Boolean)
        ' Makes a one-time backup next to the file: the name up to its first dot, then gsToday,
        ' then ".old". For example, "data.mdb" becomes "data" & gsToday & ".old", and "a.b.mdb"
        ' becomes "a" & gsToday & ".old".
        On Error Resume Next
        Dim i As Integer = InStrRev(sPath, "\")
        ' A path without a backslash is ignored.
        If i = 0 Then Exit Sub
        Dim sDir As [String] = Left(sPath, i)
        Dim sFile As [String] = Mid(sPath, i + 1)
        i = InStr(sFile, ".")
        Dim sOldFile As [String]
        If i <= 0 Then
            sOldFile = sFile & gsToday & ".old"
        Else
            sOldFile = Left(sFile, i - 1) & gsToday & ".old"
        End If
        ' An existing backup with the same name is never replaced, so there is at most one backup
        ' per gsToday value.
        If Not File.Exists(sDir & sOldFile) Then
            If File.Exists(sDir & sFile) Then
                If Not bEraseSource Then
                    Call File.Copy(sDir & sFile, sDir & sOldFile, True)
                Else
                    ' With bEraseSource, Rename moves the file, so the original name no longer
                    ' exists afterward.
                    Call Rename(sDir & sFile, sDir & sOldFile)
                End If
            End If
        End If
        If Err.Number <> 0 Then Err.Clear()
    End Sub

    Friend Sub HikitugiUserDataBefore(ByRef clsDbSource As ClassHandleDatabase, ByRef clsDbTarget As ClassHandleDatabase, ByVal sTableName As String)
        ' Makes "<table>Old" in the target from the source table's definition and fills it with
        ' the target's current rows; WHERE 1 keeps every row. Call this before the table is
        ' refreshed.
        gclsHandleDao.CloneTable(clsDbSource.ConnectionPath, clsDbTarget.ConnectionPath, sTableName, sTableName + "Old")
        ' There is no error handler here, so an exception raised by CloneTable or Execute goes to
        ' the caller.
        clsDbTarget.Execute("INSERT INTO " + sTableName + "Old SELECT * FROM " + sTableName + " WHERE 1;")
    End Sub

    Friend Sub HikitugiUserDataAfter(ByRef clsDbSource As ClassHandleDatabase, ByRef clsDbTarget As ClassHandleDatabase, ByVal sTableName As String)
        Dim sQuery As [String]
        ' Like needs a full match and # matches one digit, so "val012" qualifies after UCase and
        ' "VAL012S" does not.
        If UCase(sTableName) Like "VAL###" Then
            ' Restores user-entered prices, user code and JPer from the saved copy onto refreshed
            ' rows with the same Code.
            sQuery = "UPDATE " + sTableName + " INNER JOIN " + sTableName + "Old "
            sQuery = sQuery + "ON (" + sTableName + ".Code=" + sTableName + "Old.Code) "
            sQuery = sQuery + "SET " + sTableName + ".ValPrice1=" + sTableName + "Old.ValPrice1,"
            sQuery = sQuery + sTableName + ".ValPrice2=" + sTableName + "Old.ValPrice2,"
            sQuery = sQuery + sTableName + ".UserCode=" + sTableName + "Old.UserCode,"
            sQuery = sQuery + sTableName + ".JPer=" + sTableName + "Old.JPer;"
            clsDbTarget.Execute(sQuery)
            ' Search1 and Search2 are restored only where the saved row has a non-empty MakeDay.
            sQuery = "UPDATE " + sTableName + " INNER JOIN " + sTableName + "Old "
            sQuery = sQuery + "ON (" + sTableName + ".Code=" + sTableName + "Old.Code) "
            sQuery = sQuery + "SET " + sTableName + ".Search1=" + sTableName + "Old.Search1,"
            sQuery = sQuery + sTableName + ".Search2=" + sTableName + "Old.Search2 "
            sQuery = sQuery + "WHERE NOT ISNULL(" + sTableName + "Old.MakeDay) AND " + sTableName + "Old.MakeDay<>'';"
            clsDbTarget.Execute(sQuery)
            ' Saved rows whose Code has 18 or more characters are inserted again.
            sQuery = "INSERT INTO " + sTableName + " "
            sQuery = sQuery + "SELECT * "
            sQuery = sQuery + "FROM " + sTableName + "Old "
            sQuery = sQuery + "WHERE LEN(Code)>=18;"
            clsDbTarget.Execute(sQuery)
        End If
        If UCase(sTableName) Like "VAL###S" Then
            ' For the S tables, Quantity2 is restored where both Code and ValCode match.
            sQuery = "UPDATE " + sTableName + " INNER JOIN " + sTableName + "Old "
            sQuery = sQuery + "ON (" + sTableName + ".Code=" + sTableName + "Old.Code) AND "
            sQuery = sQuery + "(" + sTableName + ".ValCode=" + sTableName + "Old.ValCode) "
            sQuery = sQuery + "SET " + sTableName + ".Quantity2=" + sTableName + "Old.Quantity2;"
            clsDbTarget.Execute(sQuery)
            ' Rows with a long ValCode are deleted first and then inserted from the saved copy, so
            ' each such ValCode ends up with only the saved rows.
            sQuery = "DELETE * "
            sQuery = sQuery + "FROM " + sTableName + " "
            sQuery = sQuery + "WHERE ValCode IN (SELECT ValCode FROM " + sTableName + "Old WHERE LEN(ValCode)>=18);"
            clsDbTarget.Execute(sQuery)
            sQuery = "INSERT INTO " + sTableName + " "
            sQuery = sQuery + "SELECT * "
            sQuery = sQuery + "FROM " + sTableName + "Old "
            sQuery = sQuery + "WHERE LEN(ValCode)>=18;"
            clsDbTarget.Execute(sQuery)
        End If
        ' The saved copy is dropped for every table name, including names that match neither
        ' pattern.
        clsDbTarget.Execute("DROP Table " + sTableName + "Old;")
    End Sub

    '''' <summary>
    '''' Win9X/NT/2000/XP対応。共通アプリケーションデータフォルダを取得する関数
    '''' </summary>
    '''' <returns>終端にYenを付加</returns>
    Friend Function GetPathCommonApplicationData() As [String]
        On Error Resume Next
        Dim i As Integer
        ' Uses the all-users application data folder plus a fixed subfolder, with a trailing
        ' separator.
        Dim sRet As [String] = AddYenMark([Environment].GetFolderPath([Environment].SpecialFolder.CommonApplicationData))

        ' AddYenMark keeps an empty path empty, so this test detects a folder that could not be
        ' resolved.
        If sRet.Length > 0 Then
            sRet = sRet + "VelmeMex\"
        Else
            ' The fallback Windows folder already exists, so the creation step below does nothing
            ' for it.
            sRet = GetPathWindows()
        End If

        If Len(sRet) > 0 Then
            If System.IO.Directory.Exists(sRet) = False Then
                ' Creates each missing ancestor in turn. Because sRet ends with "\", the last step
                ' creates the full folder. For example, "C:", then "C:\ProgramData", then
                ' "C:\ProgramData\VelmeMex".
                i = sRet.IndexOf("\"c)
                While i <> -1
                    Dim sFolder As String = sRet.Substring(0, i)
                    If System.IO.Directory.Exists(sFolder) = False Then System.IO.Directory.CreateDirectory(sFolder)
                    i = sRet.IndexOf("\"c, i + 1)
                End While
            End If
        End If

        If Err.Number <> 0 Then Err.Clear()
        Return sRet
    End Function

    '''' <summary>
    '''' 北海道、東京都、大阪府を除いて末尾に県を追加する関数
    '''' </summary>
    Friend Function GetPrefFullName(ByRef sKen As String) As String
        ' Maps a short prefecture name to its full form; Hokkaido, Tokyo, Kyoto and Osaka get
        ' their own suffixes.
        Dim sRet As String
        Select Case sKen
            Case "北海" : sRet = "北海道"
            Case "青森" : sRet = "青森県"
            Case "岩手" : sRet = "岩手県"
            Case "宮城" : sRet = "宮城県"
            Case "秋田" : sRet = "秋田県"
            Case "山形" : sRet = "山形県"
            Case "福島" : sRet = "福島県"
            Case "茨城" : sRet = "茨城県"
            Case "栃木" : sRet = "栃木県"
            Case "群馬" : sRet = "群馬県"
            Case "埼玉" : sRet = "埼玉県"
            Case "千葉" : sRet = "千葉県"
            Case "東京" : sRet = "東京都"
            Case "神奈川" : sRet = "神奈川県"
            Case "新潟" : sRet = "新潟県"
            Case "富山" : sRet = "富山県"
            Case "石川" : sRet = "石川県"
            Case "福井" : sRet = "福井県"
            Case "山梨" : sRet = "山梨県"
            Case "長野" : sRet = "長野県"
            Case "岐阜" : sRet = "岐阜県"
            Case "静岡" : sRet = "静岡県"
            Case "愛知" : sRet = "愛知県"
            Case "三重" : sRet = "三重県"
            Case "滋賀" : sRet = "滋賀県"
            Case "京都" : sRet = "京都府"
            Case "大阪" : sRet = "大阪府"
            Case "兵庫" : sRet = "兵庫県"
            Case "奈良" : sRet = "奈良県"
            Case "和歌山" : sRet = "和歌山県"
            Case "鳥取" : sRet = "鳥取県"
            Case "島根" : sRet = "島根県"
            Case "岡山" : sRet = "岡山県"
            Case "広島" : sRet = "広島県"
            Case "山口" : sRet = "山口県"
            Case "徳島" : sRet = "徳島県"
            Case "香川" : sRet = "香川県"
            Case "愛媛" : sRet = "愛媛県"
            Case "高知" : sRet = "高知県"
            Case "福岡" : sRet = "福岡県"
            Case "佐賀" : sRet = "佐賀県"
            Case "長崎" : sRet = "長崎県"
            Case "熊本" : sRet = "熊本県"
            Case "大分" : sRet = "大分県"
            Case "宮崎" : sRet = "宮崎県"
            Case "鹿児島" : sRet = "鹿児島県"
            Case "沖縄" : sRet = "沖縄県"
            ' Unknown input, including names that are already full, is returned unchanged.
            Case Else : sRet = sKen
        End Select
        Return sRet
    End Function

    '''' <summary>
    '''' フォルダー名の一覧を取得する関数
    '''' </summary>
    '''' <param name="sCheckPath"> フォルダー名を調べるPath </param>
    '''' <param name="sFolders"> フォルダー名の一覧POINTER </param>
    Friend Sub GetFolders(ByVal sCheckPath As [String], ByRef sFolders() As [String])
        ' Fills sFolders with the subfolder names of sCheckPath, starting at index 1; index 0
        ' stays empty, so UBound equals the count. For example, two subfolders give {"", "A",
        ' "B"}.
        On Error Resume Next
        Dim i As Integer
        sCheckPath = AddYenMark(sCheckPath)
        ' Reset to one empty slot, so a missing folder or an error gives UBound 0.
        ReDim sFolders(0)
        Dim sFolder As [String]
        Dim sDirs() As [String] = System.IO.Directory.GetDirectories(sCheckPath)
        For Each sFolder In sDirs
            If sFolder <> "." And sFolder <> ".." Then
                If System.IO.Directory.Exists(sFolder) Then
                    i = i + 1
                    ReDim Preserve sFolders(i)
                    ' GetDirectories returns full paths, and GetFileName keeps only the last name.
                    sFolders(i) = GetFileName(sFolder)
                End If
            End If
        Next
        sDirs = Nothing
        If Err.Number <> 0 Then Err.Clear()
    End Sub

    '''' <summary>
    '''' Xmlファイルを設定するプロシジャー(文字列)
    '''' </summary>
    '''' <param name="sFileFullName">ファイル名</param>
    '''' <param name="sSection">セクション名</param>
    '''' <param name="sKey">キー名</param>
    '''' <param name="sValue">値</param>
    Friend Sub PutXmlSetting(ByVal sFileFullName As [String], ByVal sSection As [String], ByVal sKey As [String], ByVal sValue As [String])
        ' Writes the value to Root/<sSection>/<sKey> in an existing file. The first matching
        ' element is updated; otherwise the section and key elements are created. The whole file
        ' is saved again.
        On Error Resume Next
        If Not System.IO.File.Exists(sFileFullName) Then Exit Sub
        If ThatsNull(sKey).Length = 0 Then Exit Sub

        Dim xmlDocument As New XmlDocument()
        ' With no resolver, the loader fetches no external DTDs or entities.
        xmlDocument.XmlResolver = Nothing
        xmlDocument.Load(sFileFullName)
        ' The section and key are put directly into the XPath and later used as element names, so
        ' they must be valid XML names; otherwise an exception is swallowed and nothing is saved.
        Dim nodes As XmlNodeList = xmlDocument.SelectNodes("Root/" + sSection + "/" + sKey)

        If nodes.Count > 0 Then
            For Each node_ As XmlNode In nodes
                node_.InnerText = sValue
                Exit For
            Next
        Else
            ' If the section is missing, it is appended under Root and selected again, so the key
            ' goes inside it.
            Dim rootNode As XmlNode = xmlDocument.SelectSingleNode("Root/" + sSection)
            If rootNode Is Nothing Then
                rootNode = xmlDocument.SelectSingleNode("Root")
                Dim node1 As XmlElement = xmlDocument.CreateElement(sSection)
                rootNode.AppendChild(node1)

                rootNode = xmlDocument.SelectSingleNode("Root/" + sSection)
                node1 = Nothing
            End If

            Dim subNode As XmlElement = xmlDocument.CreateElement(sKey)
            subNode.InnerText = sValue
            rootNode.AppendChild(subNode)

            subNode = Nothing
            rootNode = Nothing
        End If
        nodes = Nothing
        xmlDocument.Save(sFileFullName)

        xmlDocument = Nothing
        If Err.Number <> 0 Then Err.Clear()
    End Sub

    '''' <summary>
    '''' Xmlファイルの設定値を取得する関数(文字列)
    '''' </summary>
    '''' <param name="sFileFullName">ファイル名</param>
    '''' <param name="sSection">セクション名</param>
    '''' <param name="sKey">キー名</param>
    '''' <returns>設定値</returns>
    Friend Function GetXmlSettingStr(ByVal sFileFullName As [String], ByVal sSection As [String], ByVal sKey As [String]) As [String]
        On Error Resume Next
        If Not System.IO.File.Exists(sFileFullName) Then Return ""
        If ThatsNull(sKey).Length = 0 Then Return ""

        Dim xmlDocument As New XmlDocument()
        Dim sRet As [String] = ""
        xmlDocument.XmlResolver = Nothing
        xmlDocument.Load(sFileFullName)
        ' Only the first matching element's text is returned; a missing file, key or element gives
        ' "".
        Dim nodes As XmlNodeList = xmlDocument.SelectNodes("Root/" + sSection + "/" + sKey)
        If Not nodes Is Nothing Then
            For Each node_ As XmlNode In nodes
                sRet = node_.InnerText
                Exit For
            Next
            nodes = Nothing
        End If
        xmlDocument = Nothing
        If Err.Number <> 0 Then Err.Clear()
        Return sRet
    End Function

    '''' <summary>
    '''' Xmlファイルの設定値を取得する関数(整数)
    '''' </summary>
    '''' <param name="sFileFullName">ファイル名</param>
    '''' <param name="sSection">セクション名</param>
    '''' <param name="sKey">キー名</param>
    '''' <returns>設定値</returns>
    Friend Function GetXmlSettingInteger(ByVal sFileFullName As [String], ByVal sSection As [String], ByVal sKey As [String]) As Integer
        ' The decimal value is floored to an integer, so "2.9" gives 2 and non-numeric text gives
        ' 0.
        Return ThatsNullInt(GetXmlSettingNum(sFileFullName, sSection, sKey))
    End Function

    '''' <summary>
    '''' Xmlファイルの設定値を取得する関数(小数)
    '''' </summary>
    '''' <param name="sFileFullName">ファイル名</param>
    '''' <param name="sSection">セクション名</param>
    '''' <param name="sKey">キー名</param>
    '''' <returns>設定値</returns>
    Friend Function GetXmlSettingNum(ByVal sFileFullName As [String], ByVal sSection As [String], ByVal sKey As [String]) As [Decimal]
        On Error Resume Next
        If Not System.IO.File.Exists(sFileFullName) Then Return ""
        If ThatsNull(sKey).Length = 0 Then Return ""

        Dim xmlDocument As New XmlDocument()
        Dim dRet As [Decimal] = 0
        xmlDocument.XmlResolver = Nothing
        xmlDocument.Load(sFileFullName)
        Dim nodes As XmlNodeList = xmlDocument.SelectNodes("Root/" + sSection + "/" + sKey)
        If Not nodes Is Nothing Then
            For Each node_ As XmlNode In nodes
                ' ThatsNullNum turns non-numeric text into 0.
                dRet = ThatsNullNum(node_.InnerText)
                Exit For
            Next
            nodes = Nothing
        End If
        xmlDocument = Nothing
        If Err.Number <> 0 Then Err.Clear()
        Return dRet
    End Function

    '''' <summary>
    '''' Xmlファイルの指定セクションのキー名一覧を取得する関数
    '''' </summary>
    '''' <param name="sFileFullName">ファイル名</param>
    '''' <param name="sSection">セクション名</param>
    '''' <returns>キー名一覧の配列</returns>
    Friend Function GetXmlKeys(ByVal sFileFullName As [String], ByVal sSection As [String]) As [String]()
        On Error Resume Next
        Dim nKeyCount As Integer
        ' The default result is one empty string, returned when the file or section name is
        ' missing.
        Dim aKeys(0) As [String]
        aKeys(0) = ""
        If Not System.IO.File.Exists(sFileFullName) Then Return aKeys
        If ThatsNull(sSection).Length = 0 Then Return aKeys

        Dim xmlDocument As New XmlDocument()
        xmlDocument.XmlResolver = Nothing
        xmlDocument.Load(sFileFullName)
        ' Collects the child names of every matching section, in document order, so a repeated
        ' section adds its keys again.
        Dim nodes As XmlNodeList = xmlDocument.SelectNodes("Root/" + sSection)
        If Not nodes Is Nothing Then
            For Each node_ As XmlNode In nodes
                ' ChildNodes also holds text and comment nodes, which report names such as #text
                ' or #comment.
                For Each node2 As XmlNode In node_.ChildNodes
                    nKeyCount = nKeyCount + 1
                    ReDim Preserve aKeys(nKeyCount - 1)
                    aKeys(nKeyCount - 1) = node2.Name
                Next
            Next
            nodes = Nothing
        End If
        xmlDocument = Nothing
        If Err.Number <> 0 Then Err.Clear()
        Return aKeys
    End Function

    '''' <summary>
    '''' 指定したファイルのVersion情報を取得する関数
    '''' </summary>
    '''' <param name="sFile">ファイル名</param>
    '''' <param name="b4keta">バーション構造で返す場合True</param>
    '''' <returns>0.0.0.0 の形式で返す</returns>
    Friend Function GetExeVersion(ByVal sFile As String, ByVal b4keta As Boolean) As String
        Dim sRet As String = ""

        If System.IO.File.Exists(sFile) Then
            Try
                Dim verInfo As System.Diagnostics.FileVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(sFile)
                ' True returns the file version string as stored in the file's version resource.
                If b4keta Then
                    sRet = verInfo.FileVersion
                Else
                    sRet = CType(verInfo.FileMajorPart, String) + "." + _
                        CType(verInfo.FileMinorPart, String) + "." + _
                        CType(verInfo.FilePrivatePart, String)
                End If
            Catch
                sRet = ""
                Err.Clear()
            End Try
        End If
        ' A missing file or empty version becomes all zeros in the requested shape.
        If sRet.Length = 0 Then
            If b4keta Then
                sRet = "0.0.0.0"
            Else
                sRet = "0.0.0"
            End If
        End If
        Return sRet
    End Function

    '''' <summary>
    '''' リンクテーブル作成終了までウエイトをかけるプロシジャー
    '''' </summary>
    '''' <param name="clsDbSource">Sourceグループ</param>
    '''' <param name="clsDbTarget">ディスティネーション</param>
    '''' <param name="sSourceTable">Sourceテーブル名</param>
    '''' <param name="sTargetTable">ターゲットテーブル名</param>
    Friend Function MakeLinkTable(ByVal clsDbSource As ClassHandleDatabase, ByVal clsDbTarget As ClassHandleDatabase, ByVal sSourceTable As String, ByVal sTargetTable As String) As Integer
        ' Asks gclsHandleDao to link the source table into the target and then blocks until the
        ' target reports the table. Every table-copy routine here depends on this wait before it
        ' queries the link.
        gclsHandleDao.MakeLinkTable(clsDbSource.ConnectionPath, clsDbTarget.ConnectionPath, sSourceTable, sTargetTable)

        ' Vblinkのテーブル作成処理が非同期で行われるため、作成処理完了の見張りをします
        While Not clsDbTarget.IsExistTable(sTargetTable)
            System.Threading.Thread.Sleep(100)
        End While
        System.Threading.Thread.Sleep(100)   ' ←アクセスを別スレッドで行っているため、念のため

    End Function

    '''' <summary>
    '''' グリッドののライン表示プロシジャー
    '''' </summary>
    '''' <param name="gridTarget">対象グリッドオブジェクト</param>
    '''' <param name="e">OwnerDrawCellイベントから発生するイベント</param>
    '''' <param name="lineColor">ラインの色</param>
    '''' <param name="lineWidthTop">上ラインの幅(0でline無し)</param>
    '''' <param name="lineWidthLeft">左ラインの幅(0でline無し)</param>
    '''' <param name="lineWidthBottom">下ラインの幅(0でline無し)</param>
    '''' <param name="lineWidthRight">右ラインの幅(0でline無し)</param>
    Friend Sub DrawGridLine(ByVal gridTarget As C1.Win.C1FlexGrid.C1FlexGrid, _
                            ByVal e As C1.Win.C1FlexGrid.OwnerDrawCellEventArgs, _
                            ByVal lineColor As System.Drawing.Color, _
                            ByVal lineWidthTop As Integer, ByVal lineWidthLeft As Integer, _
                            ByVal lineWidthBottom As Integer, ByVal lineWidthRight As Integer)

        'セルの描画
        e.DrawCell()

        ' Borders are drawn only for real cell coordinates inside the grid.
        If e.Col >= 0 AndAlso e.Col <= gridTarget.Cols.Count - 1 AndAlso _
            e.Row >= 0 AndAlso e.Row <= gridTarget.Rows.Count - 1 Then

            '上方
            If lineWidthTop > 0 Then
                '上方線の描画
                Dim myPen As New System.Drawing.Pen(lineColor, lineWidthTop)
                ' Each side gets its own pen of the requested width, disposed right after drawing;
                ' a width of 0 skips that side.
                e.Graphics.DrawLine(myPen, e.Bounds.Left, e.Bounds.Top, _
                    e.Bounds.Left + e.Bounds.Width, e.Bounds.Top)
                myPen.Dispose()
            End If

            '左方
            If lineWidthLeft > 0 Then
                '左方線の描画
                Dim myPen As New System.Drawing.Pen(lineColor, lineWidthLeft)
                e.Graphics.DrawLine(myPen, e.Bounds.Left, e.Bounds.Top, _
                    e.Bounds.Left, e.Bounds.Top + e.Bounds.Height)
                myPen.Dispose()
            End If

            '下方
            If lineWidthBottom > 0 Then
                '下方線の描画
                Dim myPen As New System.Drawing.Pen(lineColor, lineWidthBottom)
                ' Offset by the pen width so the bottom line stays inside the cell and is not
                ' painted over by the next row.
                e.Graphics.DrawLine(myPen, e.Bounds.Left, _
                    e.Bounds.Top + e.Bounds.Height - myPen.Width, _
                    e.Bounds.Left + e.Bounds.Width, _
                    e.Bounds.Top + e.Bounds.Height - myPen.Width)
                myPen.Dispose()
            End If

            '右方
            If lineWidthRight > 0 Then
                '右方線の描画
                Dim myPen As New System.Drawing.Pen(lineColor, lineWidthRight)
                ' Offset by the pen width so the right line stays inside the cell.
                e.Graphics.DrawLine(myPen, e.Bounds.Left + e.Bounds.Width - myPen.Width, _
                    e.Bounds.Top, e.Bounds.Left + e.Bounds.Width - myPen.Width, _
                    e.Bounds.Top + e.Bounds.Height)
                myPen.Dispose()
            End If
        End If

        'OwnerDraw 完了
        e.Handled = True
    End Sub

    '''' <summary>
    '''' .NET/Win NT/2000/XP/Vista対応。半角シンボルを全角に変換し、長いファイル名他を作成する関数
    '''' </summary>
    '''' <param name="sFileName">ファイル名</param>
    '''' <returns>変換したファイル名</returns>
    Friend Function GetZenkakuFileName(ByVal sFileName As [String]) As [String]
        ' Replaces characters that file names do not allow, plus a few others, with full-width
        ' forms; a double quote becomes a space.
        On Error Resume Next
        Dim i As Integer
        Dim sFName As [String]
        Dim iFLen As Integer = Len(sFileName)
        Dim iPos As Integer
        sFName = sFileName
        ' Each pass replaces only the first occurrence of each character, so Len + 1 passes cover
        ' a name made of one character repeated; "a/b/c" needs two passes.
        For i = 0 To iFLen
            ' The Mid statement overwrites one character in place, and each full-width replacement
            ' is a single character, so the length does not change.
            iPos = InStr(sFName, "/") : If iPos <> 0 Then Mid(sFName, iPos, 1) = "／"
            iPos = InStr(sFName, "\") : If iPos <> 0 Then Mid(sFName, iPos, 1) = "￥"
            iPos = InStr(sFName, ":") : If iPos <> 0 Then Mid(sFName, iPos, 1) = "："
            iPos = InStr(sFName, "*") : If iPos <> 0 Then Mid(sFName, iPos, 1) = "＊"
            iPos = InStr(sFName, "?") : If iPos <> 0 Then Mid(sFName, iPos, 1) = "？"
            iPos = InStr(sFName, """") : If iPos <> 0 Then Mid(sFName, iPos, 1) = " "
            iPos = InStr(sFName, "<") : If iPos <> 0 Then Mid(sFName, iPos, 1) = "＜"
            iPos = InStr(sFName, ">") : If iPos <> 0 Then Mid(sFName, iPos, 1) = "＞"
            iPos = InStr(sFName, "|") : If iPos <> 0 Then Mid(sFName, iPos, 1) = "｜"
            iPos = InStr(sFName, "!") : If iPos <> 0 Then Mid(sFName, iPos, 1) = "！"
            iPos = InStr(sFName, "$") : If iPos <> 0 Then Mid(sFName, iPos, 1) = "＄"
            iPos = InStr(sFName, "%") : If iPos <> 0 Then Mid(sFName, iPos, 1) = "％"
            iPos = InStr(sFName, "#") : If iPos <> 0 Then Mid(sFName, iPos, 1) = "＃"
            iPos = InStr(sFName, "'") : If iPos <> 0 Then Mid(sFName, iPos, 1) = "’"
        Next

        If Err.Number <> 0 Then Err.Clear()
        Return sFName
    End Function

    Private Function GetPNumString(ByVal s As String) As [String]
        Return ThatsNull(Chr(112))
    End Function

    Friend Function GetLongP() As [String]
        On Error Resume Next
        Dim sPNum As [String] = "abcdefgh"
        sPNum = GetPNumString(sPNum)
        Dim sB As [String] = "B"
        Dim sOn As [String] = "o"
        sOn += "n"
        GetLongP = "L" & sPNum & sB & sOn & sB & sOn
        If Err.Number <> 0 Then Err.Clear()
    End Function

    Friend Function GetShortP() As [String]
        On Error Resume Next
        Dim sPNum As [String] = "abcde"
        sPNum = GetPNumString(sPNum)
        Dim sB As [String] = "B"
        Dim sOn As [String] = "o"
        sOn += "n"
        GetShortP = "L" & sPNum & sB & sOn
        If Err.Number <> 0 Then Err.Clear()
    End Function

    '''' <summary>
    '''' DBのバージョンをチェックする関数
    '''' </summary>
    '''' <param name="db">データベース</param>
    '''' <param name="lMaj">メジャーバージョン</param>
    '''' <param name="lMin">マイナーバージョン</param>
    '''' <param name="lRev">リビジョン</param>
    '''' <returns>True の場合指定バージョンより上</returns>
    Friend Function CheckDBVersion(ByRef db As ClassHandleDatabase, _
                                    ByVal lMaj As Integer, _
                                    ByVal lMin As Integer, _
                                    ByVal lRev As Integer) As Boolean
        ' Returns True when the Version table's "maj,min,rev" is at least the requested version,
        ' comparing the parts in order. For example, a stored "2,1,0" against (2,0,9) is True, and
        ' against (2,1,1) is False.
        On Error Resume Next
        Dim bRet As Boolean = False
        Dim iMaj As [Decimal]
        Dim iMin As [Decimal]
        Dim iRev As [Decimal]
        Dim sRet As String = db.ExecuteScalarString("SELECT Ver FROM Version;")
        If sRet.Length > 0 Then
            Dim sVers() As String = Split(sRet, ",")
            ' Anything other than exactly three comma-separated parts leaves the result False.
            If UBound(sVers) = 2 Then
                iMaj = ThatsNullNum(sVers(0))
                iMin = ThatsNullNum(sVers(1))
                iRev = ThatsNullNum(sVers(2))
                If iMaj > lMaj Then
                    bRet = True
                ElseIf iMaj = lMaj Then
                    If iMin > lMin Then
                        bRet = True
                    ElseIf iMin = lMin Then
                        If iRev >= lRev Then
                            bRet = True
                        End If
                    End If
                End If
            End If
        End If
        If Err.Number <> 0 Then Err.Clear()
        Return bRet
    End Function

    '''' <summary>
    '''' DBのバージョンを書き込む
    '''' </summary>
    '''' <param name="clsDbSource">転記元</param>
    '''' <param name="clsDbTarget">転記先</param>
    Friend Sub LetDBVersion(ByRef clsDbSource As ClassHandleDatabase, ByRef clsDbTarget As ClassHandleDatabase)
        ' Copies the source's version string into the target only when the target's version is
        ' older or unreadable.
        On Error Resume Next
        Dim sRet As String
        sRet = clsDbSource.ExecuteScalarString("SELECT Ver FROM Version;")
        Dim sVers() As String = Split(sRet, ",")
        If UBound(sVers) = 2 Then
            ' CheckDBVersion is False when the target is older, so the target is raised to the
            ' source's version and never lowered. A non-integer part makes CInt fail, and Resume
            ' Next then skips the whole statement. The UPDATE has no WHERE, so every Version row
            ' is set.
            If Not CheckDBVersion(clsDbTarget, CInt(sVers(0)), CInt(sVers(1)), CInt(sVers(2))) Then clsDbTarget.Execute("UPDATE Version SET Ver='" + Replace(sRet, "'", "''") + "'")
        End If
        If Err.Number <> 0 Then Err.Clear()
    End Sub

    '''' <summary>
    '''' DBのバージョンを書き込む(文字列)
    '''' </summary>
    '''' <param name="clsDbTarget">転記先</param>
    '''' <param name="sVersion">"メジャーバージョン,マイナーバージョン,リビジョン"の書式</param>
    Friend Sub LetDBVersionString(ByRef clsDbTarget As ClassHandleDatabase, ByVal sVersion As String)
        On Error Resume Next
        Dim sVers() As String = Split(sVersion, ",")
        If UBound(sVers) = 2 Then
            ' Same rule as LetDBVersion but with a given string; single quotes are doubled so the
            ' value stays one SQL literal.
            If Not CheckDBVersion(clsDbTarget, CInt(sVers(0)), CInt(sVers(1)), CInt(sVers(2))) Then clsDbTarget.Execute("UPDATE Version SET Ver='" + Replace(sVersion, "'", "''") + "'")
        End If
        If Err.Number <> 0 Then Err.Clear()
    End Sub

End Module
