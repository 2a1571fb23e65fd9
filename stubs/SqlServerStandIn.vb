' Stand-in for SQL Server, which is not available here: an ADO.NET provider (registered in Web.config
' as "SqlServerStandIn") that hands the report pages' T-SQL to PostgreSQL through Npgsql. It rewrites
' only what PostgreSQL cannot parse (CONVERT(type, value), GROUP BY ... WITH ROLLUP); the T-SQL
' functions and operators the SQL uses come from tsql.sql. Parameters go untyped, so that PostgreSQL
' types them from their context as SQL Server would, and the result columns get back the spelling
' that the SQL gives them (PostgreSQL folds names to lower case).
Imports System.Data.Common
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Npgsql
Imports NpgsqlTypes

Namespace SqlServerStandIn

    Public NotInheritable Class StandInFactory
        Inherits DbProviderFactory

        Public Shared ReadOnly Instance As New StandInFactory()

        Public Overrides Function CreateConnection() As DbConnection
            Return New NpgsqlConnection()
        End Function

        Public Overrides Function CreateCommand() As DbCommand
            Return New NpgsqlCommand()
        End Function

        Public Overrides Function CreateParameter() As DbParameter
            Return New NpgsqlParameter()
        End Function

        Public Overrides Function CreateDataAdapter() As DbDataAdapter
            Return New StandInDataAdapter()
        End Function
    End Class

    Public Class StandInDataAdapter
        Inherits DbDataAdapter

        Protected Overrides Function Fill(ByVal dataTables() As DataTable, ByVal startRecord As Integer, ByVal maxRecords As Integer, ByVal command As IDbCommand, ByVal behavior As CommandBehavior) As Integer
            Dim strSql As String = command.CommandText
            command.CommandText = TSql.Rewrite(strSql)
            For Each p As NpgsqlParameter In command.Parameters
                If TypeOf p.Value Is Date Then
                    p.Value = CDate(p.Value).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
                ElseIf Not IsDBNull(p.Value) Then
                    p.Value = Convert.ToString(p.Value, CultureInfo.InvariantCulture)
                End If
                p.NpgsqlDbType = NpgsqlDbType.Unknown
            Next
            Dim intRows As Integer = MyBase.Fill(dataTables, startRecord, maxRecords, command, behavior)
            Dim names As Dictionary(Of String, String) = TSql.Spellings(strSql)
            For Each dt As DataTable In dataTables
                For Each dc As DataColumn In dt.Columns
                    If names.ContainsKey(dc.ColumnName) Then dc.ColumnName = names(dc.ColumnName)
                Next
            Next
            Return intRows
        End Function
    End Class

    Public Class TSql

        ''' <summary>The T-SQL text in a form that PostgreSQL parses.</summary>
        Public Shared Function Rewrite(ByVal parSql As String) As String
            Dim strSql As String = ConvertToCast(parSql)
            Return Regex.Replace(strSql, "\bGroup\s+By\s+((?:(?!\bGroup\s+By\b)[^()])+?)\s+With\s+Rollup\b", "Group By ROLLUP($1)", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        End Function

        ''' <summary>CONVERT(type, value[, style]) becomes CAST(value AS type).</summary>
        Private Shared Function ConvertToCast(ByVal parSql As String) As String
            Dim m As Match = Regex.Match(parSql, "\bConvert\s*\(", RegexOptions.IgnoreCase)
            If Not m.Success Then Return parSql
            Dim args As New List(Of String)
            Dim intDepth As Integer = 0, intStart As Integer = m.Index + m.Length, i As Integer = intStart
            Dim bolQuoted As Boolean = False
            Do
                Dim ch As Char = parSql(i)
                If ch = "'"c Then
                    bolQuoted = Not bolQuoted
                ElseIf Not bolQuoted Then
                    If ch = "("c Then intDepth += 1
                    If (ch = ","c AndAlso intDepth = 0) OrElse (ch = ")"c AndAlso intDepth = 0) Then
                        args.Add(parSql.Substring(intStart, i - intStart))
                        intStart = i + 1
                        If ch = ")"c Then Exit Do
                    End If
                    If ch = ")"c Then intDepth -= 1
                End If
                i += 1
            Loop
            Return parSql.Substring(0, m.Index) & "CAST(" & ConvertToCast(args(1)) & " AS " & args(0).Trim() & ")" & ConvertToCast(parSql.Substring(i + 1))
        End Function

        ''' <summary>Lower-case name to the spelling the SQL gives it, an alias (after AS) first.</summary>
        Public Shared Function Spellings(ByVal parSql As String) As Dictionary(Of String, String)
            Dim names As New Dictionary(Of String, String)
            For Each m As Match In Regex.Matches(parSql, "\bAs\s+([A-Za-z_]\w*)|([A-Za-z_]\w*)", RegexOptions.IgnoreCase)
                Dim strName As String = If(m.Groups(1).Success, m.Groups(1).Value, m.Groups(2).Value)
                If m.Groups(1).Success OrElse Not names.ContainsKey(strName.ToLowerInvariant()) Then names(strName.ToLowerInvariant()) = strName
            Next
            Return names
        End Function

    End Class

End Namespace
