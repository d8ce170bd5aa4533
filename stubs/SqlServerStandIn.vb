Imports System.Data
Imports System.Data.Common
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

' Stand-in for SQL Server: an ADO.NET provider factory, registered in Web.config and named by
' SqlDbConnStr's providerName, that hands on to SQLite through Mono.Data.Sqlite. The one change it
' makes to the T-SQL it is given is to read IsNull(a, b) as IfNull(a, b), since SQLite's parser
' takes ISNULL as an operator.
Public NotInheritable Class SqlServerStandInFactory
    Inherits DbProviderFactory

    Public Shared ReadOnly Instance As New SqlServerStandInFactory()

    ' The data file lies in App_Data (|DataDirectory|) unless the start script names another folder.
    Shared Sub New()
        Dim folder As String = Environment.GetEnvironmentVariable("ACT_DATA_DIRECTORY")
        If Not String.IsNullOrEmpty(folder) Then AppDomain.CurrentDomain.SetData("DataDirectory", folder)
    End Sub

    Public Overrides Function CreateConnection() As DbConnection
        Return New SqliteConnection()
    End Function

    Public Overrides Function CreateCommand() As DbCommand
        Return New SqlServerStandInCommand()
    End Function

    Public Overrides Function CreateParameter() As DbParameter
        Return New SqliteParameter()
    End Function

    Public Overrides Function CreateDataAdapter() As DbDataAdapter
        Return New SqlServerStandInDataAdapter()
    End Function
End Class

Public NotInheritable Class SqlServerStandInDataAdapter
    Inherits DbDataAdapter
End Class

Public NotInheritable Class SqlServerStandInCommand
    Inherits DbCommand

    Private ReadOnly inner As New SqliteCommand()
    Private Shared ReadOnly isNullCall As New Regex("\bIsNull(?=\s*\()", RegexOptions.IgnoreCase)

    Public Overrides Property CommandText As String
        Get
            Return inner.CommandText
        End Get
        Set(ByVal value As String)
            ' The replacement runs over the whole text, quoted literals included, so a string
            ' holding IsNull( is rewritten too, where SQL Server would run the text unchanged.
            inner.CommandText = If(value Is Nothing, Nothing, isNullCall.Replace(value, "IfNull"))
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

    Public Overrides Property UpdatedRowSource As UpdateRowSource
        Get
            Return inner.UpdatedRowSource
        End Get
        Set(ByVal value As UpdateRowSource)
            inner.UpdatedRowSource = value
        End Set
    End Property

    Public Overrides Property DesignTimeVisible As Boolean
        Get
            Return inner.DesignTimeVisible
        End Get
        Set(ByVal value As Boolean)
            inner.DesignTimeVisible = value
        End Set
    End Property

    Protected Overrides Property DbConnection As DbConnection
        Get
            Return inner.Connection
        End Get
        Set(ByVal value As DbConnection)
            inner.Connection = CType(value, SqliteConnection)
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
            inner.Transaction = CType(value, SqliteTransaction)
        End Set
    End Property

    Public Overrides Sub Cancel()
        inner.Cancel()
    End Sub

    Public Overrides Sub Prepare()
        inner.Prepare()
    End Sub

    Public Overrides Function ExecuteNonQuery() As Integer
        Return inner.ExecuteNonQuery()
    End Function

    Public Overrides Function ExecuteScalar() As Object
        Return inner.ExecuteScalar()
    End Function

    Protected Overrides Function CreateDbParameter() As DbParameter
        Return inner.CreateParameter()
    End Function

    Protected Overrides Function ExecuteDbDataReader(ByVal behavior As CommandBehavior) As DbDataReader
        Return inner.ExecuteReader(behavior)
    End Function
End Class
