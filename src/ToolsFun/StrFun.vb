Imports System.Text.RegularExpressions

Namespace Global.ToolsFun
    Public Class StrFun

        ''' <summary>The whole number the text starts with, as C's atoi reads it ("110:A01" gives 110); 0 when there is none.</summary>
        Public Shared Function atoi(ByVal parStr As String) As Integer
            Dim m As Match = Regex.Match(parStr & "", "^\s*[-+]?\d+")
            Return If(m.Success, CInt(m.Value), 0)
        End Function

        ''' <summary>
        ''' For each code in parCodes (parted by parSep), the rows of parDs whose Code (first column) the
        ''' code starts with, upper levels first: the code's chain of names.
        ''' </summary>
        Public Shared Function GetNameRowsAry(ByVal parDs As DataSet, ByVal parSep As String, ByVal parCodes As String) As DataRow()
            Dim rows As New List(Of DataRow)
            For Each strCode As String In Split(parCodes, parSep)
                For Each dt As DataTable In parDs.Tables
                    rows.AddRange(From r As DataRow In dt.Rows Where r(0) & "" <> "" AndAlso strCode.StartsWith(r(0) & "") Order By (r(0) & "").Length)
                Next
            Next
            Return rows.ToArray()
        End Function

        ''' <summary>
        ''' The names (second column) of the rows at the ranks "from~to" (1 is the first row), joined
        ''' by parJoin; parDefault when no row is in that range.
        ''' </summary>
        Public Shared Function GetNameRanks(ByVal parRows() As DataRow, ByVal parRanks As String, ByVal parJoin As String, ByVal parDefault As String) As String
            Dim intFrom As Integer = atoi(parRanks)
            Dim intTo As Integer = If(parRanks.IndexOf("~") >= 0, atoi(Mid(parRanks, parRanks.IndexOf("~") + 2)), intFrom)
            Dim names As New List(Of String)
            For i As Integer = Math.Max(intFrom, 1) To Math.Min(intTo, parRows.Length)
                names.Add(parRows(i - 1)(1) & "")
            Next
            Return If(names.Count = 0, parDefault, Join(names.ToArray(), parJoin))
        End Function

    End Class
End Namespace
