''' <summary>
''' One Access database (.mdb) opened through the DAO engine. Reads come back as DataTables whose
''' columns carry the field names and .NET types.
''' </summary>
Public Class ClassHandleDatabase

    ' DAO's OpenRecordset and Execute options.
    Private Const dbOpenDynaset As Integer = 2
    Private Const dbOpenSnapshot As Integer = 4
    Private Const dbFailOnError As Integer = 128

    ' The .NET type of each DAO field type, by its number (dbBoolean = 1 … dbMemo = 12).
    Private Shared ReadOnly mtypFieldTypes() As Type = {GetType(Object), GetType(Boolean), GetType(Byte), _
            GetType(Short), GetType(Integer), GetType(Decimal), GetType(Single), GetType(Double), _
            GetType(Date), GetType(Object), GetType(String), GetType(Byte()), GetType(String)}

    Private mobjDatabase As Object

    Public Property ConnectionPath As String = ""

    Public Sub ConnectionOpen()
        mobjDatabase = CreateObject(ClassHandleDao.DaoProgId).OpenDatabase(ConnectionPath)
    End Sub

    Public Sub ConnectionClose()
        If mobjDatabase IsNot Nothing Then mobjDatabase.Close()
    End Sub

    Public Sub ConnectionDispose()
        mobjDatabase = Nothing
    End Sub

    Public Sub Execute(ByVal sSql As String)
        mobjDatabase.Execute(sSql, dbFailOnError)
    End Sub

    Public Function ExecuteScalarInteger(ByVal sSql As String) As Integer
        Return ThatsNullInt(ExecuteScalar(sSql))
    End Function

    Public Function ExecuteScalarString(ByVal sSql As String) As String
        Return ThatsNull(ExecuteScalar(sSql))
    End Function

    Public Function DataTable(ByVal sSql As String) As DataTable
        Return ReadTable(sSql, dbOpenSnapshot)
    End Function

    Public Function EditTable(ByVal sSql As String) As DataTable
        Return ReadTable(sSql, dbOpenDynaset)
    End Function

    ''' <summary>
    ''' Looks the name up among the tables and links, reread each time so that a link made
    ''' through another connection is seen.
    ''' </summary>
    Public Function IsExistTable(ByVal sTableName As String) As Boolean
        mobjDatabase.TableDefs.Refresh()
        For Each objTableDef As Object In mobjDatabase.TableDefs
            If UCase(objTableDef.Name) = UCase(sTableName) Then Return True
        Next
        Return False
    End Function

    ' The first field of the first record, or Nothing when there is no record.
    Private Function ExecuteScalar(ByVal sSql As String) As Object
        Dim objRecordset As Object = mobjDatabase.OpenRecordset(sSql, dbOpenSnapshot)
        Try
            If objRecordset.EOF Then Return Nothing
            Return objRecordset.Fields(0).Value
        Finally
            objRecordset.Close()
        End Try
    End Function

    Private Function ReadTable(ByVal sSql As String, ByVal iType As Integer) As DataTable
        Dim dt As New DataTable
        Dim objRecordset As Object = mobjDatabase.OpenRecordset(sSql, iType)
        Try
            For Each objField As Object In objRecordset.Fields
                Dim iFieldType As Integer = objField.Type
                dt.Columns.Add(objField.Name, If(iFieldType < mtypFieldTypes.Length, mtypFieldTypes(iFieldType), GetType(Object)))
            Next
            Do Until objRecordset.EOF
                Dim vValues(dt.Columns.Count - 1) As Object
                For i As Integer = 0 To vValues.Length - 1
                    vValues(i) = objRecordset.Fields(i).Value
                Next
                dt.Rows.Add(vValues)
                objRecordset.MoveNext()
            Loop
        Finally
            objRecordset.Close()
        End Try
        Return dt
    End Function

End Class
