Imports System.Data.SqlClient
Imports ToolsFun.MsDbFun, ToolsFun.WebMsgFun

Public Class FrmRptGen01Menu
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Session year; LoadDataSet filters by it as acmYear, and it is the fallback when no pay year
    ''' arrives in the query string.
    ''' </summary>
    Dim intDefYear As Integer
    ''' <summary>
    ''' Rebuilt from the query string on every request. intAcpPayYear and intAcpPayNo, with
    ''' strAcmWordNum, identify the record that is pre-checked in the grid and printed when no row
    ''' is checked.
    ''' </summary>
    Dim intAcmNo, intAcmNo1, intAcpPayYear, intAcpPayNo As Integer
    Dim strAcmKidNum As String
    Dim strAcmWordNum As String
    Dim strDefDepNo As String
    Dim strDefUserNo As String
    ''' <summary>
    ''' Chooses the BtnPrint branch: "Gen01" or "Gen03" build and export a table; any other value
    ''' makes the print button do nothing.
    ''' </summary>
    Dim strRptFlag As String

    ''' <summary>
    ''' Load runs on every request, postbacks included, so these fields are refilled from session
    ''' and query string before any click or sort handler reads them.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The session check runs before any session value is read.
        DB.LSBAct.DAT.BasicData.CheckSession(Me, Session("Default_UserName"), 1)
        intDefYear = Session("Default_Year")
        ' A missing parameter gives Nothing, & "" turns it into "", and Val("") is 0, so absent or
        ' non-numeric values become 0 instead of raising an error.
        intAcmNo = Val(Request.QueryString("acmno") & "")
        intAcmNo1 = Val(Request.QueryString("acmno1") & "")
        intAcpPayNo = Val(Request.QueryString("acppayno") & "")
        intAcpPayYear = Val(Request.QueryString("acppayyear") & "")
        strDefDepNo = Session("Default_UnitNo")
        strDefUserNo = Session("Default_UserNo")
        strAcmKidNum = (Request.QueryString("acmkidNum") & "")
        strAcmWordNum = (Request.QueryString("acmWordNum") & "")
        strRptFlag = (Request.QueryString("rptflag") & "")
        ' Pay year 0 (missing or non-numeric) falls back to the session year.
        If intAcpPayYear = 0 Then intAcpPayYear = intDefYear
    End Sub

    ''' <summary>
    ''' Builds a UNION of two selects inside a derived table, so Order By can use the OrderFlag
    ''' alias or any column a sort names. Branch 0 lists the year's pay records whose work unit is
    ''' the user's unit, whose kind number matches, and whose budget unit differs from the work
    ''' unit. Branch 1 adds the record named by word number, pay number and pay year, with no unit
    ''' or filter test. OrderFlag differs between the branches, so a record matched by both shows
    ''' twice.
    ''' </summary>
    Private Function LoadDataSet(ByVal parAcmYear As Integer, Optional ByVal parOrderTxt As String = Nothing) As DataTable
        '載入所有資料內容
        Dim strSql, strOrderBy As String
        strSql = ""
        strSql &= " Select * From ( " & vbCrLf
        strSql &= " Select " & vbCrLf & " Distinct M.acmYear, M.acmWordNum, BD.dptName As BgtDepName, P.acpMoney, P.acpMemo, P.acpPayNo, P.acpPayYear, P.acmNo1, 0 As OrderFlag   "
        ' A visa row links to its pay record through acmNoPrv when set, else acmNo. Single quotes
        ' are doubled before the text values go into the literal.
        strSql &= " From  " & vbCrLf & "       actPayVisa PV  " & vbCrLf & "       Join actPay P On PV.acmYear=" & parAcmYear & " And " & " P.acmYear =PV.acmYear And P.acmNo=IsNull(PV.acmNoPrv, PV.acmNo) And P.acpPayYear=PV.acpPayYear And P.acpPayNo=PV.acpPayNo " & vbCrLf & "       Left Join ActMain M On M.acmYear=P.acmYear And M.acmNo=P.acmNo " & vbCrLf & "       Left Join codDepartName BD On BD.dptCode=IsNull(acmBgtUnitNo, acmWorkUnitNo) " & vbCrLf & " Where 1=1 " & " And M.acmWorkUnitNo ='" & Replace(strDefDepNo, "'", "''") & "' And acmKidNum='" & Replace(strAcmKidNum, "'", "''") & "' And IsNull(M.acmBgtUnitNo, M.acmWorkUnitNo) <> M.acmWorkUnitNo  " & vbCrLf
        ' "-1" skips the pass-flag filter; a NULL flag is compared as '0'.
        If (DDLAcpPassFlag.SelectedValue <> "-1") Then
            strSql &= "  And IsNull(P.acpPassFlag,'0')='" & Replace(DDLAcpPassFlag.SelectedValue, "'", "''") & "' " & vbCrLf
        End If
        ' Whitespace-only memo text adds no filter; other text is matched anywhere in acpMemo.
        If (Trim(TBAcmMemo.Text) <> "") Then
            strSql &= " And  P.acpMemo Like '%" & Replace(TBAcmMemo.Text, "'", "''") & "%' "
        End If
        strSql &= " Union "
        strSql &= " Select " & vbCrLf & " Distinct M.acmYear, M.acmWordNum, BD.dptName As BgtDepName, P.acpMoney, P.acpMemo, P.acpPayNo, P.acpPayYear, P.acmNo1, 1 As OrderFlag   "
        strSql &= " From  " & vbCrLf & "       actPayVisa PV  " & vbCrLf & "       Join actPay P On PV.acmYear=" & parAcmYear & " And " & " P.acmYear =PV.acmYear And P.acmNo=IsNull(PV.acmNoPrv, PV.acmNo) And P.acpPayYear=PV.acpPayYear And P.acpPayNo=PV.acpPayNo " & vbCrLf & "       Left Join ActMain M On M.acmYear=P.acmYear And M.acmNo=P.acmNo " & vbCrLf & "       Left Join codDepartName BD On BD.dptCode=IsNull(acmBgtUnitNo, acmWorkUnitNo) " & vbCrLf & " Where 1=1 " & " And ( M.acmWordNum='" & Replace(strAcmWordNum, "'", "''") & "' And P.acpPayNo=" & intAcpPayNo & " And P.acpPayYear =" & intAcpPayYear & ") " & vbCrLf
        ' Without a sort expression the default "OrderFlag Desc" puts the branch-1 record first.
        strOrderBy = If(parOrderTxt, "OrderFlag Desc")
        strSql &= " ) DS Order By " & strOrderBy & " "

        Return GetDbTable(strSql)

    End Function

    ''' <summary>
    ''' Always loads the session year; the sort text, when given, replaces the default order.
    ''' </summary>
    Private Sub BindGrid1(Optional ByVal parOrderTxt As String = Nothing)
        GridView1.DataSource = LoadDataSet(intDefYear, parOrderTxt)
        GridView1.DataBind()
    End Sub

    Protected Sub BtnList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnList.Click
        BindGrid1()
    End Sub

    ''' <summary>
    ''' Joins cell 1 (word number) of every checked row with ", ", e.g. "A, B"; returns "" when none
    ''' is checked.
    ''' </summary>
    Private Function GetAllSelectData() As String
        Dim intRowIdx As Integer
        Dim strWordNums As New System.Text.StringBuilder
        Dim CBdgSelect As CheckBox
        With GridView1
            For intRowIdx = 0 To .Rows.Count - 1
                ' Every data row is expected to hold a CBdgSelect checkbox.
                CBdgSelect = DirectCast(.Rows(intRowIdx).FindControl("CBdgSelect"), CheckBox)
                If CBdgSelect.Checked Then
                    If strWordNums.ToString <> "" Then
                        strWordNums.Append(", ")
                    End If
                    strWordNums.Append(.Rows(intRowIdx).Cells(1).Text)
                End If
            Next
        End With
        GetAllSelectData = strWordNums.ToString
    End Function

    ''' <summary>
    ''' Pre-checks each data row whose word number (cell 1) and pay number (cell 3) equal the
    ''' query-string values, so the requested record is selected by default.
    ''' </summary>
    Private Sub GridView1_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles GridView1.RowDataBound
        Dim CBdgSelect As CheckBox
        With e.Row
            If .RowType = DataControlRowType.DataRow AndAlso .Cells(1).Text = strAcmWordNum AndAlso .Cells(3).Text = intAcpPayNo Then
                CBdgSelect = DirectCast(.FindControl("CBdgSelect"), CheckBox)
                CBdgSelect.Checked = True
            End If
        End With
    End Sub

    ''' <summary>
    ''' Toggles the order through the hidden TBOrderTxt, which keeps the last order text across
    ''' postbacks. With "acpMoney ASC" stored, clicking acpMoney gives "acpMoney DESC" and clicking
    ''' acpMemo gives "acpMemo ASC".
    ''' </summary>
    Private Sub GridView1_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles GridView1.Sorting
        Dim intColIdx As Integer
        Dim strOrderTxt, strOrderPic As String
        If TBOrderTxt.Value = "" Then
            '空值
            strOrderTxt = e.SortExpression & " ASC"
            strOrderPic = "▲"
        Else
            '有值
            If Not TBOrderTxt.Value.IndexOf(e.SortExpression) < 0 Then
                '有該欄位的排序
                If TBOrderTxt.Value.IndexOf("ASC") > 0 Then
                    '原本是升冪
                    strOrderTxt = e.SortExpression & " DESC"
                    strOrderPic = "▼"
                Else
                    '原本不是升冪
                    strOrderTxt = e.SortExpression & " ASC"
                    strOrderPic = "▲"
                End If
            Else
                '沒有該欄位的排序
                strOrderTxt = e.SortExpression & " ASC"
                strOrderPic = "▲"
            End If
        End If
        ' Strips both arrows from every header, then marks only the column being sorted, so just
        ' one arrow shows.
        With Me.GridView1
            For intColIdx = 0 To .Columns.Count - 1
                .Columns(intColIdx).HeaderText = Replace(.Columns(intColIdx).HeaderText, "▼", "")
                .Columns(intColIdx).HeaderText = Replace(.Columns(intColIdx).HeaderText, "▲", "")
                '排序的欄位
                If .Columns(intColIdx).SortExpression = e.SortExpression Then
                    .Columns(intColIdx).HeaderText &= strOrderPic
                End If
            Next
        End With
        ' Saved before rebinding so the next click can toggle against it.
        TBOrderTxt.Value = strOrderTxt
        BindGrid1(strOrderTxt)
    End Sub

    ''' <summary>
    ''' Turns the checked rows into an extra SQL condition for the report query, falling back to the
    ''' query-string record when none is checked. The result is exported as Excel, ordered by
    ''' GroupNo.
    ''' </summary>
    Protected Sub BtnPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnPrint.Click
        Dim intRowIdx As Integer
        Dim objDT As System.Data.DataTable = Nothing
        Dim strOrderTxt As String = ""
        Dim strGroupCols As String = "1"
        Dim strSelectTxt As String

        If strRptFlag = "Gen01" Then
            With GridView1
                For intRowIdx = 0 To .Rows.Count - 1
                    If DirectCast(.Rows(intRowIdx).FindControl("CBdgSelect"), CheckBox).Checked = True Then
                        If strSelectTxt <> "" Then strSelectTxt = strSelectTxt & "  "
                        ' Each checked row adds " Or (...)" with its word number, its pay number
                        ' and the page's pay year.
                        strSelectTxt = strSelectTxt & " Or ( acmWordNum='" & .Rows(intRowIdx).Cells(1).Text & "' And P.acpPayNo=" & .Rows(intRowIdx).Cells(3).Text & " And P.acpPayYear =" & intAcpPayYear & ")" & vbCrLf
                    End If
                Next
            End With
            ' None checked: one clause for the requested record, with its opening parenthesis left
            ' open for the line below to close.
            If strSelectTxt = "" Then
                strSelectTxt = strSelectTxt & " And ( (acmWordNum='" & strAcmWordNum & "' And P.acpPayNo=" & intAcpPayNo & " And P.acpPayYear =" & intAcpPayYear & ") " & vbCrLf
            Else
                ' The leading "1=0" lets the list start with "Or". Two checked rows give " And
                ' (1=0  Or (A) Or (B) )".
                strSelectTxt = " And (1=0 " & strSelectTxt
            End If
            ' Closes the parenthesis left open by either path.
            strSelectTxt = strSelectTxt & " ) " & vbCrLf
            objDT = DB.ActReports.DAT.CDC.GetGen01DT(strSelectTxt)
            strOrderTxt = " GroupNo"
            strGroupCols = "2"
        ElseIf strRptFlag = "Gen03" Then
            Dim strTmpTxt As String = ""
            With Me.GridView1
                For intRowIdx = 0 To .Rows.Count - 1
                    If DirectCast(.Rows(intRowIdx).FindControl("CBdgSelect"), CheckBox).Checked = True Then
                        If strTmpTxt <> "" Then strTmpTxt = strTmpTxt & " Or "
                        ' Here rows are joined with " Or " and wrapped in " And ( ... )" below, so
                        ' no 1=0 prefix is needed.
                        strTmpTxt = strTmpTxt & "  ( acmWordNum='" & Me.GridView1.Rows(intRowIdx).Cells(1).Text & "' And P.acpPayNo=" & Me.GridView1.Rows(intRowIdx).Cells(3).Text & " And P.acpPayYear =" & intAcpPayYear & ")" & vbCrLf

                    End If
                Next
            End With
            If strTmpTxt <> "" Then
                strTmpTxt = " And ( " & strTmpTxt & " ) " & vbCrLf
            Else
                strTmpTxt = " And (acmWordNum='" & Replace(strAcmWordNum, "'", "''") & "' And P.acpPayNo=" & intAcpPayNo & " And P.acpPayYear =" & intAcpPayYear & ") " & vbCrLf
            End If
            objDT = DB.ActReports.DAT.CDC.GetGen03DT(strTmpTxt)
            strOrderTxt = " GroupNo"
            strGroupCols = "2"
        End If
        '修改為Excel
        If Not objDT Is Nothing Then
            If objDT.Rows.Count > 0 Then
                ' The file is named after the report flag; the CBFormat checkbox is passed through
                ' to the export.
                ExcelHelper.ShowExcelObj.ShowExcel(objDT, strRptFlag & ".xls", strOrderTxt, CBFormat.Checked, Nothing, True, Nothing, 1, 0, strGroupCols, Nothing, Nothing)
            Else
                Show("找不到該筆資料列印。")
            End If
        End If
    End Sub

End Class
