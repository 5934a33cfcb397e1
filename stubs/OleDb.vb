' Stand-in for the Access database engine (Jet 4.0 OLE DB provider): the System.Data.OleDb
' classes, only the members the program calls. The .mdb file is an SQLite database reached
' through Mono.Data.Sqlite (ADOX.vb makes it). OleDbCommand does what Jet does and SQLite does not
' for the SQL the program sends: tables built column by column, AUTOINCREMENT, ADD CONSTRAINT
' PRIMARY KEY, Now() defaults, text compared without case, TOP n, #date# literals, dates written
' as culture text, Val(), ? and @name parameters bound by position.
Imports System.Data.Common
Imports System.Globalization
Imports System.IO
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Enum OleDbType
        [Integer] = 3
        VarChar = 200
    End Enum

    Public Class OleDbException
        Inherits DbException
        ''' <summary>
        ''' Jet reports a refused statement as E_FAIL.
        ''' </summary>
        Public Sub New(ByVal strMessage As String, ByVal inner As Exception)
            MyBase.New(strMessage, inner)
            HResult = -2147467259
        End Sub
    End Class

    Public Class OleDbConnection
        Inherits DbConnection

        Friend Db As SqliteConnection
        Friend Readers As New List(Of OleDbDataReader)
        Private strConnection As String = ""

        Shared Sub New()
            SqliteFunction.RegisterFunction(GetType(ValFunction))
        End Sub

        Public Sub New()
        End Sub

        Public Sub New(ByVal connectionString As String)
            strConnection = connectionString
        End Sub

        Private Shared Function DataSourceOf(ByVal connectionString As String) As String
            Return Regex.Match(connectionString, "Data Source=([^;]*)", RegexOptions.IgnoreCase).Groups(1).Value.Trim()
        End Function

        Public Overrides Property ConnectionString As String
            Get
                Return strConnection
            End Get
            Set(value As String)
                ' Unlike OleDbConnection, which refuses a new connection string while the
                ' connection is open, this stub accepts one at any time. DataSource then names the
                ' new file while Db still reaches the old one.
                strConnection = value
            End Set
        End Property

        Public Overrides ReadOnly Property Database As String
            Get
                Return ""
            End Get
        End Property

        Public Overrides ReadOnly Property DataSource As String
            Get
                Return DataSourceOf(strConnection)
            End Get
        End Property

        Public Overrides ReadOnly Property ServerVersion As String
            Get
                ' This stub always gives this fixed text, even while the connection is closed.
                ' OleDbConnection asks the provider for it and throws InvalidOperationException
                ' when the connection is not open.
                Return "04.00.0000"
            End Get
        End Property

        Public Overrides ReadOnly Property State As ConnectionState
            Get
                Return If(Db Is Nothing, ConnectionState.Closed, ConnectionState.Open)
            End Get
        End Property

        ''' <summary>
        ''' Calling Open on an open connection here starts a second SQLite connection in place of
        ''' the first. OleDbConnection throws InvalidOperationException in that case.
        ''' </summary>
        Public Overrides Sub Open()
            Dim strFile As String = DataSource
            If Not File.Exists(strFile) Then Throw New OleDbException("Could not find file '" & strFile & "'.", Nothing)
            Db = New SqliteConnection("Data Source=" & strFile & ";Version=3;Pooling=False;Default Timeout=3")
            Db.Open()
        End Sub

        ''' <summary>
        ''' Ends the readers still open on the connection, as Jet does, so their locks go too.
        ''' </summary>
        Public Overrides Sub Close()
            For Each reader In Readers.ToList()
                reader.Close()
            Next
            If Db IsNot Nothing Then Db.Dispose()
            Db = Nothing
        End Sub

        Public Overrides Sub ChangeDatabase(databaseName As String)
        End Sub

        Public Shadows Function BeginTransaction() As OleDbTransaction
            Return New OleDbTransaction(Me)
        End Function

        ''' <summary>
        ''' The requested isolation level is dropped here. OleDbConnection passes it to the provider
        ''' when it begins the transaction.
        ''' </summary>
        Protected Overrides Function BeginDbTransaction(isolationLevel As IsolationLevel) As DbTransaction
            Return BeginTransaction()
        End Function

        Public Shadows Function CreateCommand() As OleDbCommand
            Return New OleDbCommand("", Me)
        End Function

        Protected Overrides Function CreateDbCommand() As DbCommand
            Return CreateCommand()
        End Function

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then Close()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    Public Class OleDbTransaction
        Inherits DbTransaction

        Private ReadOnly cnn As OleDbConnection
        Friend ReadOnly Tx As SqliteTransaction

        Friend Sub New(ByVal connection As OleDbConnection)
            cnn = connection
            Tx = connection.Db.BeginTransaction()
        End Sub

        Protected Overrides ReadOnly Property DbConnection As DbConnection
            Get
                Return cnn
            End Get
        End Property

        Public Overrides ReadOnly Property IsolationLevel As IsolationLevel
            Get
                ' This stub reports Serializable whatever level was asked for. OleDbTransaction
                ' reports the level the transaction was begun with.
                Return IsolationLevel.Serializable
            End Get
        End Property

        Public Overrides Sub Commit()
            Tx.Commit()
        End Sub

        Public Overrides Sub Rollback()
            Tx.Rollback()
        End Sub
    End Class

    Public Class OleDbParameter
        Inherits DbParameter

        ''' <summary>
        ''' This stub only stores DbType as set and never derives it from Value, as OleDbParameter
        ''' does when no type was given.
        ''' </summary>
        Public Overrides Property DbType As DbType
        Public Overrides Property Direction As ParameterDirection = ParameterDirection.Input
        Public Overrides Property IsNullable As Boolean
        Public Overrides Property ParameterName As String
        Public Overrides Property Size As Integer
        Public Overrides Property SourceColumn As String
        Public Overrides Property SourceColumnNullMapping As Boolean
        Public Overrides Property SourceVersion As DataRowVersion
        Public Overrides Property Value As Object

        Public Overrides Sub ResetDbType()
        End Sub
    End Class

    ''' <summary>
    ''' Parameters are bound by position, whatever their names.
    ''' </summary>
    Public Class OleDbParameterCollection
        Inherits DbParameterCollection

        Friend ReadOnly Items As New List(Of OleDbParameter)

        Public Function AddWithValue(ByVal parameterName As String, ByVal value As Object) As OleDbParameter
            Return Add(New OleDbParameter With {.ParameterName = parameterName, .Value = value})
        End Function

        ''' <summary>
        ''' The oleDbType argument is dropped in this stub, so the parameter keeps only its name.
        ''' OleDbParameterCollection sets the parameter's OleDbType from it.
        ''' </summary>
        Public Overloads Function Add(ByVal parameterName As String, ByVal oleDbType As OleDbType) As OleDbParameter
            Return Add(New OleDbParameter With {.ParameterName = parameterName})
        End Function

        Public Overloads Function Add(ByVal parameter As OleDbParameter) As OleDbParameter
            Items.Add(parameter)
            Return parameter
        End Function

        Public Overloads Overrides Function Add(value As Object) As Integer
            Items.Add(value)
            Return Items.Count - 1
        End Function

        Public Overrides ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Public Overrides ReadOnly Property SyncRoot As Object
            Get
                Return Items
            End Get
        End Property

        Public Overrides ReadOnly Property IsFixedSize As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property IsReadOnly As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property IsSynchronized As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides Sub AddRange(values As Array)
            For Each value In values
                Add(value)
            Next
        End Sub

        Public Overrides Sub Clear()
            Items.Clear()
        End Sub

        Public Overrides Function Contains(value As Object) As Boolean
            Return Items.Contains(value)
        End Function

        Public Overrides Function Contains(value As String) As Boolean
            Return IndexOf(value) >= 0
        End Function

        Public Overrides Sub CopyTo(array As Array, index As Integer)
            CType(Items, ICollection).CopyTo(array, index)
        End Sub

        Public Overrides Function GetEnumerator() As IEnumerator
            Return Items.GetEnumerator()
        End Function

        Protected Overrides Function GetParameter(index As Integer) As DbParameter
            Return Items(index)
        End Function

        Protected Overrides Function GetParameter(parameterName As String) As DbParameter
            Return Items(IndexOf(parameterName))
        End Function

        Public Overrides Function IndexOf(value As Object) As Integer
            Return Items.IndexOf(value)
        End Function

        Public Overrides Function IndexOf(parameterName As String) As Integer
            Return Items.FindIndex(Function(p) p.ParameterName = parameterName)
        End Function

        Public Overrides Sub Insert(index As Integer, value As Object)
            Items.Insert(index, value)
        End Sub

        Public Overrides Sub Remove(value As Object)
            Items.Remove(value)
        End Sub

        Public Overrides Sub RemoveAt(index As Integer)
            Items.RemoveAt(index)
        End Sub

        Public Overrides Sub RemoveAt(parameterName As String)
            Items.RemoveAt(IndexOf(parameterName))
        End Sub

        Protected Overrides Sub SetParameter(index As Integer, value As DbParameter)
            Items(index) = value
        End Sub

        Protected Overrides Sub SetParameter(parameterName As String, value As DbParameter)
            Items(IndexOf(parameterName)) = value
        End Sub
    End Class

    Public Class OleDbCommand
        Inherits DbCommand

        Private cnn As OleDbConnection
        Private tx As OleDbTransaction
        Private ReadOnly colParameters As New OleDbParameterCollection

        Public Overrides Property CommandText As String = ""
        Public Overrides Property CommandTimeout As Integer = 30
        Public Overrides Property CommandType As CommandType = CommandType.Text
        Public Overrides Property DesignTimeVisible As Boolean
        Public Overrides Property UpdatedRowSource As UpdateRowSource

        Public Sub New()
        End Sub

        Public Sub New(ByVal cmdText As String, ByVal connection As OleDbConnection)
            CommandText = cmdText
            cnn = connection
        End Sub

        Public Sub New(ByVal cmdText As String, ByVal connection As OleDbConnection, ByVal transaction As OleDbTransaction)
            Me.New(cmdText, connection)
            tx = transaction
        End Sub

        Protected Overrides Property DbConnection As DbConnection
            Get
                Return cnn
            End Get
            Set(value As DbConnection)
                cnn = value
            End Set
        End Property

        Protected Overrides Property DbTransaction As DbTransaction
            Get
                Return tx
            End Get
            Set(value As DbTransaction)
                tx = value
            End Set
        End Property

        Public Shadows ReadOnly Property Parameters As OleDbParameterCollection
            Get
                Return colParameters
            End Get
        End Property

        Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
            Get
                Return colParameters
            End Get
        End Property

        Protected Overrides Function CreateDbParameter() As DbParameter
            Return New OleDbParameter
        End Function

        Public Overrides Sub Cancel()
        End Sub

        Public Overrides Sub Prepare()
        End Sub

        ''' <summary>
        ''' One SQLite command for one SQLite statement, parameters bound in order.
        ''' </summary>
        Private Function Sqlite(ByVal strSql As String, Optional ByVal blnParameters As Boolean = False) As SqliteCommand
            ' This stub's message always names ExecuteReader, even when ExecuteNonQuery or
            ' ExecuteScalar called. OleDbCommand names the method actually used, and it gives a
            ' separate message when no connection was set.
            If cnn Is Nothing OrElse cnn.Db Is Nothing Then Throw New InvalidOperationException("ExecuteReader requires an open and available Connection.")
            ' A command with no transaction, on a connection that has one pending, raises no error
            ' here and runs inside that SQLite transaction. OleDbCommand throws
            ' InvalidOperationException in that case.
            Dim cmd As New SqliteCommand(strSql, cnn.Db)
            ' A committed or rolled-back transaction no longer holds the command, as with Jet.
            If tx IsNot Nothing AndAlso tx.Tx.Connection IsNot Nothing Then cmd.Transaction = tx.Tx
            If blnParameters Then
                For i = 0 To colParameters.Count - 1
                    cmd.Parameters.Add(New SqliteParameter("@p" & i, colParameters.Items(i).Value))
                Next
            End If
            Return cmd
        End Function

        Public Overrides Function ExecuteNonQuery() As Integer
            Try
                Dim m As Match = Regex.Match(CommandText, "^\s*CREATE\s+TABLE\s+\[?(\w+)\]?\s*$", RegexOptions.IgnoreCase)
                If m.Success Then
                    ' Jet accepts a table with no columns; the placeholder goes with the first column.
                    Return Sqlite("CREATE TABLE [" & m.Groups(1).Value & "] (JetNoColumns)").ExecuteNonQuery()
                End If
                m = Regex.Match(CommandText, "^\s*ALTER\s+TABLE\s+\[?(\w+)\]?\s+ADD\s+COLUMN\s+(.+)$", RegexOptions.IgnoreCase)
                If m.Success Then Return AddColumn(m.Groups(1).Value, Translate(m.Groups(2).Value))
                m = Regex.Match(CommandText, "^\s*ALTER\s+TABLE\s+\[?(\w+)\]?\s+ADD\s+CONSTRAINT\s+(\w+)\s+PRIMARY\s+KEY\s*(\(.+\))\s*$", RegexOptions.IgnoreCase)
                ' The key becomes a SQLite unique index, which still accepts Null in its columns,
                ' even more than once. A Jet primary key refuses Null.
                If m.Success Then
                    Return Sqlite("CREATE UNIQUE INDEX [" & m.Groups(2).Value & "] ON [" & m.Groups(1).Value & "] " & m.Groups(3).Value).ExecuteNonQuery()
                End If
                Return Sqlite(Translate(CommandText), True).ExecuteNonQuery()
            Catch ex As SqliteException
                Throw New OleDbException(ex.Message, ex)
            End Try
        End Function

        ''' <summary>
        ''' SQLite adds a column only at the end and not NOT NULL without a default, so an empty
        ''' table is made again with the new column last; columns keep the order they were added in.
        ''' </summary>
        Private Function AddColumn(ByVal strTable As String, ByVal strColumn As String) As Integer
            strColumn = Regex.Replace(strColumn, "\bAUTOINCREMENT(\s+CONSTRAINT\s+\w+\s+PRIMARY\s+KEY)?", "INTEGER PRIMARY KEY AUTOINCREMENT", RegexOptions.IgnoreCase)
            ' Jet compares text without regard to case.
            strColumn = Regex.Replace(strColumn, "\bText\s*\(\d+\)", "TEXT COLLATE NOCASE", RegexOptions.IgnoreCase)
            ' Jet's Now() default is the local date and time when the row is written.
            strColumn = Regex.Replace(strColumn, "\bDEFAULT\s+Now\(\)", "DEFAULT (datetime('now', 'localtime'))", RegexOptions.IgnoreCase)
            If CLng(Sqlite("SELECT COUNT(*) FROM [" & strTable & "]").ExecuteScalar()) > 0 Then
                Return Sqlite("ALTER TABLE [" & strTable & "] ADD COLUMN " & strColumn).ExecuteNonQuery()
            End If
            Dim cmd As SqliteCommand = Sqlite("SELECT sql FROM sqlite_master WHERE type='table' AND name=@p0 COLLATE NOCASE")
            cmd.Parameters.Add(New SqliteParameter("@p0", strTable))
            Dim strCreate As String = CStr(cmd.ExecuteScalar())
            strCreate = Regex.Replace(Regex.Replace(strCreate, "\)\s*$", ""), "\(JetNoColumns$", "(")
            strCreate &= If(strCreate.EndsWith("("), "", ", ") & strColumn & ")"
            Sqlite("DROP TABLE [" & strTable & "]").ExecuteNonQuery()
            Return Sqlite(strCreate).ExecuteNonQuery()
        End Function

        ''' <summary>
        ''' Jet SQL into SQLite SQL, leaving the text inside string literals alone except that a
        ''' date in the culture's format becomes ISO text, the form that reads back as a Date.
        ''' </summary>
        Private Shared Function Translate(ByVal strSql As String) As String
            Dim parts As String() = Regex.Split(strSql, "('(?:[^']|'')*')")
            Dim dtf As DateTimeFormatInfo = CultureInfo.CurrentCulture.DateTimeFormat
            Dim patterns As String() = "GgdT".SelectMany(Function(c) dtf.GetAllDateTimePatterns(c)).ToArray()
            Dim dtmValue As Date
            Dim n As Integer = 0
            For i = 0 To parts.Length - 1
                If i Mod 2 = 1 Then
                    If Date.TryParseExact(parts(i).Trim("'"c), patterns, CultureInfo.CurrentCulture, DateTimeStyles.NoCurrentDateDefault, dtmValue) Then
                        ' A time alone (Visual Basic writes the date 1.1.0001 so) is Jet's day zero.
                        If dtmValue.Date = Date.MinValue Then dtmValue = New Date(1899, 12, 30).Add(dtmValue.TimeOfDay)
                        parts(i) = "'" & dtmValue.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "'"
                    End If
                Else
                    parts(i) = Regex.Replace(parts(i), "#([^#]+)#", Function(d) "'" & Date.Parse(d.Groups(1).Value, CultureInfo.InvariantCulture).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "'")
                    parts(i) = Regex.Replace(parts(i), "\?|@\w+", Function(d) "@p" & CStr(Threading.Interlocked.Increment(n) - 1))
                End If
            Next
            strSql = String.Join("", parts)
            Dim top As Match = Regex.Match(strSql, "^\s*SELECT\s+TOP\s+(\d+)\s+(.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If top.Success Then strSql = "SELECT " & top.Groups(2).Value & " LIMIT " & top.Groups(1).Value
            Return strSql
        End Function

        Public Shadows Function ExecuteReader() As OleDbDataReader
            Return ExecuteDbDataReader(CommandBehavior.Default)
        End Function

        ''' <summary>
        ''' The behavior argument is dropped, so flags such as CloseConnection or SingleRow change
        ''' nothing here. OleDbCommand honours them.
        ''' </summary>
        Protected Overrides Function ExecuteDbDataReader(behavior As CommandBehavior) As DbDataReader
            Try
                Dim reader As OleDbDataReader = NewReader(Sqlite(Translate(CommandText), True).ExecuteReader())
                cnn.Readers.Add(reader)
                Return reader
            Catch ex As SqliteException
                Throw New OleDbException(ex.Message, ex)
            End Try
        End Function

        ''' <summary>
        ''' The reader of a result; the SqlClient stand-in gives its own type.
        ''' </summary>
        Protected Overridable Function NewReader(ByVal rs As SqliteDataReader) As OleDbDataReader
            Return New OleDbDataReader(rs, cnn)
        End Function

        Public Overrides Function ExecuteScalar() As Object
            Using reader = ExecuteReader()
                Return If(reader.Read(), reader.GetValue(0), Nothing)
            End Using
        End Function
    End Class

    ''' <summary>
    ''' Jet's Val(): the leading number of a text, 0 when there is none.
    ''' </summary>
    <SqliteFunction(Name:="Val", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Friend Class ValFunction
        Inherits SqliteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            Return Microsoft.VisualBasic.Val(If(args(0) Is DBNull.Value, "", args(0).ToString()))
        End Function
    End Class

    Public Class OleDbDataReader
        Inherits DbDataReader

        Private ReadOnly rs As SqliteDataReader
        Private ReadOnly cnn As OleDbConnection

        Friend Sub New(ByVal reader As SqliteDataReader, ByVal connection As OleDbConnection)
            rs = reader
            cnn = connection
        End Sub

        Public Overrides Sub Close()
            rs.Close()
            cnn.Readers.Remove(Me)
        End Sub

        Public Overrides Function Read() As Boolean
            Return rs.Read()
        End Function

        Public Overrides Function NextResult() As Boolean
            Return rs.NextResult()
        End Function

        Public Overrides Function GetSchemaTable() As DataTable
            Return rs.GetSchemaTable()
        End Function

        Public Overrides ReadOnly Property Depth As Integer
            Get
                Return rs.Depth
            End Get
        End Property

        Public Overrides ReadOnly Property FieldCount As Integer
            Get
                Return rs.FieldCount
            End Get
        End Property

        Public Overrides ReadOnly Property HasRows As Boolean
            Get
                Return rs.HasRows
            End Get
        End Property

        Public Overrides ReadOnly Property IsClosed As Boolean
            Get
                Return rs.IsClosed
            End Get
        End Property

        Public Overrides ReadOnly Property RecordsAffected As Integer
            Get
                Return rs.RecordsAffected
            End Get
        End Property

        Default Public Overloads Overrides ReadOnly Property Item(ordinal As Integer) As Object
            Get
                Return GetValue(ordinal)
            End Get
        End Property

        Default Public Overloads Overrides ReadOnly Property Item(name As String) As Object
            Get
                Return GetValue(GetOrdinal(name))
            End Get
        End Property

        Public Overrides Function GetValue(ordinal As Integer) As Object
            Return rs.GetValue(ordinal)
        End Function

        Public Overrides Function GetValues(values() As Object) As Integer
            Return rs.GetValues(values)
        End Function

        Public Overrides Function GetOrdinal(name As String) As Integer
            Return rs.GetOrdinal(name)
        End Function

        Public Overrides Function GetName(ordinal As Integer) As String
            Return rs.GetName(ordinal)
        End Function

        Public Overrides Function GetDataTypeName(ordinal As Integer) As String
            Return rs.GetDataTypeName(ordinal)
        End Function

        Public Overrides Function GetFieldType(ordinal As Integer) As Type
            Return rs.GetFieldType(ordinal)
        End Function

        Public Overrides Function IsDBNull(ordinal As Integer) As Boolean
            Return rs.IsDBNull(ordinal)
        End Function

        ''' <summary>
        ''' This stub converts the stored value with Convert, so a date kept as text or a number
        ''' kept as Int64 still comes back as the requested type. OleDbDataReader throws
        ''' InvalidCastException unless the column already has that type.
        ''' </summary>
        Public Overrides Function GetBoolean(ordinal As Integer) As Boolean
            Return Convert.ToBoolean(GetValue(ordinal))
        End Function

        Public Overrides Function GetByte(ordinal As Integer) As Byte
            Return Convert.ToByte(GetValue(ordinal))
        End Function

        Public Overrides Function GetBytes(ordinal As Integer, dataOffset As Long, buffer() As Byte, bufferOffset As Integer, length As Integer) As Long
            Return rs.GetBytes(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function

        Public Overrides Function GetChar(ordinal As Integer) As Char
            Return Convert.ToChar(GetValue(ordinal))
        End Function

        Public Overrides Function GetChars(ordinal As Integer, dataOffset As Long, buffer() As Char, bufferOffset As Integer, length As Integer) As Long
            Return rs.GetChars(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function

        Public Overrides Function GetDateTime(ordinal As Integer) As Date
            Return Convert.ToDateTime(GetValue(ordinal))
        End Function

        Public Overrides Function GetDecimal(ordinal As Integer) As Decimal
            Return Convert.ToDecimal(GetValue(ordinal))
        End Function

        Public Overrides Function GetDouble(ordinal As Integer) As Double
            Return Convert.ToDouble(GetValue(ordinal))
        End Function

        Public Overrides Function GetFloat(ordinal As Integer) As Single
            Return Convert.ToSingle(GetValue(ordinal))
        End Function

        Public Overrides Function GetGuid(ordinal As Integer) As Guid
            Return rs.GetGuid(ordinal)
        End Function

        Public Overrides Function GetInt16(ordinal As Integer) As Short
            Return Convert.ToInt16(GetValue(ordinal))
        End Function

        Public Overrides Function GetInt32(ordinal As Integer) As Integer
            Return Convert.ToInt32(GetValue(ordinal))
        End Function

        Public Overrides Function GetInt64(ordinal As Integer) As Long
            Return Convert.ToInt64(GetValue(ordinal))
        End Function

        Public Overrides Function GetString(ordinal As Integer) As String
            Return Convert.ToString(GetValue(ordinal))
        End Function

        Public Overrides Function GetEnumerator() As IEnumerator
            Return New DbEnumerator(Me)
        End Function
    End Class

End Namespace
