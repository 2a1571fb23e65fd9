Imports System.Configuration
Imports System.Data.Common
Imports System.Data.SqlClient

Namespace Global.ToolsFun
    ''' <summary>
    ''' Database access of the report pages. The connection string "ActDB" and its provider name are
    ''' read from Web.config, so the same calls run on SQL Server or on any provider registered there.
    ''' </summary>
    Public Class MsDbFun

        ''' <summary>
        ''' Only a carrier for the SQL text and parameters: the overload below copies both onto a
        ''' command made by the configured provider. ADO.NET lets a SqlParameter belong to only one
        ''' SqlParameterCollection at a time, so the array's parameters must not already sit in
        ''' another SqlCommand.
        ''' </summary>
        Public Shared Function GetDbTable(ByVal parSql As String, Optional ByVal parParams() As SqlParameter = Nothing, Optional ByVal parConn As DbConnection = Nothing, Optional ByVal parTrans As DbTransaction = Nothing, Optional ByVal parTimeout As Integer = -1) As DataTable
            Dim cmd As New SqlCommand(parSql)
            If parParams IsNot Nothing Then cmd.Parameters.AddRange(parParams)
            Return GetDbTable(cmd, parConn, parTrans, parTimeout)
        End Function

        ''' <summary>Runs the command's text and parameters on the configured provider.</summary>
        Public Shared Function GetDbTable(ByVal parCmd As SqlCommand, Optional ByVal parConn As DbConnection = Nothing, Optional ByVal parTrans As DbTransaction = Nothing, Optional ByVal parTimeout As Integer = -1) As DataTable
            ' If Web.config has no "ActDB" entry, setting is Nothing and the next line throws
            ' NullReferenceException.
            Dim setting As ConnectionStringSettings = ConfigurationManager.ConnectionStrings("ActDB")
            Dim factory As DbProviderFactory = DbProviderFactories.GetFactory(setting.ProviderName)
            ' A caller's connection is used as given and left open afterwards, so several calls
            ' can share one connection and transaction; without one, the method makes its own
            ' connection and closes it in Finally.
            Dim conn As DbConnection = parConn
            If conn Is Nothing Then
                conn = factory.CreateConnection()
                conn.ConnectionString = setting.ConnectionString
            End If
            Try
                ' Opens only a closed connection, so a caller's already open connection, perhaps
                ' holding parTrans, is reused as it is.
                If conn.State <> ConnectionState.Open Then conn.Open()
                Using cmd As DbCommand = factory.CreateCommand()
                    cmd.Connection = conn
                    ' parTrans must belong to conn; Nothing runs the command without a
                    ' transaction.
                    cmd.Transaction = parTrans
                    cmd.CommandText = parCmd.CommandText
                    cmd.CommandType = parCmd.CommandType
                    ' The default of -1 keeps the provider's own timeout; 0 removes the limit
                    ' under ADO.NET rules.
                    If parTimeout >= 0 Then cmd.CommandTimeout = parTimeout
                    ' Only the name and value are copied, not the type, size or direction, so the
                    ' provider infers each parameter's type from its value.
                    For Each p As SqlParameter In parCmd.Parameters
                        Dim dp As DbParameter = cmd.CreateParameter()
                        dp.ParameterName = p.ParameterName
                        ' A Nothing value is sent as DBNull, so the provider receives SQL NULL.
                        dp.Value = If(p.Value, DBNull.Value)
                        cmd.Parameters.Add(dp)
                    Next
                    ' The adapter comes from the same factory, so a provider such as
                    ' StandInFactory can hand back an adapter that rewrites the SQL and renames
                    ' result columns inside Fill.
                    Dim da As DbDataAdapter = factory.CreateDataAdapter()
                    da.SelectCommand = cmd
                    Dim dt As New DataTable
                    ' Fill leaves an already open connection open, so the Finally block alone
                    ' decides when it closes.
                    da.Fill(dt)
                    Return dt
                End Using
            Finally
                If parConn Is Nothing Then conn.Close()
            End Try
        End Function

        ''' <summary>The first value of the first row, or Nothing when there is no row.</summary>
        Public Shared Function GetDbVal(ByVal parSql As String, Optional ByVal parParams() As SqlParameter = Nothing, Optional ByVal parConn As DbConnection = Nothing, Optional ByVal parTrans As DbTransaction = Nothing, Optional ByVal parTimeout As Integer = -1) As Object
            ' Fills the whole result before reading one cell, so the query should return a single
            ' row.
            Dim dt As DataTable = GetDbTable(parSql, parParams, parConn, parTrans, parTimeout)
            ' Nothing means only that no row came back; a NULL first cell is returned as
            ' DBNull.Value.
            If dt.Rows.Count = 0 Then Return Nothing
            Return dt.Rows(0)(0)
        End Function

    End Class
End Namespace
