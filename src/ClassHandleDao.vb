''' <summary>
''' Whole-database work done through the DAO engine: compacting a file, linking a table of one
''' file into another, and copying a table's structure.
''' </summary>
Public Class ClassHandleDao

    ' The ProgId under which the DAO engine is registered.
    Friend Const DaoProgId As String = "DAO.DBEngine.36"

    ' CompactDatabase's locale for the compacted file.
    Private Const dbLangGeneral As String = ";LANGID=0x0409;CP=1252;COUNTRY=0"

    ''' <summary>
    ''' Compacts sPath &amp; sFileName into sTempFileName beside it, then puts the result back under
    ''' the file's own name.
    ''' </summary>
    Public Sub CompactDB(ByVal sPath As String, ByVal sFileName As String, ByVal sTempFileName As String, ByVal sPassword As String)
        Dim sFile As String = AddYenMark(sPath) & sFileName
        Dim sTempFile As String = AddYenMark(sPath) & sTempFileName

        If System.IO.File.Exists(sTempFile) Then System.IO.File.Delete(sTempFile)
        CreateObject(DaoProgId).CompactDatabase(sFile, sTempFile, dbLangGeneral, 0, ";pwd=" & sPassword)
        System.IO.File.Delete(sFile)
        System.IO.File.Move(sTempFile, sFile)
    End Sub

    ''' <summary>
    ''' Links table sSourceTable of sSourcePath into sTargetPath under the name sLinkName.
    ''' </summary>
    Public Sub MakeLinkTable(ByVal sSourcePath As String, ByVal sTargetPath As String, ByVal sSourceTable As String, ByVal sLinkName As String)
        Dim objDatabase As Object = CreateObject(DaoProgId).OpenDatabase(sTargetPath)
        Try
            Dim objTableDef As Object = objDatabase.CreateTableDef(sLinkName)
            objTableDef.Connect = ";DATABASE=" & sSourcePath
            objTableDef.SourceTableName = sSourceTable
            objDatabase.TableDefs.Append(objTableDef)
        Finally
            objDatabase.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Makes table sTargetTable in sTargetPath with the fields of sSourceTable in sSourcePath, and
    ''' no rows.
    ''' </summary>
    Public Sub CloneTable(ByVal sSourcePath As String, ByVal sTargetPath As String, ByVal sSourceTable As String, ByVal sTargetTable As String)
        Dim objEngine As Object = CreateObject(DaoProgId)
        Dim objSource As Object = objEngine.OpenDatabase(sSourcePath)
        Dim objTarget As Object = objEngine.OpenDatabase(sTargetPath)
        Try
            Dim objTableDef As Object = objTarget.CreateTableDef(sTargetTable)
            For Each objField As Object In objSource.TableDefs(sSourceTable).Fields
                objTableDef.Fields.Append(objTableDef.CreateField(objField.Name, objField.Type, objField.Size))
            Next
            objTarget.TableDefs.Append(objTableDef)
        Finally
            objTarget.Close()
            objSource.Close()
        End Try
    End Sub

End Class
