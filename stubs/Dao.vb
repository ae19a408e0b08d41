' Stand-in for the DAO/Jet database engine (DAO.DBEngine.36), which can't be had here. Each .mdb
' file is an SQLite database, reached through Mono.Data.Sqlite. Only the members that
' ClassHandleDatabase and ClassHandleDao call are here. A linked table is kept as a table of the
' target file holding the source table's columns and rows, so every connection to the target sees
' it, and a Recordset reads all its rows at once.

Namespace Global.DAO

    <ProgId("DAO.DBEngine.36")>
    Public Class DBEngine

        Public Function OpenDatabase(ByVal Name As String) As Database
            Return New Database(Name)
        End Function

        ' DstLocale, Options and the password have no meaning for SQLite.
        Public Sub CompactDatabase(ByVal SrcName As String, ByVal DstName As String, Optional ByVal DstLocale As Object = Nothing, Optional ByVal Options As Object = Nothing, Optional ByVal Password As Object = Nothing)
            Dim objDatabase As New Database(SrcName)
            Try
                objDatabase.Run("VACUUM INTO @file", "@file", Database.FilePath(DstName))
            Finally
                objDatabase.Close()
            End Try
        End Sub

    End Class

    Public Class Database

        ' DAO's field type numbers are the indexes of their names here (dbBoolean = 1 … dbMemo = 12).
        Private Shared ReadOnly TypeNames() As String = {"", "BIT", "BYTE", "SHORT", "LONG", "CURRENCY", _
                "SINGLE", "DOUBLE", "DATETIME", "BINARY", "TEXT", "LONGBINARY", "MEMO"}

        Private ReadOnly mConnection As SqliteConnection
        Private ReadOnly mTableDefs As New TableDefs(Me)

        Shared Sub New()
            SqliteFunction.RegisterFunction(GetType(MidFunction))
            SqliteFunction.RegisterFunction(GetType(CCurFunction))
        End Sub

        Friend Sub New(ByVal Name As String)
            mConnection = New SqliteConnection("Data Source=" & FilePath(Name) & ";FailIfMissing=True")
            mConnection.Open()
            mTableDefs.Refresh()
        End Sub

        ' The engine's paths use "\"; SQLite opens files by the machine's own separator.
        Friend Shared Function FilePath(ByVal Name As String) As String
            Return Name.Replace("\"c, IO.Path.DirectorySeparatorChar)
        End Function

        Public ReadOnly Property TableDefs As TableDefs
            Get
                Return mTableDefs
            End Get
        End Property

        Public Sub Close()
            mConnection.Dispose()
        End Sub

        ' Jet's "DELETE * FROM" is SQLite's "DELETE FROM"; MID and CCur are registered functions.
        Public Sub Execute(ByVal Query As String, Optional ByVal Options As Object = Nothing)
            ' Options is ignored, so a failing statement throws whatever is passed, whereas DAO
            ' raises such errors only when dbFailOnError is given.
            Run(Regex.Replace(Query, "^\s*DELETE\s+\*\s+FROM", "DELETE FROM", RegexOptions.IgnoreCase))
        End Sub

        Public Function OpenRecordset(ByVal Name As String, Optional ByVal Type As Object = Nothing) As Recordset
            Dim objRecordset As New Recordset
            ' Type is ignored, so every recordset is a copy of the rows taken now, and a dynaset
            ' doesn't follow later changes as DAO's does. Name must be SQL, because a bare table
            ' name, which DAO also accepts, is run here as a query.
            Using objCommand As New SqliteCommand(Name, mConnection), objReader As SqliteDataReader = objCommand.ExecuteReader()
                For i As Integer = 0 To objReader.FieldCount - 1
                    objRecordset.Fields.Append(NewField(objReader.GetName(i), objReader.GetDataTypeName(i)))
                Next
                While objReader.Read()
                    Dim vValues(objReader.FieldCount - 1) As Object
                    objReader.GetValues(vValues)
                    objRecordset.Rows.Add(vValues)
                End While
            End Using
            objRecordset.MoveFirst()
            Return objRecordset
        End Function

        Public Function CreateTableDef(ByVal Name As String) As TableDef
            Return New TableDef(Me, Name, New Fields)
        End Function

        Friend Sub Run(ByVal Query As String, ParamArray vNamesAndValues() As Object)
            Using objCommand As New SqliteCommand(Query, mConnection)
                For i As Integer = 0 To vNamesAndValues.Length - 2 Step 2
                    objCommand.Parameters.AddWithValue(vNamesAndValues(i), vNamesAndValues(i + 1))
                Next
                objCommand.ExecuteNonQuery()
            End Using
        End Sub

        Friend Function TableNames() As List(Of String)
            Dim sNames As New List(Of String)
            Using objCommand As New SqliteCommand("SELECT name FROM sqlite_master WHERE type = 'table'", mConnection), objReader As SqliteDataReader = objCommand.ExecuteReader()
                While objReader.Read()
                    sNames.Add(objReader.GetString(0))
                End While
            End Using
            Return sNames
        End Function

        ' The fields of a table of this file, or of the file attached under sSchema.
        Friend Function ReadFields(ByVal sSchema As String, ByVal sTable As String) As Fields
            Dim objFields As New Fields
            Using objCommand As New SqliteCommand("SELECT name, type FROM pragma_table_info(@table, @schema)", mConnection)
                objCommand.Parameters.AddWithValue("@table", sTable)
                objCommand.Parameters.AddWithValue("@schema", sSchema)
                Using objReader As SqliteDataReader = objCommand.ExecuteReader()
                    While objReader.Read()
                        objFields.Append(NewField(objReader.GetString(0), objReader.GetString(1)))
                    End While
                End Using
            End Using
            Return objFields
        End Function

        ' A table made from its fields' declared types.
        Friend Sub CreateTable(ByVal sName As String, ByVal objFields As Fields)
            Run("CREATE TABLE [" & sName & "] (" & String.Join(", ", objFields.Select(Function(f) "[" & f.Name & "] " & f.DeclaredType)) & ")")
        End Sub

        ' A link: the source table's columns, with their declared types, and its rows.
        Friend Sub CreateLink(ByVal sName As String, ByVal sSourceFile As String, ByVal sSourceTable As String)
            Run("ATTACH DATABASE @file AS LinkSource", "@file", FilePath(sSourceFile))
            Try
                CreateTable(sName, ReadFields("LinkSource", sSourceTable))
                Run("INSERT INTO [" & sName & "] SELECT * FROM LinkSource.[" & sSourceTable & "]")
            Finally
                Run("DETACH DATABASE LinkSource")
            End Try
        End Sub

        ' The field's DAO type follows its declared type, such as SINGLE, DOUBLE, TEXT(10) or LONG.
        Friend Shared Function NewField(ByVal sName As String, ByVal sDeclaredType As String) As Field
            Dim objMatch As Match = Regex.Match(If(sDeclaredType, "").ToUpperInvariant(), "^\s*(\w*)\s*(?:\(\s*(\d+)\s*\))?")
            Dim iType As Integer = Array.IndexOf(TypeNames, objMatch.Groups(1).Value)
            Select Case objMatch.Groups(1).Value
                Case "INTEGER", "COUNTER" : iType = 4
                Case "VARCHAR", "CHAR" : iType = 10
            End Select
            Return New Field With {.Name = sName, .Type = Math.Max(iType, 0), .DeclaredType = sDeclaredType, _
                    .Size = If(objMatch.Groups(2).Success, CInt(objMatch.Groups(2).Value), 0)}
        End Function

        Friend Shared Function DeclaredTypeOf(ByVal iType As Integer, ByVal iSize As Integer) As String
            Return TypeNames(iType) & If(iSize > 0 AndAlso iType = 10, "(" & iSize & ")", "")
        End Function

    End Class

    Public Class TableDefs
        Inherits List(Of TableDef)

        Private ReadOnly mDatabase As Database

        Friend Sub New(ByVal objDatabase As Database)
            mDatabase = objDatabase
        End Sub

        Default Public Overloads ReadOnly Property Item(ByVal Name As String) As TableDef
            Get
                ' A name that isn't there gives Nothing in this stub, whereas DAO raises an "item
                ' not found" error.
                Return Find(Function(t) String.Equals(t.Name, Name, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property

        Public Sub Refresh()
            Clear()
            For Each sName As String In mDatabase.TableNames()
                Add(New TableDef(mDatabase, sName, Nothing))
            Next
        End Sub

        ' A TableDef with Connect and SourceTableName becomes a link, any other a new empty table.
        Public Sub Append(ByVal objTableDef As TableDef)
            If objTableDef.Connect.Length > 0 Then
                mDatabase.CreateLink(objTableDef.Name, objTableDef.Connect.Substring(objTableDef.Connect.IndexOf("=") + 1), objTableDef.SourceTableName)
            Else
                mDatabase.CreateTable(objTableDef.Name, objTableDef.Fields)
            End If
            Refresh()
        End Sub

    End Class

    Public Class TableDef

        Private ReadOnly mDatabase As Database
        Private mFields As Fields

        Friend Sub New(ByVal objDatabase As Database, ByVal sName As String, ByVal objFields As Fields)
            mDatabase = objDatabase
            Name = sName
            mFields = objFields
        End Sub

        Public Property Name As String
        Public Property Connect As String = ""
        Public Property SourceTableName As String = ""

        Public ReadOnly Property Fields As Fields
            Get
                If mFields Is Nothing Then mFields = mDatabase.ReadFields("main", Name)
                Return mFields
            End Get
        End Property

        Public Function CreateField(ByVal Name As String, ByVal Type As Integer, Optional ByVal Size As Integer = 0) As Field
            Return New Field With {.Name = Name, .Type = Type, .Size = Size, .DeclaredType = Database.DeclaredTypeOf(Type, Size)}
        End Function

    End Class

    Public Class Fields
        Inherits List(Of Field)

        Public Sub Append(ByVal objField As Field)
            Add(objField)
        End Sub

    End Class

    Public Class Field
        Public Property Name As String
        Public Property Type As Integer
        Public Property Size As Integer
        Public Property Value As Object
        Friend Property DeclaredType As String
    End Class

    ''' <summary>
    ''' The rows of a query, read at once; Fields hold the current row's values.
    ''' </summary>
    Public Class Recordset

        Friend ReadOnly Rows As New List(Of Object())
        Private mPosition As Integer

        Public ReadOnly Property Fields As New Fields

        Public ReadOnly Property EOF As Boolean
            Get
                Return mPosition >= Rows.Count
            End Get
        End Property

        Public Sub MoveFirst()
            mPosition = -1
            MoveNext()
        End Sub

        Public Sub MoveNext()
            mPosition += 1
            If EOF Then Return
            For i As Integer = 0 To Fields.Count - 1
                Fields(i).Value = Rows(mPosition)(i)
            Next
        End Sub

        Public Sub Close()
            Rows.Clear()
        End Sub

    End Class

    ' Jet's MID(text, start, length).
    <SqliteFunction(Name:="MID", Arguments:=3, FuncType:=FunctionType.Scalar)>
    Public Class MidFunction
        Inherits SqliteFunction

        ''' <summary>
        ''' Only the three-argument form is registered, whereas Jet also accepts MID(text, start)
        ''' without a length.
        ''' </summary>
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If IsDBNull(args(0)) Then Return DBNull.Value
            Return Mid(CStr(args(0)), CInt(args(1)), CInt(args(2)))
        End Function
    End Class

    ' Jet's CCur: a Currency value, rounded to four decimals.
    <SqliteFunction(Name:="CCur", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Public Class CCurFunction
        Inherits SqliteFunction

        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If IsDBNull(args(0)) Then Return DBNull.Value
            ' The rounded value goes back as a Double, so it isn't kept as an exact fixed-point
            ' Currency as in Jet.
            Return CDbl(Math.Round(CDec(args(0)), 4))
        End Function
    End Class

End Namespace
