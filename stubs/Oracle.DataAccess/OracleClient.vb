' Stand-in for ODP.NET (Oracle.DataAccess.Client) and the Oracle server: the statements run for real
' on a SQLite file through Mono.Data.Sqlite. The connection string's Data Source is the file's path.
' Only the members the library calls are here; OracleSql turns the Oracle dialect into SQLite's.
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.Common
Imports Mono.Data.Sqlite

Namespace Oracle.DataAccess.Client

    Public Enum OracleDbType
        Int32 = 112
        Int64 = 113
    End Enum

    Public Class OracleConnection
        Implements IDisposable

        Private mcnnSqlite As SqliteConnection

        Public Property ConnectionString As String = ""

        Public Sub New()
        End Sub

        Public Sub New(ByVal connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public ReadOnly Property State As ConnectionState
            Get
                If mcnnSqlite Is Nothing Then Return ConnectionState.Closed
                Return mcnnSqlite.State
            End Get
        End Property

        Friend ReadOnly Property Sqlite As SqliteConnection
            Get
                If State <> ConnectionState.Open Then Throw New InvalidOperationException("Connection is not open")
                Return mcnnSqlite
            End Get
        End Property

        ''' <summary>Opens the SQLite file named by Data Source; a missing file cannot be reached.</summary>
        Public Sub Open()
            Dim builder As New DbConnectionStringBuilder()
            builder.ConnectionString = ConnectionString
            Dim path As Object = Nothing
            If Not builder.TryGetValue("Data Source", path) OrElse Not IO.File.Exists(CStr(path)) Then
                ' ODP.NET raises this as an OracleException, but this stub throws
                ' InvalidOperationException, so a Catch that takes only OracleException will not
                ' catch it here.
                Throw New InvalidOperationException("ORA-12154: TNS:could not resolve the connect identifier specified")
            End If
            OracleSql.RegisterFunctions()
            mcnnSqlite = New SqliteConnection("Data Source=" & CStr(path) & ";Version=3")
            mcnnSqlite.Open()
        End Sub

        Public Sub Close()
            If mcnnSqlite IsNot Nothing Then mcnnSqlite.Close()
            mcnnSqlite = Nothing
        End Sub

        Public Function CreateCommand() As OracleCommand
            Return New OracleCommand With {.Connection = Me}
        End Function

        Public Function BeginTransaction() As OracleTransaction
            Return New OracleTransaction(Sqlite.BeginTransaction())
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub
    End Class

    Public Class OracleTransaction
        Private ReadOnly mtrnSqlite As SqliteTransaction

        Friend Sub New(ByVal trn As SqliteTransaction)
            mtrnSqlite = trn
        End Sub

        Public Sub Commit()
            mtrnSqlite.Commit()
        End Sub

        Public Sub Rollback()
            mtrnSqlite.Rollback()
        End Sub
    End Class

    Public Class OracleParameter
        Public Property ParameterName As String
        Public Property OracleDbType As OracleDbType
        ''' <summary>
        ''' Direction is stored but never read, so Output and ReturnValue parameters never get a
        ''' value back after execution, unlike ODP.NET, which fills them.
        ''' </summary>
        Public Property Direction As ParameterDirection = ParameterDirection.Input
        Public Property Value As Object

        Public Sub New(ByVal parameterName As String, ByVal type As OracleDbType)
            Me.ParameterName = parameterName
            OracleDbType = type
        End Sub

        Public Sub New(ByVal parameterName As String, ByVal type As OracleDbType, ByVal value As Object, ByVal direction As ParameterDirection)
            Me.New(parameterName, type)
            Me.Value = value
            Me.Direction = direction
        End Sub
    End Class

    Public Class OracleParameterCollection
        Inherits List(Of OracleParameter)

        Public Overloads Function Add(ByVal parameter As OracleParameter) As OracleParameter
            MyBase.Add(parameter)
            Return parameter
        End Function
    End Class

    ''' <summary>
    ''' Binds by position, as ODP.NET does by default: the n-th bind variable of the text takes the
    ''' n-th parameter. With ArrayBindCount n, every parameter holds an array and the statement runs
    ''' once per element.
    ''' </summary>
    Public Class OracleCommand
        Implements IDisposable

        Public Property CommandText As String = ""
        ''' <summary>
        ''' Never read by this stub: StoredProcedure still runs CommandText as SQL text, unlike
        ''' ODP.NET, which calls the named procedure.
        ''' </summary>
        Public Property CommandType As CommandType = CommandType.Text
        Public Property Connection As OracleConnection
        Public Property Transaction As OracleTransaction
        Public Property ArrayBindCount As Integer
        Public ReadOnly Property Parameters As New OracleParameterCollection

        Private Function CreateSqliteCommand(ByVal sql As String, ByVal binds As List(Of String), ByVal row As Integer) As SqliteCommand
            ' The transaction, if any, belongs to the SQLite connection as a whole.
            Dim cmd As SqliteCommand = Connection.Sqlite.CreateCommand()
            cmd.CommandText = sql
            ' ODP.NET reports this error as an OracleException, but this stub throws
            ' InvalidOperationException.
            If binds.Count > Parameters.Count Then Throw New InvalidOperationException("ORA-01008: not all variables bound")
            For i As Integer = 0 To binds.Count - 1
                Dim value As Object = Parameters(i).Value
                If ArrayBindCount > 0 Then value = DirectCast(value, Array).GetValue(row)
                cmd.Parameters.Add(New SqliteParameter(binds(i), If(value, DBNull.Value)))
            Next
            Return cmd
        End Function

        Public Function ExecuteNonQuery() As Integer
            Dim binds As New List(Of String)
            Dim sql As String = OracleSql.Translate(CommandText, binds)
            Dim count As Integer = 0
            For row As Integer = 0 To Math.Max(ArrayBindCount, 1) - 1
                Using cmd As SqliteCommand = CreateSqliteCommand(sql, binds, row)
                    count += cmd.ExecuteNonQuery()
                End Using
            Next
            Return count
        End Function

        Public Function ExecuteReader() As OracleDataReader
            Dim binds As New List(Of String)
            Dim sql As String = OracleSql.Translate(CommandText, binds)
            Using cmd As SqliteCommand = CreateSqliteCommand(sql, binds, 0)
                Using rdr As SqliteDataReader = cmd.ExecuteReader()
                    Return New OracleDataReader(rdr)
                End Using
            End Using
        End Function

        ''' <summary>
        ''' Empty in this stub, unlike ODP.NET, where Dispose releases the command's resources.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>
    ''' Holds the whole result, read at once. Numbers come back as Decimal, as ODP.NET gives Oracle NUMBER.
    ''' </summary>
    Public Class OracleDataReader
        Inherits DbDataReader

        Private ReadOnly mstrNames As New List(Of String)
        Private ReadOnly mtypFields As New List(Of Type)
        Private ReadOnly mRows As New List(Of Object())
        Private mintRow As Integer = -1
        Private mblnClosed As Boolean

        Friend Sub New(ByVal rdr As SqliteDataReader)
            For i As Integer = 0 To rdr.FieldCount - 1
                mstrNames.Add(rdr.GetName(i))
                Dim declared As String = If(rdr.GetDataTypeName(i), "").ToUpperInvariant()
                mtypFields.Add(If(declared.Contains("CHAR") OrElse declared.Contains("TEXT"), GetType(String), Nothing))
            Next
            While rdr.Read()
                Dim values(rdr.FieldCount - 1) As Object
                For i As Integer = 0 To rdr.FieldCount - 1
                    Dim value As Object = rdr.GetValue(i)
                    If TypeOf value Is Long OrElse TypeOf value Is Integer Then
                        value = Convert.ToDecimal(value)
                    ElseIf TypeOf value Is Double Then
                        value = Convert.ToDecimal(CDbl(value))
                    End If
                    If mtypFields(i) Is Nothing AndAlso Not TypeOf value Is DBNull Then mtypFields(i) = value.GetType()
                    values(i) = value
                Next
                mRows.Add(values)
            End While
            For i As Integer = 0 To mtypFields.Count - 1
                If mtypFields(i) Is Nothing Then mtypFields(i) = GetType(Decimal)
            Next
        End Sub

        Public Overrides ReadOnly Property HasRows As Boolean
            Get
                Return mRows.Count > 0
            End Get
        End Property

        Public Overrides Function Read() As Boolean
            mintRow += 1
            Return mintRow < mRows.Count
        End Function

        ''' <summary>
        ''' This stub only sets a flag, so Read and GetValue keep working after Close, unlike
        ''' ODP.NET, where reading from a closed reader throws InvalidOperationException.
        ''' </summary>
        Public Overrides Sub Close()
            mblnClosed = True
        End Sub

        Public Overrides ReadOnly Property IsClosed As Boolean
            Get
                Return mblnClosed
            End Get
        End Property

        Public Overrides ReadOnly Property FieldCount As Integer
            Get
                Return mstrNames.Count
            End Get
        End Property

        Public Overrides Function GetName(ByVal ordinal As Integer) As String
            Return mstrNames(ordinal)
        End Function

        Public Overrides Function GetOrdinal(ByVal name As String) As Integer
            Dim index As Integer = mstrNames.FindIndex(Function(n) String.Equals(n, name, StringComparison.OrdinalIgnoreCase))
            If index < 0 Then Throw New IndexOutOfRangeException(name)
            Return index
        End Function

        Public Overrides Function GetFieldType(ByVal ordinal As Integer) As Type
            Return mtypFields(ordinal)
        End Function

        Public Overrides Function GetDataTypeName(ByVal ordinal As Integer) As String
            Return If(mtypFields(ordinal) Is GetType(String), "VARCHAR2", "NUMBER")
        End Function

        Public Overrides Function GetValue(ByVal ordinal As Integer) As Object
            Return mRows(mintRow)(ordinal)
        End Function

        Public Overrides Function GetValues(ByVal values() As Object) As Integer
            Dim n As Integer = Math.Min(values.Length, FieldCount)
            Array.Copy(mRows(mintRow), values, n)
            Return n
        End Function

        Default Public Overrides ReadOnly Property Item(ByVal ordinal As Integer) As Object
            Get
                Return GetValue(ordinal)
            End Get
        End Property

        Default Public Overrides ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return GetValue(GetOrdinal(name))
            End Get
        End Property

        Public Overrides Function IsDBNull(ByVal ordinal As Integer) As Boolean
            Return TypeOf GetValue(ordinal) Is DBNull
        End Function

        Public Overrides Function GetSchemaTable() As DataTable
            ' This stub returns Nothing, unlike ODP.NET, which returns a DataTable describing the
            ' result's columns.
            Return Nothing
        End Function

        Public Overrides Function NextResult() As Boolean
            Return False
        End Function

        Public Overrides ReadOnly Property Depth As Integer
            Get
                Return 0
            End Get
        End Property

        Public Overrides ReadOnly Property RecordsAffected As Integer
            Get
                Return -1
            End Get
        End Property

        Public Overrides Function GetEnumerator() As IEnumerator
            Return New DbEnumerator(Me)
        End Function

        Public Overrides Function GetBoolean(ByVal ordinal As Integer) As Boolean
            Return Convert.ToBoolean(GetValue(ordinal))
        End Function

        Public Overrides Function GetByte(ByVal ordinal As Integer) As Byte
            Return Convert.ToByte(GetValue(ordinal))
        End Function

        Public Overrides Function GetBytes(ByVal ordinal As Integer, ByVal dataOffset As Long, ByVal buffer() As Byte, ByVal bufferOffset As Integer, ByVal length As Integer) As Long
            ' This stub always throws, unlike ODP.NET, which reads binary and LOB columns through
            ' GetBytes.
            Throw New NotSupportedException()
        End Function

        Public Overrides Function GetChar(ByVal ordinal As Integer) As Char
            Return Convert.ToChar(GetValue(ordinal))
        End Function

        Public Overrides Function GetChars(ByVal ordinal As Integer, ByVal dataOffset As Long, ByVal buffer() As Char, ByVal bufferOffset As Integer, ByVal length As Integer) As Long
            ' This stub always throws, unlike ODP.NET, which reads character and LOB columns
            ' through GetChars.
            Throw New NotSupportedException()
        End Function

        Public Overrides Function GetDateTime(ByVal ordinal As Integer) As Date
            Return Convert.ToDateTime(GetValue(ordinal))
        End Function

        Public Overrides Function GetDecimal(ByVal ordinal As Integer) As Decimal
            Return Convert.ToDecimal(GetValue(ordinal))
        End Function

        Public Overrides Function GetDouble(ByVal ordinal As Integer) As Double
            Return Convert.ToDouble(GetValue(ordinal))
        End Function

        Public Overrides Function GetFloat(ByVal ordinal As Integer) As Single
            Return Convert.ToSingle(GetValue(ordinal))
        End Function

        Public Overrides Function GetGuid(ByVal ordinal As Integer) As Guid
            Throw New NotSupportedException()
        End Function

        Public Overrides Function GetInt16(ByVal ordinal As Integer) As Short
            Return Convert.ToInt16(GetValue(ordinal))
        End Function

        Public Overrides Function GetInt32(ByVal ordinal As Integer) As Integer
            Return Convert.ToInt32(GetValue(ordinal))
        End Function

        Public Overrides Function GetInt64(ByVal ordinal As Integer) As Long
            Return Convert.ToInt64(GetValue(ordinal))
        End Function

        Public Overrides Function GetString(ByVal ordinal As Integer) As String
            Return Convert.ToString(GetValue(ordinal))
        End Function
    End Class

End Namespace
