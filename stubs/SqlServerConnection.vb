' Stand-in for SQL Server: a connection over MariaDB (MySqlConnector) for VisitorDBDataContext.
' Its commands rewrite the T-SQL that System.Data.Linq emits ([x] quoting, TOP (n), EXEC of a
' procedure) into MariaDB's SQL before they run.
Imports System.Data
Imports System.Data.Common
Imports System.Text.RegularExpressions
Imports MySqlConnector

Public Class SqlServerConnection
    Inherits DbConnection

    Private ReadOnly inner As MySqlConnection

    Public Sub New(ByVal connectionString As String)
        inner = New MySqlConnection(connectionString)
    End Sub

    Public Overrides Property ConnectionString As String
        Get
            Return inner.ConnectionString
        End Get
        Set(ByVal value As String)
            inner.ConnectionString = value
        End Set
    End Property

    Public Overrides ReadOnly Property Database As String
        Get
            Return inner.Database
        End Get
    End Property

    Public Overrides ReadOnly Property DataSource As String
        Get
            Return inner.DataSource
        End Get
    End Property

    Public Overrides ReadOnly Property ServerVersion As String
        Get
            Return inner.ServerVersion
        End Get
    End Property

    Public Overrides ReadOnly Property State As ConnectionState
        Get
            Return inner.State
        End Get
    End Property

    Public Overrides Sub ChangeDatabase(ByVal databaseName As String)
        inner.ChangeDatabase(databaseName)
    End Sub

    Public Overrides Sub Close()
        inner.Close()
    End Sub

    Public Overrides Sub Open()
        inner.Open()
    End Sub

    Protected Overrides Function BeginDbTransaction(ByVal isolationLevel As IsolationLevel) As DbTransaction
        Return New SqlServerTransaction(Me, inner.BeginTransaction(isolationLevel))
    End Function

    Protected Overrides Function CreateDbCommand() As DbCommand
        Return New SqlServerCommand(Me, inner.CreateCommand())
    End Function
End Class

Public Class SqlServerCommand
    Inherits DbCommand

    Private ReadOnly connection As SqlServerConnection
    Private ReadOnly inner As MySqlCommand
    Private text As String
    Private wrappedTransaction As SqlServerTransaction

    Public Sub New(ByVal connection As SqlServerConnection, ByVal command As MySqlCommand)
        Me.connection = connection
        inner = command
    End Sub

    Public Overrides Property CommandText As String
        Get
            Return text
        End Get
        Set(ByVal value As String)
            text = value
        End Set
    End Property

    Public Overrides Property CommandTimeout As Integer
        Get
            Return inner.CommandTimeout
        End Get
        Set(ByVal value As Integer)
            inner.CommandTimeout = value
        End Set
    End Property

    Public Overrides Property CommandType As CommandType
        Get
            Return inner.CommandType
        End Get
        Set(ByVal value As CommandType)
            inner.CommandType = value
        End Set
    End Property

    Public Overrides Property DesignTimeVisible As Boolean

    Public Overrides Property UpdatedRowSource As UpdateRowSource
        Get
            Return inner.UpdatedRowSource
        End Get
        Set(ByVal value As UpdateRowSource)
            inner.UpdatedRowSource = value
        End Set
    End Property

    ''' <summary>
    ''' Setting the connection does nothing in this stub, so the command keeps the connection it was
    ''' created with; SqlCommand.Connection replaces its connection.
    ''' </summary>
    Protected Overrides Property DbConnection As DbConnection
        Get
            Return connection
        End Get
        Set(ByVal value As DbConnection)
        End Set
    End Property

    Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
        Get
            Return inner.Parameters
        End Get
    End Property

    Protected Overrides Property DbTransaction As DbTransaction
        Get
            Return wrappedTransaction
        End Get
        Set(ByVal value As DbTransaction)
            wrappedTransaction = CType(value, SqlServerTransaction)
            inner.Transaction = If(wrappedTransaction Is Nothing, Nothing, wrappedTransaction.Inner)
        End Set
    End Property

    Public Overrides Sub Cancel()
        inner.Cancel()
    End Sub

    ''' <summary>
    ''' Prepare does nothing here, whereas SqlCommand.Prepare makes a prepared version of the
    ''' command on the server.
    ''' </summary>
    Public Overrides Sub Prepare()
    End Sub

    Protected Overrides Function CreateDbParameter() As DbParameter
        Return inner.CreateParameter()
    End Function

    Protected Overrides Function ExecuteDbDataReader(ByVal behavior As CommandBehavior) As DbDataReader
        Dim returnValue = Rewrite()
        Dim reader = inner.ExecuteReader(behavior)
        PutBack(returnValue)
        Return reader
    End Function

    Public Overrides Function ExecuteNonQuery() As Integer
        Dim returnValue = Rewrite()
        Dim count = inner.ExecuteNonQuery()
        PutBack(returnValue)
        Return count
    End Function

    ''' <summary>
    ''' ExecuteScalar never calls PutBack, so after an EXEC the return-value parameter stays out of
    ''' Parameters; SqlCommand keeps every parameter it was given.
    ''' </summary>
    Public Overrides Function ExecuteScalar() As Object
        Rewrite()
        Return inner.ExecuteScalar()
    End Function

    Private returnIndex As Integer

    ''' <summary>
    ''' The caller reads the return value by its index once the procedure has run: MariaDB's CALL
    ''' returns none, so it is 0, as a procedure without RETURN gives on SQL Server.
    ''' </summary>
    Private Sub PutBack(ByVal returnValue As MySqlParameter)
        If returnValue Is Nothing Then Return
        returnValue.Value = 0
        inner.Parameters.Insert(returnIndex, returnValue)
    End Sub

    ''' <summary>
    ''' Puts the T-SQL into MariaDB's form. For EXEC, the return-value parameter is taken out and
    ''' handed back for PutBack.
    ''' </summary>
    Private Function Rewrite() As MySqlParameter
        Dim sql = Regex.Replace(text, "\[([^\]]*)\]", "`$1`")
        Dim top = Regex.Match(sql, "^\s*SELECT\s+TOP\s*\(?\s*(\d+)\s*\)?", RegexOptions.IgnoreCase)
        If top.Success Then
            sql = "SELECT" & sql.Substring(top.Length) & " LIMIT " & top.Groups(1).Value
        End If
        Dim returnValue As MySqlParameter = Nothing
        Dim exec = Regex.Match(sql, "^\s*EXEC\s+(@\w+\s*=\s*)?(\S+)\s*(.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        If exec.Success Then
            Dim args = From a In Regex.Matches(exec.Groups(3).Value, "@\w+\s*=\s*(@\w+)").Cast(Of Match)() Select a.Groups(1).Value
            sql = "CALL " & exec.Groups(2).Value.Replace("`", "") & "(" & String.Join(", ", args) & ")"
            If exec.Groups(1).Success Then
                Dim name = exec.Groups(1).Value.Split("="c)(0).Trim()
                returnIndex = inner.Parameters.IndexOf(name)
                returnValue = inner.Parameters(returnIndex)
                inner.Parameters.RemoveAt(returnIndex)
            End If
        End If
        inner.CommandText = sql
        Return returnValue
    End Function
End Class

Public Class SqlServerTransaction
    Inherits DbTransaction

    Private ReadOnly connection As SqlServerConnection
    Public ReadOnly Inner As MySqlTransaction

    Public Sub New(ByVal connection As SqlServerConnection, ByVal transaction As MySqlTransaction)
        Me.connection = connection
        Inner = transaction
    End Sub

    Protected Overrides ReadOnly Property DbConnection As DbConnection
        Get
            Return connection
        End Get
    End Property

    Public Overrides ReadOnly Property IsolationLevel As IsolationLevel
        Get
            Return Inner.IsolationLevel
        End Get
    End Property

    Public Overrides Sub Commit()
        Inner.Commit()
    End Sub

    Public Overrides Sub Rollback()
        Inner.Rollback()
    End Sub
End Class
