Imports ToolsFun.MsDbFun

Namespace Global.DB.ActReports.DAT
    ''' <summary>
    ''' The rows of the case and voucher reports. Visa kinds: "1" advance lines of actPayVisa
    ''' (acvPrePayFlag '1'), "2" actual lines of actPayVisa, "3" transfer lines of actPayVisa1. A visa
    ''' line belongs to case acmNo when IsNull(acmNoPrv, acmNo) = acmNo. GroupNo numbers the vouchers
    ''' (one per payment) in the voucher reports, and the pages in the paged ones.
    ''' </summary>
    Public Class CDC

        ''' <summary>
        ''' The visa lines of kinds parKinds that parWhere keeps (a condition on V, the line; M, its case;
        ''' P, its payment), each with its plan, outlay code and budget unit names and GroupNo a voucher.
        ''' With parColumns the lines are summed per voucher and those columns.
        ''' </summary>
        Friend Shared Function GetVisaDT(ByVal parWhere As String, ByVal parParams As Hashtable, ByVal parKinds As List(Of String), Optional ByVal parColumns As String = Nothing) As DataTable
            ' Each kind becomes its own parameter @kind0, @kind1 and so on, so the In list holds
            ' placeholders rather than kind text. The keys are written into the caller's
            ' parParams, which keeps these extra entries afterwards, and a caller key of the same
            ' name is overwritten.
            Dim strKinds As New List(Of String)
            For i As Integer = 0 To parKinds.Count - 1
                strKinds.Add("@kind" & i)
                parParams("@kind" & i) = parKinds(i)
            Next
            ' A stage with no kinds keeps no line: SQL Server takes no empty In list.
            If strKinds.Count = 0 Then strKinds.Add("Null")
            ' V merges both visa tables into one shape. actPayVisa lines get acpPayNo1 0 and kind
            ' '1' or '2' by the advance flag, with a null flag giving '2'; actPayVisa1 lines are
            ' kind '3'. Money is acvMoney plus acvAdjustMoney with nulls as 0, so 1000 and -200
            ' give 800. Dense_Rank runs after the Where, so GroupNo numbers only the kept
            ' vouchers, without gaps. For example, lines of payment 5, of payment 7 and of
            ' transfer 2 under payment 7 get 1, 2 and 3. Only the actMain join is inner.
            Dim strSql As String =
                " Select V.acmYear, M.acmWordNum, V.acmNo, V.acpPayYear, V.acpPayNo, V.acpPayNo1, V.VisaKind " & vbCrLf &
                "      , V.acvPlanCode, PC.plnPlanName, V.acvOutlayCode, OC.oulOutlayName " & vbCrLf &
                "      , IsNull(M.acmBgtUnitNo, M.acmWorkUnitNo) As BgtUnitNo, BD.dptName As BgtUnitName " & vbCrLf &
                "      , V.Money, P.acpEtcPayment " & vbCrLf &
                "      , Dense_Rank() Over (Order By V.acmYear, V.acmNo, V.acpPayYear, V.acpPayNo, V.acpPayNo1) As GroupNo " & vbCrLf &
                " From ( " & vbCrLf &
                "     Select acmYear, IsNull(acmNoPrv, acmNo) As acmNo, acpPayYear, acpPayNo, 0 As acpPayNo1, acpPayNoPrv " & vbCrLf &
                "          , (Case When IsNull(acvPrePayFlag, '0')='1' Then '1' Else '2' End) As VisaKind " & vbCrLf &
                "          , acvPlanCode, acvOutlayCode, IsNull(acvMoney, 0) + IsNull(acvAdjustMoney, 0) As Money " & vbCrLf &
                "       From actPayVisa " & vbCrLf &
                "     Union All " & vbCrLf &
                "     Select acmYear, IsNull(acmNoPrv, acmNo), acpPayYear, acpPayNo, acpPayNo1, acpPayNoPrv, '3' " & vbCrLf &
                "          , acvPlanCode, acvOutlayCode, IsNull(acvMoney, 0) + IsNull(acvAdjustMoney, 0) " & vbCrLf &
                "       From actPayVisa1 " & vbCrLf &
                "      ) V " & vbCrLf &
                "      Join actMain M On M.acmYear=V.acmYear And M.acmNo=V.acmNo " & vbCrLf &
                "      Left Join actPay P On P.acmYear=V.acmYear And P.acmNo=V.acmNo And P.acpPayYear=V.acpPayYear And P.acpPayNo=V.acpPayNo " & vbCrLf &
                "      Left Join codPlanCode PC On PC.codCodeVer=V.acmYear And PC.plnPlanCode=V.acvPlanCode " & vbCrLf &
                "      Left Join codOutlayCode OC On OC.codCodeVer=V.acmYear And OC.oulOutlayCode=V.acvOutlayCode " & vbCrLf &
                "      Left Join codDepartName BD On BD.dptCode=IsNull(M.acmBgtUnitNo, M.acmWorkUnitNo) " & vbCrLf &
                " Where V.VisaKind In (" & String.Join(", ", strKinds) & ") " & parWhere
            ' Ungrouped lines keep every column and are ordered by voucher, then plan code, then
            ' outlay code.
            If parColumns Is Nothing Then
                strSql &= " Order By GroupNo, V.acvPlanCode, V.acvOutlayCode "
            Else
                ' When grouped, the filtered query becomes subquery L, and only GroupNo,
                ' parColumns and the summed Money remain. parColumns must name output columns of
                ' that query without a V or M prefix, such as "acvOutlayCode, oulOutlayName".
                ' GroupNo is computed inside L, so the voucher numbers survive the summing.
                strSql = " Select GroupNo, " & parColumns & ", Sum(Money) As Money From ( " & strSql & " ) L " & vbCrLf &
                         " Group By GroupNo, " & parColumns & " Order By GroupNo, " & parColumns
            End If
            ' GetDbTable receives parParams together with the @kind entries added above.
            Return GetDbTable(strSql, parParams)
        End Function

        ''' <summary>
        ''' The visa lines of kinds parKinds of case parAcmNo and its payment: a payment key of 0 does
        ''' not filter on it.
        ''' </summary>
        Friend Shared Function GetPayVisaDT(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcpPayYear As Integer, ByVal parAcpPayNo As Integer, ByVal parAcpPayNoPrv As Integer, ByVal parAcmNo1 As Integer, ByVal parAcpPayNo1 As Integer, ByVal parKinds As List(Of String), Optional ByVal parColumns As String = Nothing) As DataTable
            ' A fresh table is built on each call, since GetVisaDT adds its kind keys to it.
            Dim parParams As New Hashtable From {{"@acmYear", parAcmYear}, {"@acmNo", parAcmNo}, {"@acpPayYear", parAcpPayYear},
                                                 {"@acpPayNo", parAcpPayNo}, {"@acpPayNoPrv", parAcpPayNoPrv}, {"@acmNo1", parAcmNo1}, {"@acpPayNo1", parAcpPayNo1}}
            ' V.acmNo is the line's acmNoPrv case when that is set. The three leading keys always
            ' filter, and each later key is skipped at 0. A null acpPayNoPrv or acmNo1 counts as
            ' 0, so such lines fail a nonzero key. A line with no actPay row also fails a nonzero
            ' parAcmNo1, because P.acmNo1 is then null.
            Return GetVisaDT(" And V.acmYear=@acmYear And V.acmNo=@acmNo And V.acpPayYear=@acpPayYear " & vbCrLf &
                             " And (@acpPayNo=0 Or V.acpPayNo=@acpPayNo) And (@acpPayNoPrv=0 Or IsNull(V.acpPayNoPrv, 0)=@acpPayNoPrv) " & vbCrLf &
                             " And (@acmNo1=0 Or IsNull(P.acmNo1, 0)=@acmNo1) And (@acpPayNo1=0 Or V.acpPayNo1=@acpPayNo1) ",
                             parParams, parKinds, parColumns)
        End Function

        ''' <summary>The visa kinds of a visa stage: P 1 and 2, PM 2 and 3, P1 3; none at any other.</summary>
        Friend Shared Function GetStageKinds(ByVal parVisaStage As String) As List(Of String)
            ' Returns a new list on each call, so callers may change it. An unknown or Nothing
            ' stage gives an empty list, which GetVisaDT turns into a query that keeps no line.
            Select Case parVisaStage
                Case "P" : Return New List(Of String)({"1", "2"})
                Case "PM" : Return New List(Of String)({"2", "3"})
                Case "P1" : Return New List(Of String)({"3"})
            End Select
            Return New List(Of String)
        End Function

        ''' <summary>
        ''' Numbers the pages in GroupNo: the first parPage1Qty rows are page 1, then parPage2Qty rows
        ''' a page (0: no limit).
        ''' </summary>
        Friend Shared Function SetPageGroupNo(ByVal dt As DataTable, ByVal parPage1Qty As Integer, ByVal parPage2Qty As Integer) As DataTable
            ' Adds the column to the caller's table and returns that same table. The table must
            ' not already hold a GroupNo column, or Columns.Add throws.
            dt.Columns.Add("GroupNo", GetType(Integer))
            For i As Integer = 0 To dt.Rows.Count - 1
                ' A parPage1Qty of 0 or less puts every row on page 1, whatever parPage2Qty is.
                ' With a positive first size and parPage2Qty 0, every later row goes to page 2.
                If parPage1Qty <= 0 OrElse i < parPage1Qty Then
                    dt.Rows(i)("GroupNo") = 1
                ElseIf parPage2Qty <= 0 Then
                    dt.Rows(i)("GroupNo") = 2
                Else
                    ' With 10 and 20, rows 0 to 9 are page 1 and rows 10 to 29 are page 2, since
                    ' (i - 10) \ 20 is 0 for them. Row 30 is page 3.
                    dt.Rows(i)("GroupNo") = 2 + (i - parPage1Qty) \ parPage2Qty
                End If
            Next
            Return dt
        End Function

        ''' <summary>The case head (actMain, or actMain1 for acmNo1) and its product lines, paged.</summary>
        Public Shared Function GetProd01DT_NTPH(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, Optional ByVal parUnused3 As Object = Nothing, Optional ByVal parAcmWordNum As String = Nothing, Optional ByVal parUnused5 As Integer = -1, Optional ByVal parUnused6 As Object = Nothing, Optional ByVal parUnused7 As Object = Nothing, Optional ByVal parUnused8 As Object = Nothing, Optional ByVal parAcmNo1 As Integer = 0, Optional ByVal parPage1Qty As Integer = 0, Optional ByVal parPage2Qty As Integer = 0, Optional ByVal parRptStyle As String = Nothing) As SortedList
            ' One parameter table serves both queries below.
            Dim parParams As New Hashtable From {{"@acmYear", parAcmYear}, {"@acmNo", parAcmNo}, {"@acmNo1", parAcmNo1}}
            Dim dtHead As DataTable
            ' With acmNo1 0 the head is the case row itself. Otherwise it is the actMain1 sub-case
            ' row, which takes its word number and work unit from the parent case, and the
            ' parent's kid number when the sub-case has none.
            If parAcmNo1 = 0 Then
                dtHead = GetDbTable(" Select M.acmYear, M.acmNo, M.acmWordNum, M.acmKidNum, M.acmFormName, M.acmMoney, BD.dptName As WorkUnitName " & vbCrLf &
                                    "   From actMain M Left Join codDepartName BD On BD.dptCode=M.acmWorkUnitNo " & vbCrLf &
                                    "  Where M.acmYear=@acmYear And M.acmNo=@acmNo", parParams)
            Else
                dtHead = GetDbTable(" Select M1.acmYear, M1.acmNo, M1.acmNo1, M.acmWordNum, IsNull(M1.acmKidNum, M.acmKidNum) As acmKidNum, M1.acmFormName, M1.acmMoney, BD.dptName As WorkUnitName " & vbCrLf &
                                    "   From actMain1 M1 Join actMain M On M.acmYear=M1.acmYear And M.acmNo=M1.acmNo " & vbCrLf &
                                    "        Left Join codDepartName BD On BD.dptCode=M.acmWorkUnitNo " & vbCrLf &
                                    "  Where M1.acmYear=@acmYear And M1.acmNo=@acmNo And M1.acmNo1=@acmNo1", parParams)
            End If
            ' IsNull(acmNo1, 0)=@acmNo1 makes acmNo1 0 keep only lines tied to no sub-case. This
            ' differs from GetCaseProdDT, where 0 keeps every line.
            Dim dtProd As DataTable = GetDbTable(" Select acdProdName, acdQty, acdPrice, acdMoney From actDtlProd " & vbCrLf &
                                                 "  Where acmYear=@acmYear And acmNo=@acmNo And IsNull(acmNo1, 0)=@acmNo1 Order By acdProdName", parParams)
            ' A SortedList orders by key, so Main comes before Prod, and only the product table is
            ' paged.
            Return New SortedList From {{"Main", dtHead}, {"Prod", SetPageGroupNo(dtProd, parPage1Qty, parPage2Qty)}}
        End Function

        ''' <summary>The payment's product lines (actPayDtlProd) with the case's acmEtcPayment, paged.</summary>
        Public Shared Function GetAcpPayProd01DT(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcpPayYear As Integer, ByVal parAcpPayNo As Integer, ByVal parAcpPayNo1 As Integer, ByVal parAcmNo1 As Integer, Optional ByVal parUnused7 As Object = Nothing, Optional ByVal parAcmWordNum As String = Nothing, Optional ByVal parUnused9 As Integer = -1, Optional ByVal parUnused10 As Object = Nothing, Optional ByVal parUnused11 As Object = Nothing, Optional ByVal parUnused12 As Object = Nothing, Optional ByVal parUnused13 As Integer = -1, Optional ByVal parPage1Qty As Integer = 0, Optional ByVal parPage2Qty As Integer = 0, Optional ByVal parRptStyle As String = Nothing) As DataTable
            ' The lines fetched by GetPayProdDT are paged in place.
            Return SetPageGroupNo(GetPayProdDT(parAcmYear, parAcmNo, parAcpPayYear, parAcpPayNo, parAcpPayNo1), parPage1Qty, parPage2Qty)
        End Function

        Private Shared Function GetPayProdDT(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcpPayYear As Integer, ByVal parAcpPayNo As Integer, ByVal parAcpPayNo1 As Integer) As DataTable
            ' The inner join to actMain puts the word number and acmEtcPayment on every line.
            ' acpPayNo1 0 keeps only lines with a null or 0 acpPayNo1.
            Return GetDbTable(" Select M.acmWordNum, PP.acpPayYear, PP.acpPayNo, PP.acpPayNo1, PP.apdProdName, PP.apdQty, PP.apdPrice, PP.apdMoney, M.acmEtcPayment " & vbCrLf &
                              "   From actPayDtlProd PP Join actMain M On M.acmYear=PP.acmYear And M.acmNo=PP.acmNo " & vbCrLf &
                              "  Where PP.acmYear=@acmYear And PP.acmNo=@acmNo And PP.acpPayYear=@acpPayYear And PP.acpPayNo=@acpPayNo " & vbCrLf &
                              "    And IsNull(PP.acpPayNo1, 0)=@acpPayNo1 Order By PP.apdProdName",
                              New Hashtable From {{"@acmYear", parAcmYear}, {"@acmNo", parAcmNo}, {"@acpPayYear", parAcpPayYear}, {"@acpPayNo", parAcpPayNo}, {"@acpPayNo1", parAcpPayNo1}})
        End Function

        ''' <summary>The case's product lines (actDtlProd, of acmNo1 when it is not 0) with the case head.</summary>
        Private Shared Function GetCaseProdDT(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcmNo1 As Integer) As DataTable
            ' acmNo1 0 keeps every line of the case, whether tied to a sub-case or not. A nonzero
            ' value keeps only that sub-case's lines.
            Return GetDbTable(" Select M.acmWordNum, M.acmKidNum, PD.acdProdName, PD.acdQty, PD.acdPrice, PD.acdMoney " & vbCrLf &
                              "   From actDtlProd PD Join actMain M On M.acmYear=PD.acmYear And M.acmNo=PD.acmNo " & vbCrLf &
                              "  Where PD.acmYear=@acmYear And PD.acmNo=@acmNo And (@acmNo1=0 Or PD.acmNo1=@acmNo1) Order By PD.acdProdName",
                              New Hashtable From {{"@acmYear", parAcmYear}, {"@acmNo", parAcmNo}, {"@acmNo1", parAcmNo1}})
        End Function

        ''' <summary>The meal request's lines (actDtlProd) with the case head, paged.</summary>
        Public Shared Function GetProd03DT(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, Optional ByVal parUnused3 As Object = Nothing, Optional ByVal parAcmWordNum As String = Nothing, Optional ByVal parUnused5 As Integer = -1, Optional ByVal parUnused6 As Object = Nothing, Optional ByVal parUnused7 As Object = Nothing, Optional ByVal parUnused8 As Object = Nothing, Optional ByVal parAcmNo1 As Integer = 0, Optional ByVal parPage1Qty As Integer = 0, Optional ByVal parPage2Qty As Integer = 0, Optional ByVal parRptStyle As String = Nothing) As DataTable
            ' Takes the lines of GetCaseProdDT and pages them.
            Return SetPageGroupNo(GetCaseProdDT(parAcmYear, parAcmNo, parAcmNo1), parPage1Qty, parPage2Qty)
        End Function

        ''' <summary>
        ''' The case's budget lines (actMainVisa), paged. parOulLevel above 0 cuts each outlay code to
        ''' its code at that level of codOutlayCode (the longest code of that level or above that starts
        ''' it); parIsSumOul sums the lines per outlay code.
        ''' </summary>
        Public Shared Function GetCase01DT(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, Optional ByVal parUnused3 As Object = Nothing, Optional ByVal parAcmWordNum As String = Nothing, Optional ByVal parUnused5 As Integer = -1, Optional ByVal parUnused6 As Object = Nothing, Optional ByVal parUnused7 As Object = Nothing, Optional ByVal parUnused8 As Object = Nothing, Optional ByVal parAcmNo1 As Integer = 0, Optional ByVal parPage1Qty As Integer = 0, Optional ByVal parPage2Qty As Integer = 0, Optional ByVal parRptStyle As String = Nothing, Optional ByVal parUnused13 As Object = Nothing, Optional ByVal parUnused14 As Object = Nothing, Optional ByVal parUnused15 As Object = Nothing, Optional ByVal parUnused16 As Object = Nothing, Optional ByVal parOulLevel As Integer = 0, Optional ByVal parIsSumOul As Boolean = False) As DataTable
            Dim parParams As New Hashtable From {{"@acmYear", parAcmYear}, {"@acmNo", parAcmNo}, {"@acmNo1", parAcmNo1}}
            ' Money here is acvMoney with no adjustment added. acmNo1 0 keeps only lines whose
            ' acmNo1 is null or 0.
            Dim dt As DataTable = GetDbTable(" Select MV.acvPlanCode, PC.plnPlanName, MV.acvOutlayCode, OC.oulOutlayName, MV.acvMoney As Money " & vbCrLf &
                                             "   From actMainVisa MV " & vbCrLf &
                                             "        Left Join codPlanCode PC On PC.codCodeVer=MV.acmYear And PC.plnPlanCode=MV.acvPlanCode " & vbCrLf &
                                             "        Left Join codOutlayCode OC On OC.codCodeVer=MV.acmYear And OC.oulOutlayCode=MV.acvOutlayCode " & vbCrLf &
                                             "  Where MV.acmYear=@acmYear And MV.acmNo=@acmNo And IsNull(MV.acmNo1, 0)=@acmNo1 " & vbCrLf &
                                             "  Order By MV.acvPlanCode, MV.acvOutlayCode", parParams)
            If parOulLevel > 0 Then
                ' Reads the year's codOutlayCode rows at parOulLevel or above, sorted by code, so
                ' a shorter code comes before the longer codes it begins.
                Dim dtOutlay As DataTable = GetDbTable(" Select oulOutlayCode, oulOutlayName From codOutlayCode " & vbCrLf &
                                                       "  Where codCodeVer=@acmYear And oulLevel<=@oulLevel Order By oulOutlayCode",
                                                       New Hashtable From {{"@acmYear", parAcmYear}, {"@oulLevel", parOulLevel}})
                For Each dr As DataRow In dt.Rows
                    Dim strCode As String = dr("acvOutlayCode") & ""
                    For Each drOutlay As DataRow In dtOutlay.Rows
                        ' The test always uses the line's code as read, and each match overwrites
                        ' the previous one, so the last match in code order wins. With '5' and
                        ' '51' in the table, '5103' ends as '51'. A code with no match keeps its
                        ' own code and name.
                        If strCode.StartsWith(drOutlay("oulOutlayCode") & "") Then
                            dr("acvOutlayCode") = drOutlay("oulOutlayCode")
                            dr("oulOutlayName") = drOutlay("oulOutlayName")
                        End If
                    Next
                Next
            End If
            If parIsSumOul Then
                ' The clone without the plan columns keeps acvOutlayCode, oulOutlayName and Money
                ' in that order, which the positional Rows.Add below relies on.
                Dim dtSum As DataTable = dt.Clone()
                dtSum.Columns.Remove("acvPlanCode")
                dtSum.Columns.Remove("plnPlanName")
                Dim rowsByCode As New Dictionary(Of String, DataRow)
                For Each dr As DataRow In dt.Rows
                    Dim strCode As String = dr("acvOutlayCode") & ""
                    ' The first line of each code creates that code's row with Money 0 and keeps
                    ' that line's name, and null codes all share the key "". Codes are cut before
                    ' this step, so at level 2 lines '5101' worth 100 and '5102' worth 50 sum to
                    ' one '51' row of 150.
                    If Not rowsByCode.ContainsKey(strCode) Then
                        rowsByCode(strCode) = dtSum.Rows.Add(dr("acvOutlayCode"), dr("oulOutlayName"), 0)
                    End If
                    ' Val turns a null Money into 0.
                    rowsByCode(strCode)("Money") += Val(dr("Money") & "")
                Next
                ' Sorting the view and copying it out gives a new table in code order, which
                ' SetPageGroupNo then pages.
                dtSum.DefaultView.Sort = "acvOutlayCode"
                dt = dtSum.DefaultView.ToTable()
            End If
            Return SetPageGroupNo(dt, parPage1Qty, parPage2Qty)
        End Function

        ''' <summary>
        ''' The repair request's lines: at M and M1 the case's product lines, at P, PM and P1 the
        ''' payment's; none at any other stage.
        ''' </summary>
        Public Shared Function GetCase02DT(ByVal parAcmYear As Integer, ByVal parAcmNoPrv As Integer, ByVal parAcmNo As Integer, ByVal parAcmNo1 As Integer, ByVal parAcpPayYear As Integer, ByVal parAcpPayNo As Integer, ByVal parAcpPayNo1 As Integer, ByVal parAcpPayNoPrv As Integer, Optional ByVal parUnused9 As Object = Nothing, Optional ByVal parUnused10 As Object = Nothing, Optional ByVal parUnused11 As Object = Nothing, Optional ByVal parVisaStage As String = Nothing, Optional ByVal parIsHakka As Boolean = False) As DataTable
            ' A nonzero parAcmNoPrv replaces parAcmNo as the case read at every stage.
            Dim intAcmNo As Integer = If(parAcmNoPrv = 0, parAcmNo, parAcmNoPrv)
            ' Any stage other than the five listed, Nothing included, gives an empty DataTable
            ' with no columns.
            Select Case parVisaStage
                Case "M", "M1"
                    Return GetCaseProdDT(parAcmYear, intAcmNo, parAcmNo1)
                Case "P", "PM", "P1"
                    Return GetPayProdDT(parAcmYear, intAcmNo, parAcpPayYear, parAcpPayNo, parAcpPayNo1)
            End Select
            Return New DataTable
        End Function

        ''' <summary>The advance lines (kind "1") of the payment, GroupNo a voucher.</summary>
        Public Shared Function GetGen06DT(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcmWordNum As String, ByVal parAcpPayYear As Integer, ByVal parAcpPayNo As Integer, Optional ByVal parUnused6 As Object = Nothing, Optional ByVal parUnused7 As Object = Nothing, Optional ByVal parUnused8 As Object = Nothing) As DataTable
            ' The zeros turn off the acpPayNoPrv, acmNo1 and acpPayNo1 filters, so every advance
            ' line of the payment is kept.
            Return GetPayVisaDT(parAcmYear, parAcmNo, parAcpPayYear, parAcpPayNo, 0, 0, 0, New List(Of String)({"1"}))
        End Function

        ''' <summary>
        ''' The voucher lines of the visa stage, GroupNo a voucher. parPrintAddVisa "1" keeps this
        ''' case's lines only; otherwise the lines of every case whose family word number
        ''' (IsNull(IsNull(acmTopWordNum, acmSourWordNum), acmWordNum)) is this word number come too.
        ''' </summary>
        Public Shared Function GetGen08DT(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcpPayYear As Integer, ByVal parAcpPayNo As Integer, ByVal parAcpPayNoPrv As Integer, ByVal parAcmWordNum As String, ByVal parAcpPayNo1 As Integer, ByVal parAcmNo1 As Integer, ByVal parVisaStage As String, ByVal parPrintAddVisa As String, Optional ByVal parKidNum As String = Nothing) As DataTable
            ' Appending "" means @acmWordNum is never Nothing. @onlyThis is 1 only when
            ' parPrintAddVisa is exactly "1".
            Dim parParams As New Hashtable From {{"@acmYear", parAcmYear}, {"@acmNo", parAcmNo}, {"@acpPayYear", parAcpPayYear}, {"@acpPayNo", parAcpPayNo},
                                                 {"@acpPayNoPrv", parAcpPayNoPrv}, {"@acmWordNum", parAcmWordNum & ""}, {"@acpPayNo1", parAcpPayNo1},
                                                 {"@acmNo1", parAcmNo1}, {"@onlyThis", If(parPrintAddVisa = "1", 1, 0)}, {"@acmKidNum", parKidNum}}
            ' With @onlyThis 0, a line passes either by its own case or by its family word number.
            ' So lines of related cases with the same year, payment year and payment keys are
            ' included too. The kinds come from GetStageKinds. The kid condition lets every line
            ' pass when @acmKidNum reaches SQL as Null.
            Return GetVisaDT(" And V.acmYear=@acmYear And V.acpPayYear=@acpPayYear " & vbCrLf &
                             " And (V.acmNo=@acmNo Or (@onlyThis=0 And IsNull(IsNull(M.acmTopWordNum, M.acmSourWordNum), M.acmWordNum)=@acmWordNum)) " & vbCrLf &
                             " And (@acpPayNo=0 Or V.acpPayNo=@acpPayNo) And (@acpPayNoPrv=0 Or IsNull(V.acpPayNoPrv, 0)=@acpPayNoPrv) " & vbCrLf &
                             " And (@acmNo1=0 Or IsNull(P.acmNo1, 0)=@acmNo1) And (@acpPayNo1=0 Or V.acpPayNo1=@acpPayNo1) " & vbCrLf &
                             " And (@acmKidNum Is Null Or M.acmKidNum=@acmKidNum) ",
                             parParams, GetStageKinds(parVisaStage))
        End Function

        ''' <summary>The lines of GetGen08DT, a table a voucher.</summary>
        Public Shared Function GetGen09DT(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcpPayYear As Integer, ByVal parAcpPayNo As Integer, ByVal parAcpPayNoPrv As Integer, ByVal parAcmWordNum As String, ByVal parAcpPayNo1 As Integer, ByVal parAcmNo1 As Integer, ByVal parVisaStage As String, ByVal parPrintAddVisa As String) As DataSet
            ' Lines come ordered by GroupNo, so the tables are created in ascending voucher order.
            Dim dt As DataTable = GetGen08DT(parAcmYear, parAcmNo, parAcpPayYear, parAcpPayNo, parAcpPayNoPrv, parAcmWordNum, parAcpPayNo1, parAcmNo1, parVisaStage, parPrintAddVisa)
            Dim ds As New DataSet
            For Each dr As DataRow In dt.Rows
                ' Tables are named GroupNo1, GroupNo2 and so on. No lines gives a DataSet with no
                ' tables.
                Dim strName As String = "GroupNo" & dr("GroupNo")
                If Not ds.Tables.Contains(strName) Then
                    ' Clone copies only the schema, and ImportRow then copies each line's values
                    ' into its voucher's table.
                    ds.Tables.Add(dt.Clone())
                    ds.Tables(ds.Tables.Count - 1).TableName = strName
                End If
                ds.Tables(strName).ImportRow(dr)
            Next
            Return ds
        End Function

        ''' <summary>The lines of GetGen08DT of the case kind Fee1 (parType "1", 健檢費) or Fee2 ("2", 直接核銷).</summary>
        Public Shared Function GetGen10DT(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcpPayYear As Integer, ByVal parAcpPayNo As Integer, ByVal parAcpPayNoPrv As Integer, ByVal parAcmWordNum As String, ByVal parAcpPayNo1 As Integer, ByVal parAcmNo1 As Integer, ByVal parVisaStage As String, ByVal parPrintAddVisa As String, ByVal parType As String) As DataSet
            Dim ds As New DataSet
            ' parType Nothing leaves the kid filter open. Otherwise "Fee" & parType, for example
            ' "Fee1" from "1", must equal acmKidNum.
            ds.Tables.Add(GetGen08DT(parAcmYear, parAcmNo, parAcpPayYear, parAcpPayNo, parAcpPayNoPrv, parAcmWordNum, parAcpPayNo1, parAcmNo1, parVisaStage, parPrintAddVisa, If(parType Is Nothing, Nothing, "Fee" & parType)))
            Return ds
        End Function

        ''' <summary>The payments' visa lines (kinds 1 and 2) that the batch menu's where text keeps, as Gen01 shows them.</summary>
        Public Shared Function GetGen01DT(ByVal parAcmYear As Integer, ByVal parWhere As String) As DataTable
            ' parWhere is appended after the year condition, so it must begin with And and may use
            ' the aliases V, M and P. The kinds are fixed at 1 and 2.
            Return GetVisaDT(" And V.acmYear=@acmYear " & parWhere, New Hashtable From {{"@acmYear", parAcmYear}}, New List(Of String)({"1", "2"}))
        End Function

        ''' <summary>The lines of GetGen01DT summed per plan code, as Gen03 shows them.</summary>
        Public Shared Function GetGen03DT(ByVal parAcmYear As Integer, ByVal parWhere As String) As DataTable
            ' Each row holds GroupNo, acvPlanCode, plnPlanName and the summed Money.
            Return GetVisaDT(" And V.acmYear=@acmYear " & parWhere, New Hashtable From {{"@acmYear", parAcmYear}}, New List(Of String)({"1", "2"}), "acvPlanCode, plnPlanName")
        End Function

        ''' <summary>The case's document rows (actMainDoc of the case itself, acmNo1 0).</summary>
        Public Shared Function GetGen21DT(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer) As DataTable
            ' Only documents whose acmNo1 is null or 0 are kept, so sub-case documents are left
            ' out.
            Return GetDbTable(" Select M.acmWordNum, MD.amdSubject, MD.amdContent " & vbCrLf &
                              "   From actMainDoc MD Join actMain M On M.acmYear=MD.acmYear And M.acmNo=MD.acmNo " & vbCrLf &
                              "  Where MD.acmYear=@acmYear And MD.acmNo=@acmNo And IsNull(MD.acmNo1, 0)=0",
                              New Hashtable From {{"@acmYear", parAcmYear}, {"@acmNo", parAcmNo}})
        End Function
    End Class
End Namespace
