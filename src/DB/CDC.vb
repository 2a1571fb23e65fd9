Imports System.Data.SqlClient
Imports ToolsFun

Namespace Global.DB.ActReports.DAT
    ''' <summary>The data of the voucher and payment reports, and PrintExcel, which writes the payment reports.</summary>
    Public Class CDC

        ' Payment lines: P is the payment (actPay, or actPay1 at stage P1), PV its lines, M the voucher,
        ' BD the budget unit of the line.
        Private Const PayVisaFrom As String = " From actPay{0} P" &
            " Join actPayVisa{0} PV On PV.acmYear=P.acmYear And IsNull(PV.acmNoPrv, PV.acmNo)=P.acmNo And PV.acpPayYear=P.acpPayYear And PV.acpPayNo=P.acpPayNo{1}" &
            " Join actMain M On M.acmYear=P.acmYear And M.acmNo=P.acmNo" &
            " Left Join codDepartName BD On BD.dptCode=IsNull(PV.acvBgtUnitNo, IsNull(M.acmBgtUnitNo, M.acmWorkUnitNo))" &
            " Where 1=1 "
        ' One group (GroupNo) a payment.
        Private Const PayGroupCols As String = "Dense_Rank() Over (Order By M.acmWordNum, P.acpPayYear, P.acpPayNo) As GroupNo, M.acmWordNum As 字號, P.acpPayNo As 付款編號"
        ' The one payment of the voucher that the keys name.
        Private Const PayKeys As String = " And P.acmYear=@acmYear And P.acmNo=@acmNo And P.acpPayYear=@acpPayYear And P.acpPayNo=@acpPayNo"
        ''' <summary>
        ''' These columns are shared by GetPord01DT and GetAcpPayPord01DT. Both queries must alias
        ''' the product table as PD and join the voucher as M.
        ''' </summary>
        Private Const ProdCols As String = "M.acmWordNum As 字號, PD.prdSerNo As 項次, PD.prdName As 品名, PD.prdSpec As 規格, PD.prdUnit As 單位, PD.prdQty As 數量, PD.prdPrice As 單價, PD.prdMoney As 金額, M.acmEtcPayment"

        ''' <summary>
        ''' Builds the whole payment-lines query as text in this order: select list, PayVisaFrom,
        ''' filter, then the Group By/Order By tail. Each caller's pieces may only use the aliases
        ''' P, PV, M and BD.
        ''' </summary>
        Private Shared Function GetPayVisaDT(ByVal parSelect As String, ByVal parVisaStage As String, ByVal parFilter As String, ByVal parGroupOrder As String, ByVal parParams() As SqlParameter) As DataTable
            ' Stage "P1" fills both placeholders. It reads actPay1/actPayVisa1 and ties each line
            ' to its payment's acpPayNo1 as well. Any other stage, Nothing included, reads
            ' actPay/actPayVisa with no extra join condition.
            Dim strSql As String = String.Format(PayVisaFrom, If(parVisaStage = "P1", "1", ""), If(parVisaStage = "P1", " And PV.acpPayNo1=P.acpPayNo1", ""))
            ' The filter lands right after "Where 1=1 ", so it must start with " And ". parParams
            ' must carry every @ name that the filter uses.
            Return MsDbFun.GetDbTable("Select " & parSelect & strSql & parFilter & parGroupOrder, parParams)
        End Function

        ''' <summary>憑證黏存單: the lines of the payments that parFilter (over P and M) selects, a GroupNo a payment.</summary>
        Public Shared Function GetGen01DT(ByVal parFilter As String, Optional ByVal parParams() As SqlParameter = Nothing, Optional ByVal parVisaStage As String = "P") As DataTable
            ' Dense_Rank numbers payments without gaps. For example, three lines of the first
            ' payment and two of the next get GroupNo 1,1,1,2,2. Order By 1 keeps each payment's
            ' lines together, and within a payment they follow line serial number.
            Return GetPayVisaDT(PayGroupCols & ", PV.acvPlanCode As 計畫代碼, PV.acvOutlayCode As 用途別代碼, PV.acvMemo As 摘要, PV.acvMoney As 金額", parVisaStage, parFilter, " Order By 1, PV.acvSerNo", parParams)
        End Function

        ''' <summary>支出科目分攤表: the amounts of the payments that parFilter selects, by plan and outlay code.</summary>
        Public Shared Function GetGen03DT(ByVal parFilter As String, Optional ByVal parParams() As SqlParameter = Nothing, Optional ByVal parVisaStage As String = "P") As DataTable
            ' Lines sharing a plan and outlay code fold into one summed amount. The Group By
            ' repeats every column that the Dense_Rank and the word/payment columns read. Order By
            ' 1, 4, 5 is GroupNo, plan code, outlay code.
            Return GetPayVisaDT(PayGroupCols & ", PV.acvPlanCode As 計畫代碼, PV.acvOutlayCode As 用途別代碼, Sum(PV.acvMoney) As 金額", parVisaStage, parFilter,
                                " Group By M.acmWordNum, P.acpPayYear, P.acpPayNo, PV.acvPlanCode, PV.acvOutlayCode Order By 1, 4, 5", parParams)
        End Function

        ''' <summary>
        ''' Writes the payment report parRptFlag (Gen01, Gen03, Gen031, Gen21) for the voucher and payment,
        ''' as a workbook when the page was asked with rptstyle 1 or 2, else as a page. At stage P1 the
        ''' lines come from actPay1/actPayVisa1. Gen01 with parPrintAddVisaFlag "0" adds the payments of
        ''' the other vouchers under the same top word number (the top voucher among them) in that payment year.
        ''' The other arguments are the callers' fixed settings; these reports do not read them.
        ''' </summary>
        Public Shared Sub PrintExcel(ByVal parRptFlag As String, ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcmNo1 As Integer, ByVal parAcmNo2 As Integer,
                                     ByVal parAcpPayYear As Integer, ByVal parAcpPayNo As Integer, ByVal parAcpPayNo1 As Integer, ByVal parAcmKidNum As String, ByVal parAcmWordNum As String,
                                     ByVal parPassFlag As Integer, ByVal parBgtUnitNo As String, ByVal parWorkUnitNo As String, ByVal parFilter As String, ByVal parPage1Qty As Integer, ByVal parPage2Qty As Integer,
                                     ByVal parPrintKind As Integer, ByVal parUserNo As String, ByVal parOrder As String, ByVal parTitle As String, ByVal parVer As String, ByVal parVisaStage As String, ByVal parPrintAddVisaFlag As String)
            ' Only the text before the first dot names the report, so "Gen01.xls" and "Gen01" both
            ' select gen01. A Nothing flag becomes "", which falls to Case Else.
            Dim strRptName As String = Split(parRptFlag & "", ".")(0)
            ' One parameter set serves every branch, and a query simply leaves unused names
            ' unread. @acmNo1 is read only by the Case Else query.
            Dim params() As SqlParameter = {New SqlParameter("@acmYear", parAcmYear), New SqlParameter("@acmNo", parAcmNo), New SqlParameter("@acmNo1", parAcmNo1),
                                            New SqlParameter("@acpPayYear", parAcpPayYear), New SqlParameter("@acpPayNo", parAcpPayNo), New SqlParameter("@acpPayNo1", parAcpPayNo1)}
            ' The base filter selects exactly the one payment named by the keys. At stage P1 the
            ' sub-payment number must match too.
            Dim strPay As String = PayKeys & If(parVisaStage = "P1", " And P.acpPayNo1=@acpPayNo1", "")
            Dim dt As DataTable
            Select Case LCase(strRptName)
                Case "gen01"
                    ' Any value other than "1", Nothing included, widens Gen01 to the sibling
                    ' vouchers.
                    If parPrintAddVisaFlag <> "1" Then
                        ' Keeps the one payment, plus every payment of the same voucher year and
                        ' payment year whose voucher C shares voucher T's root word number. The
                        ' root is acmTopWordNum, else acmSourWordNum, else acmWordNum. For
                        ' example, if T's top word number is A100 and C has no top but source
                        ' A100, C's payments are added. Sibling payments are not limited by
                        ' payment number. The "1=0 Or (1=1 ...)" wrapping lets the " And "-led
                        ' strPay sit inside an Or.
                        strPay = " And (1=0 Or (1=1" & strPay & ") Or (P.acmYear=@acmYear And P.acpPayYear=@acpPayYear And P.acmNo In (Select C.acmNo From actMain C Join actMain T On T.acmYear=C.acmYear" &
                                 " Where T.acmYear=@acmYear And T.acmNo=@acmNo And C.acmNo<>T.acmNo And IsNull(IsNull(C.acmTopWordNum, C.acmSourWordNum), C.acmWordNum)=IsNull(IsNull(T.acmTopWordNum, T.acmSourWordNum), T.acmWordNum))))"
                    End If
                    dt = GetGen01DT(strPay, params, parVisaStage)
                Case "gen03"
                    dt = GetGen03DT(strPay, params, parVisaStage)
                Case "gen031"
                    ' Sums lines per budget unit BD: the line's unit, else the voucher's budget
                    ' unit, else its work unit. Max gives one name per code because only the code
                    ' is grouped. Order By 3 sorts by unit code.
                    dt = GetPayVisaDT("M.acmWordNum As 字號, P.acpPayNo As 付款編號, BD.dptCode As 機關代碼, Max(BD.dptName) As 機關名稱, Sum(PV.acvMoney) As 金額", parVisaStage, strPay,
                                      " Group By M.acmWordNum, P.acpPayNo, BD.dptCode Order By 3", params)
                Case Else
                    ' Every other name, Gen21 included, lists the voucher's documents from
                    ' actMainDoc. This branch ignores the stage and the payment keys, and a null
                    ' acmNo1 matches 0.
                    dt = MsDbFun.GetDbTable("Select M.acmWordNum As 字號, MD.docNo As 文號, MD.docSubject As 主旨, MD.docContent As 說明 From actMainDoc MD Join actMain M On M.acmYear=MD.acmYear And M.acmNo=MD.acmNo" &
                                            " Where MD.acmYear=@acmYear And MD.acmNo=@acmNo And IsNull(MD.acmNo1,0)=@acmNo1", params)
            End Select
            ' An empty result shows a message instead of an empty sheet, so ShowExcel only ever
            ' receives rows.
            If dt.Rows.Count = 0 Then
                WebMsgFun.Show("找不到該筆資料列印。")
            Else
                ' rptstyle comes from the current request. A Val above 0 (such as 1 or 2) gives
                ' the workbook; a missing value, 0 or plain text gives the page. With no title
                ' passed, the heading becomes the file-name stem, such as "Gen03". ShowExcel ends
                ' the response.
                ExcelHelper.ShowExcelObj.ShowExcel(dt, strRptName & ".xls", Nothing, Val(HttpContext.Current.Request.QueryString("rptstyle") & "") > 0)
            End If
        End Sub

        ''' <summary>分批(期)付款表: the voucher's payments up to and including the payment parAcpPayYear/parAcpPayNo.</summary>
        Public Shared Function GetGen02DT(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcpPayYear As Integer, ByVal parAcpPayNo As Integer, ByVal parAcmNo1 As Integer, ByVal parAcmKidNum As String, ByVal parAcmWordNum As String,
                                          ByVal parBgtUnitNo As String, ByVal parWorkUnitNo As String, ByVal parFilter As String, ByVal parOrder As String, ByVal parUserNo As String, ByVal parTitle As String, ByVal parSelect As String, ByVal parVer As String) As DataTable
            ' Payments are ordered by year then number, up to the given one. For example, payment
            ' 2 of year 114 keeps every payment of 113 plus payments 1 and 2 of 114. Only the
            ' voucher keys, acmNo1 and the payment keys filter the rows; the other arguments are
            ' not read.
            Return MsDbFun.GetDbTable("Select M.acmWordNum As 字號, P.acpPayYear As 付款年度, P.acpPayNo As 期別, P.acpMoney As 付款金額, P.acpMemo As 摘要" &
                                      " From actPay P Join actMain M On M.acmYear=P.acmYear And M.acmNo=P.acmNo" &
                                      " Where P.acmYear=@acmYear And P.acmNo=@acmNo And IsNull(P.acmNo1,0)=@acmNo1 And (P.acpPayYear<@acpPayYear Or (P.acpPayYear=@acpPayYear And P.acpPayNo<=@acpPayNo))" &
                                      " Order By P.acpPayYear, P.acpPayNo",
                                      {New SqlParameter("@acmYear", parAcmYear), New SqlParameter("@acmNo", parAcmNo), New SqlParameter("@acmNo1", parAcmNo1),
                                       New SqlParameter("@acpPayYear", parAcpPayYear), New SqlParameter("@acpPayNo", parAcpPayNo)})
        End Function

        ''' <summary>預付款申請單: the lines of the voucher's (advance) payment; a payment year of 0 is the voucher's year.</summary>
        Public Shared Function GetGen06DT(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcmWordNum As String, ByVal parAcpPayYear As Integer, ByVal parAcpPayNo As Integer, ByVal parFilter As String, ByVal parOrder As String, ByVal parVer As String) As DataTable
            ' A payment year of 0 falls back to the voucher's own year before the keys are built.
            If parAcpPayYear = 0 Then parAcpPayYear = parAcmYear
            ' Reuses the Gen01 lines at the default stage P, filtered only by the four payment
            ' keys. No @acpPayNo1 is needed because only stage P1 reads it.
            Return GetGen01DT(PayKeys,
                              {New SqlParameter("@acmYear", parAcmYear), New SqlParameter("@acmNo", parAcmNo), New SqlParameter("@acpPayYear", parAcpPayYear), New SqlParameter("@acpPayNo", parAcpPayNo)})
        End Function

        ''' <summary>經費動支請示單: the voucher's request with its budget lines.</summary>
        Public Shared Function GetCase01DT(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcmKidNum As String, ByVal parAcmWordNum As String, ByVal parPassFlag As Integer, ByVal parBgtUnitNo As String, ByVal parWorkUnitNo As String, ByVal parFilter As String,
                                           ByVal parAcmNo1 As Integer, ByVal parPage1Qty As Integer, ByVal parPage2Qty As Integer, ByVal parRptStyle As String, ByVal parOrder As String, ByVal parUserNo As String, ByVal parTitle As String, ByVal parVer As String) As DataTable
            ' Returns one row per budget line in actVisa, with the voucher fields repeated on
            ' each. The applying unit is the work unit. The Left Join keeps lines whose unit has
            ' no codDepartName row, leaving the name empty.
            Return MsDbFun.GetDbTable("Select M.acmWordNum As 字號, BD.dptName As 申請單位, M.acmMemo As 事由, V.acvPlanCode As 計畫代碼, V.acvOutlayCode As 用途別代碼, V.acvBgtSourceCode As 預算來源, V.acvMoney As 金額" &
                                      " From actMain M Join actVisa V On V.acmYear=M.acmYear And V.acmNo=M.acmNo Left Join codDepartName BD On BD.dptCode=M.acmWorkUnitNo" &
                                      " Where M.acmYear=@acmYear And M.acmNo=@acmNo Order By V.acvSerNo",
                                      {New SqlParameter("@acmYear", parAcmYear), New SqlParameter("@acmNo", parAcmNo)})
        End Function

        ''' <summary>財務請購(修)單 of the voucher: its product rows, with the voucher's acmEtcPayment and budget source (acvBgtSourceCode).</summary>
        Public Shared Function GetPord01DT(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcmKidNum As String, ByVal parAcmWordNum As String, ByVal parPassFlag As Integer, ByVal parBgtUnitNo As String, ByVal parWorkUnitNo As String, ByVal parFilter As String,
                                           ByVal parAcmNo1 As Integer, ByVal parPage1Qty As Integer, ByVal parPage2Qty As Integer, ByVal parRptStyle As String, ByVal parOrder As String, ByVal parUserNo As String, ByVal parTitle As String, ByVal parVer As String) As DataTable
            ' The budget source is the greatest code over all the voucher's lines, so a voucher
            ' with several sources shows just one. A null product acmNo1 counts as 0.
            Return MsDbFun.GetDbTable("Select " & ProdCols & ", (Select Max(V.acvBgtSourceCode) From actVisa V Where V.acmYear=PD.acmYear And V.acmNo=PD.acmNo) As acvBgtSourceCode" &
                                      " From actDtlProd PD Join actMain M On M.acmYear=PD.acmYear And M.acmNo=PD.acmNo" &
                                      " Where PD.acmYear=@acmYear And PD.acmNo=@acmNo And IsNull(PD.acmNo1,0)=@acmNo1 Order By PD.prdSerNo",
                                      {New SqlParameter("@acmYear", parAcmYear), New SqlParameter("@acmNo", parAcmNo), New SqlParameter("@acmNo1", parAcmNo1)})
        End Function

        ''' <summary>財務請購(修)單 of a payment: its product rows, with the voucher's acmEtcPayment and the payment's budget source.</summary>
        Public Shared Function GetAcpPayPord01DT(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcpPayYear As Integer, ByVal parAcpPayNo As Integer, ByVal parAcpPayNo1 As Integer, ByVal parAcmNo1 As Integer, ByVal parAcmKidNum As String,
                                                 ByVal parAcmWordNum As String, ByVal parPassFlag As Integer, ByVal parBgtUnitNo As String, ByVal parWorkUnitNo As String, ByVal parFilter As String, ByVal parAcmNo2 As Integer,
                                                 ByVal parPage1Qty As Integer, ByVal parPage2Qty As Integer, ByVal parRptStyle As String, ByVal parOrder As String, ByVal parUserNo As String, ByVal parTitle As String, ByVal parVer As String) As DataTable
            ' Product rows must match acpPayNo1 exactly. The budget source is the greatest code
            ' over the payment's lines, which are matched through acmNoPrv when it is set, as
            ' PayVisaFrom does.
            Return MsDbFun.GetDbTable("Select PD.acpPayNo As 付款編號, " & ProdCols &
                                      ", (Select Max(PV.acvBgtSourceCode) From actPayVisa PV Where PV.acmYear=PD.acmYear And IsNull(PV.acmNoPrv, PV.acmNo)=PD.acmNo And PV.acpPayYear=PD.acpPayYear And PV.acpPayNo=PD.acpPayNo) As acvBgtSourceCode" &
                                      " From actPayDtlProd PD Join actMain M On M.acmYear=PD.acmYear And M.acmNo=PD.acmNo" &
                                      " Where PD.acmYear=@acmYear And PD.acmNo=@acmNo And PD.acpPayYear=@acpPayYear And PD.acpPayNo=@acpPayNo And PD.acpPayNo1=@acpPayNo1 Order By PD.prdSerNo",
                                      {New SqlParameter("@acmYear", parAcmYear), New SqlParameter("@acmNo", parAcmNo), New SqlParameter("@acpPayYear", parAcpPayYear),
                                       New SqlParameter("@acpPayNo", parAcpPayNo), New SqlParameter("@acpPayNo1", parAcpPayNo1)})
        End Function

    End Class
End Namespace
