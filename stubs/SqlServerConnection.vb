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
        Return inner.BeginTransaction(isolationLevel)
    End Function

    Protected Overrides Function CreateDbCommand() As DbCommand
        Return New SqlServerCommand(inner.CreateCommand())
    End Function
End Class

Public Class SqlServerCommand
    Inherits DbCommand

    Private ReadOnly inner As MySqlCommand
    Private text As String

    Public Sub New(ByVal command As MySqlCommand)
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

    Protected Overrides Property DbConnection As DbConnection
        Get
            Return inner.Connection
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
            Return inner.Transaction
        End Get
        Set(ByVal value As DbTransaction)
            inner.Transaction = CType(value, MySqlTransaction)
        End Set
    End Property

    Public Overrides Sub Cancel()
        inner.Cancel()
    End Sub

    Public Overrides Sub Prepare()
    End Sub

    Protected Overrides Function CreateDbParameter() As DbParameter
        Return inner.CreateParameter()
    End Function

    Protected Overrides Function ExecuteDbDataReader(ByVal behavior As CommandBehavior) As DbDataReader
        Dim returnValue = Rewrite()
        Dim reader = inner.ExecuteReader(behavior)
        If returnValue IsNot Nothing Then returnValue.Value = 0
        Return reader
    End Function

    Public Overrides Function ExecuteNonQuery() As Integer
        Dim returnValue = Rewrite()
        Dim count = inner.ExecuteNonQuery()
        If returnValue IsNot Nothing Then returnValue.Value = 0
        Return count
    End Function

    Public Overrides Function ExecuteScalar() As Object
        Rewrite()
        Return inner.ExecuteScalar()
    End Function

    ''' <summary>
    ''' Puts the T-SQL into MariaDB's form. For EXEC, the return-value parameter is taken out and
    ''' handed back, so the caller can set it once the procedure has run.
    ''' </summary>
    Private Function Rewrite() As DbParameter
        Dim sql = Regex.Replace(text, "\[([^\]]*)\]", "`$1`")
        Dim top = Regex.Match(sql, "^\s*SELECT\s+TOP\s*\(?\s*(\d+)\s*\)?", RegexOptions.IgnoreCase)
        If top.Success Then
            sql = "SELECT" & sql.Substring(top.Length) & " LIMIT " & top.Groups(1).Value
        End If
        Dim returnValue As DbParameter = Nothing
        Dim exec = Regex.Match(sql, "^\s*EXEC\s+(@\w+\s*=\s*)?(\S+)\s*(.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        If exec.Success Then
            Dim args = From a In Regex.Matches(exec.Groups(3).Value, "@\w+\s*=\s*(@\w+)").Cast(Of Match)() Select a.Groups(1).Value
            sql = "CALL " & exec.Groups(2).Value.Replace("`", "") & "(" & String.Join(", ", args) & ")"
            If exec.Groups(1).Success Then
                Dim name = exec.Groups(1).Value.Split("="c)(0).Trim()
                returnValue = inner.Parameters(name)
                inner.Parameters.Remove(returnValue)
            End If
        End If
        inner.CommandText = sql
        Return returnValue
    End Function
End Class
