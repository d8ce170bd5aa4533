Imports System.Data.Common
Imports System.Configuration
Imports System.Web.Configuration

Namespace Global.ToolsFun
    ''' <summary>
    ''' Runs SQL on the database of the connection string SqlDbConnStr, through the provider that its
    ''' providerName names. New SQL passes its values in parParams (name, value), never in the text.
    ''' </summary>
    Public Class MsDbFun
        ''' <summary>
        ''' Each call reads SqlDbConnStr afresh and builds the connection, command, parameters and
        ''' adapter from the one factory its providerName names, so all of them come from the same
        ''' provider; GetDbVal takes its value from the table returned here.
        ''' </summary>
        Public Shared Function GetDbTable(ByVal strSql As String, Optional ByVal parParams As IDictionary = Nothing, Optional ByVal parUnused1 As Object = Nothing, Optional ByVal parUnused2 As Object = Nothing, Optional ByVal cmdTimeOut As Integer = -1) As DataTable
            Dim settings As ConnectionStringSettings = WebConfigurationManager.ConnectionStrings("SqlDbConnStr")
            Dim factory As DbProviderFactory = DbProviderFactories.GetFactory(settings.ProviderName)
            Dim dt As New DataTable
            Using conn As DbConnection = factory.CreateConnection()
                conn.ConnectionString = settings.ConnectionString
                Using cmd As DbCommand = factory.CreateCommand()
                    cmd.Connection = conn
                    cmd.CommandText = strSql
                    ' A negative timeout, such as the default -1, leaves the provider's own
                    ' command timeout in place; zero and above are passed on unchanged.
                    If cmdTimeOut >= 0 Then cmd.CommandTimeout = cmdTimeOut
                    If parParams IsNot Nothing Then
                        For Each entry As DictionaryEntry In parParams
                            Dim par As DbParameter = factory.CreateParameter()
                            ' The key is used verbatim as the parameter name, so it must match the
                            ' placeholder the SQL text uses.
                            par.ParameterName = CStr(entry.Key)
                            ' A Nothing value is sent as DBNull.Value, which is SQL NULL.
                            par.Value = If(entry.Value, DBNull.Value)
                            cmd.Parameters.Add(par)
                        Next
                    End If
                    Using adapter As DbDataAdapter = factory.CreateDataAdapter()
                        adapter.SelectCommand = cmd
                        ' Fill opens the closed connection and closes it again; a query with no
                        ' rows still returns dt, only empty.
                        adapter.Fill(dt)
                    End Using
                End Using
            End Using
            Return dt
        End Function

        ''' <summary>The first column of the first row, or Nothing when there is no row.</summary>
        Public Shared Function GetDbVal(ByVal strSql As String, Optional ByVal parParams As IDictionary = Nothing, Optional ByVal parUnused1 As Object = Nothing, Optional ByVal parUnused2 As Object = Nothing, Optional ByVal cmdTimeOut As Integer = -1) As Object
            Dim dt As DataTable = GetDbTable(strSql, parParams, parUnused1, parUnused2, cmdTimeOut)
            ' No row gives Nothing, but a row whose first column is NULL gives DBNull.Value, so a
            ' caller testing only for Nothing misses that case.
            If dt.Rows.Count = 0 Then Return Nothing
            Return dt.Rows(0)(0)
        End Function
    End Class
End Namespace
