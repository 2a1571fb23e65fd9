Imports System.IO
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel

Namespace Global.ExcelHelper
    ''' <summary>
    ''' Renders a DataTable into the current HTTP response as a workbook or a page.
    ''' </summary>
    Public Class ShowExcelObj
        ''' <summary>
        ''' Writes the report into the response and ends it: an .xls workbook named parFileName when
        ''' parExcelFlag is set, else the same table as a page to view and print. The title (the file
        ''' name's stem when none is given) heads the sheet; the table starts at parStartRow/parStartCol,
        ''' sorted by parSort; a repeated value in the first parGroupCols columns is shown once.
        ''' </summary>
        Public Shared Sub ShowExcel(ByVal parDT As DataTable, ByVal parFileName As String, Optional ByVal parSort As String = Nothing, Optional ByVal parExcelFlag As Boolean = True,
                                    Optional ByVal parTitle As String = Nothing, Optional ByVal parHeaderFlag As Boolean = True, Optional ByVal parFooter As String = Nothing,
                                    Optional ByVal parStartRow As Integer = 1, Optional ByVal parStartCol As Integer = 0, Optional ByVal parGroupCols As String = "0",
                                    Optional ByVal parSheetName As String = Nothing, Optional ByVal parOption As Object = Nothing)
            Dim dv As New DataView(parDT)
            ' A blank or Nothing sort leaves rows in table order, because Trim(Nothing) gives "".
            If Trim(parSort) <> "" Then dv.Sort = Trim(parSort)
            Dim rows As New List(Of String())
            ' The header row is the column names, so it lines up with the data columns by
            ' position.
            If parHeaderFlag Then rows.Add((From dc As DataColumn In parDT.Columns Select dc.ColumnName).ToArray())
            Dim prev() As String = Nothing
            For Each drv As DataRowView In dv
                ' Cells are compared as strings, so a null and an empty text look the same here.
                Dim cells() As String = (From v In drv.Row.ItemArray Select Convert.ToString(v)).ToArray()
                Dim shown() As String = CType(cells.Clone(), String())
                ' For each row, leading group columns equal to the previous row's are blanked,
                ' stopping at the first column that differs. The comparison uses the previous
                ' row's unblanked cells. With "2", rows (A,X,1),(A,X,2),(A,Y,3) show as
                ' (A,X,1),("","",2),("",Y,3). "0" or non-numeric text groups nothing.
                For i As Integer = 0 To Math.Min(Val(parGroupCols), cells.Length) - 1
                    If prev Is Nothing OrElse prev(i) <> cells(i) Then Exit For
                    shown(i) = ""
                Next
                rows.Add(shown)
                prev = cells
            Next
            ' The footer becomes a one-cell row after the data.
            If parFooter <> Nothing Then rows.Add({parFooter})
            ' An empty title counts as Nothing here, so it also falls back to the file-name stem.
            If parTitle = Nothing Then parTitle = Path.GetFileNameWithoutExtension(parFileName)

            Dim resp As HttpResponse = HttpContext.Current.Response
            ' Clears anything already buffered so that only the report is sent.
            resp.Clear()
            If parExcelFlag Then
                Dim wb As New HSSFWorkbook()
                Dim sheet As ISheet = wb.CreateSheet(If(parSheetName, "Sheet1"))
                Dim wrap As ICellStyle = wb.CreateCellStyle()
                wrap.WrapText = True
                ' The title goes in row 0 at the start column. With the default parStartRow of 1,
                ' the table follows directly below it.
                sheet.CreateRow(0).CreateCell(parStartCol).SetCellValue(parTitle)
                For r As Integer = 0 To rows.Count - 1
                    Dim xr As IRow = sheet.CreateRow(parStartRow + r)
                    For c As Integer = 0 To rows(r).Length - 1
                        Dim cell As ICell = xr.CreateCell(parStartCol + c)
                        ' The header row is never treated as data, so column names stay text.
                        Dim isData As Boolean = r > 0 OrElse Not parHeaderFlag
                        ' A cell becomes a number only when its source column is numeric and its
                        ' text parses. Blanked group cells ("") therefore stay text.
                        If isData AndAlso c < parDT.Columns.Count AndAlso IsNumericType(parDT.Columns(c).DataType) AndAlso IsNumeric(rows(r)(c)) Then
                            cell.SetCellValue(CDbl(rows(r)(c)))
                        Else
                            cell.SetCellValue(rows(r)(c))
                            ' Multi-line text gets the wrapping style so its line breaks show.
                            If rows(r)(c).Contains(vbLf) Then cell.CellStyle = wrap
                        End If
                    Next
                Next
                Using ms As New MemoryStream()
                    wb.Write(ms)
                    resp.ContentType = "application/vnd.ms-excel"
                    ' The file name is URL-path-encoded in the attachment header.
                    resp.AddHeader("Content-Disposition", "attachment; filename=" & HttpUtility.UrlPathEncode(parFileName))
                    resp.BinaryWrite(ms.ToArray())
                End Using
            Else
                Dim html As New Text.StringBuilder()
                html.Append("<!DOCTYPE html><html><head><meta charset=""utf-8"" /><title>" & HttpUtility.HtmlEncode(parTitle) & "</title></head><body><h3>" & HttpUtility.HtmlEncode(parTitle) & "</h3><table border=""1"" cellspacing=""0"">")
                For r As Integer = 0 To rows.Count - 1
                    ' Only the first row becomes header cells, and only when a header was added.
                    Dim strTag As String = If(r = 0 AndAlso parHeaderFlag, "th", "td")
                    html.Append("<tr>")
                    For Each strCell As String In rows(r)
                        ' Text is HTML-encoded first, then its line feeds become <br /> so
                        ' multi-line cells keep their breaks.
                        html.Append("<" & strTag & ">" & HttpUtility.HtmlEncode(strCell).Replace(vbLf, "<br />") & "</" & strTag & ">")
                    Next
                    html.Append("</tr>")
                Next
                html.Append("</table></body></html>")
                resp.ContentType = "text/html"
                resp.Charset = "utf-8"
                resp.Write(html.ToString())
            End If
            ' Ends the request, so code after the ShowExcel call never runs.
            resp.End()
        End Sub

        ''' <summary>
        ''' Only signed integer, decimal and floating types count as numeric. Byte and unsigned
        ''' columns are written as text.
        ''' </summary>
        Private Shared Function IsNumericType(ByVal parType As Type) As Boolean
            Select Case Type.GetTypeCode(parType)
                Case TypeCode.Int16, TypeCode.Int32, TypeCode.Int64, TypeCode.Decimal, TypeCode.Double, TypeCode.Single
                    Return True
            End Select
            Return False
        End Function

    End Class
End Namespace
