Imports DB.ActReports.DAT
Imports ToolsFun.MsDbFun

Namespace Global.BL.Act.WS
    ''' <summary>Gen01, the voucher sheet: the visa lines of the kinds asked for, GroupNo a voucher.</summary>
    Public Class BLRptGen01
        ''' <summary>
        ''' Every key goes to CDC.GetPayVisaDT with no column list, so the rows are single visa
        ''' lines ordered by GroupNo, plan code and outlay code. parAcmYear, parAcmNo and
        ''' parAcpPayYear always filter. A 0 in parAcpPayNo, parAcpPayNoPrv, parAcmNo1 or
        ''' parAcpPayNo1 drops that one filter.
        ''' </summary>
        Public Shared Function GetPrintData(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcpPayYear As Integer, ByVal parAcpPayNo As Integer, ByVal parAcpPayNoPrv As Integer, ByVal parAcmNo1 As Integer, ByVal parAcpPayNo1 As Integer, ByVal parKinds As List(Of String)) As DataSet
            Return ToDataSet(CDC.GetPayVisaDT(parAcmYear, parAcmNo, parAcpPayYear, parAcpPayNo, parAcpPayNoPrv, parAcmNo1, parAcpPayNo1, parKinds))
        End Function

        ''' <summary>
        ''' Puts the table itself, not a copy, into a new DataSet for the report callers. A
        ''' DataTable can belong to one DataSet only, so a table already held by another set makes
        ''' Tables.Add throw.
        ''' </summary>
        Friend Shared Function ToDataSet(ByVal dt As DataTable) As DataSet
            Dim ds As New DataSet
            ds.Tables.Add(dt)
            Return ds
        End Function
    End Class

    ''' <summary>Gen03: the amounts of those lines summed per plan code, GroupNo a voucher.</summary>
    Public Class BLRptGen03
        ''' <summary>
        ''' Uses the same filters as Gen01, but the column list makes GetVisaDT sum Money per
        ''' voucher and plan. Each row holds GroupNo, acvPlanCode, plnPlanName and Money. For
        ''' example, two plan-A lines of 100 and 50 in voucher 1 come back as one row of 150.
        ''' </summary>
        Public Shared Function GetPrintData(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcpPayYear As Integer, ByVal parAcpPayNo As Integer, ByVal parAcpPayNoPrv As Integer, ByVal parAcmNo1 As Integer, ByVal parAcpPayNo1 As Integer, ByVal parKinds As List(Of String)) As DataSet
            Return BLRptGen01.ToDataSet(CDC.GetPayVisaDT(parAcmYear, parAcmNo, parAcpPayYear, parAcpPayNo, parAcpPayNoPrv, parAcmNo1, parAcpPayNo1, parKinds, "acvPlanCode, plnPlanName"))
        End Function
    End Class

    ''' <summary>Gen031: the amounts summed per budget unit (機關) and outlay code (科目), GroupNo a voucher.</summary>
    Public Class BLRptGen031
        ''' <summary>
        ''' The budget unit is the case's acmBgtUnitNo, or acmWorkUnitNo when that is null, so a
        ''' case with no budget unit is summed under its work unit. Rows carry GroupNo, the four
        ''' named columns and Money.
        ''' </summary>
        Public Shared Function GetPrintData(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcpPayYear As Integer, ByVal parAcpPayNo As Integer, ByVal parAcpPayNoPrv As Integer, ByVal parAcmNo1 As Integer, ByVal parAcpPayNo1 As Integer, ByVal parKinds As List(Of String)) As DataSet
            Return BLRptGen01.ToDataSet(CDC.GetPayVisaDT(parAcmYear, parAcmNo, parAcpPayYear, parAcpPayNo, parAcpPayNoPrv, parAcmNo1, parAcpPayNo1, parKinds, "BgtUnitNo, BgtUnitName, acvOutlayCode, oulOutlayName"))
        End Function
    End Class

    ''' <summary>Gen11: the amounts summed per outlay code (用途別), GroupNo a voucher.</summary>
    Public Class BLRptGen11
        ''' <summary>
        ''' Groups by outlay code alone, so lines of different plans with the same outlay code in
        ''' one voucher fall into one row.
        ''' </summary>
        Public Shared Function GetPrintData(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcpPayYear As Integer, ByVal parAcpPayNo As Integer, ByVal parAcpPayNoPrv As Integer, ByVal parAcmNo1 As Integer, ByVal parAcpPayNo1 As Integer, ByVal parKinds As List(Of String)) As DataSet
            Return BLRptGen01.ToDataSet(CDC.GetPayVisaDT(parAcmYear, parAcmNo, parAcpPayYear, parAcpPayNo, parAcpPayNoPrv, parAcmNo1, parAcpPayNo1, parKinds, "acvOutlayCode, oulOutlayName"))
        End Function
    End Class

    ''' <summary>Gen02, the payment batches (分批付款) of a case.</summary>
    Public Class BLRptGen02
        ''' <summary>Table 0: the case's payments up to this one, each with its amount and the running total.</summary>
        Public Shared Function GetPrintData(ByVal parAcmWordNum As String, ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcmNo1 As Integer, ByVal parUnused5 As Object, ByVal parAcpPayYear As Integer, ByVal parAcpPayNo As Integer, ByVal parAcpPayNoPrv As Integer, ByVal parAcpPayNo1 As Integer) As DataSet
            ' The window Sum runs after the Where, over payments in (acpPayYear, acpPayNo) order.
            ' Every earlier payment passes the filter, so TotalMoney is the case's cumulative
            ' amount up to each row. For example, payments 1, 2 and 3 of year 113 worth 500, 300
            ' and 200, asked for payment 2, give two rows with totals 500 and 800. A null acpMoney
            ' shows as null but adds 0 to the total.
            Return BLRptGen01.ToDataSet(GetDbTable(
                " Select M.acmWordNum, P.acpPayYear, P.acpPayNo, P.acpPayMonth, P.acpPayDay, P.acpMemo, P.acpMoney " & vbCrLf &
                "      , Sum(IsNull(P.acpMoney, 0)) Over (Order By P.acpPayYear, P.acpPayNo) As TotalMoney " & vbCrLf &
                "   From actPay P Join actMain M On M.acmYear=P.acmYear And M.acmNo=P.acmNo " & vbCrLf &
                "  Where P.acmYear=@acmYear And P.acmNo=@acmNo " & vbCrLf &
                "    And (P.acpPayYear<@acpPayYear Or (P.acpPayYear=@acpPayYear And P.acpPayNo<=@acpPayNo)) " & vbCrLf &
                "  Order By P.acpPayYear, P.acpPayNo",
                New Hashtable From {{"@acmYear", parAcmYear}, {"@acmNo", parAcmNo}, {"@acpPayYear", parAcpPayYear}, {"@acpPayNo", parAcpPayNo}}))
        End Function

        ''' <summary>The rows (tsbFieldName, tsbContent) kept for the main code, of kind parKind.</summary>
        Public Shared Function GettsbPayAttPaidFromDT(ByVal parMainCode As String, ByVal parKind As Integer) As DataTable
            ' Both the main code and the kind are bound as parameters and must match tsbMainCode
            ' and tsbKind exactly.
            Return GetDbTable(" Select tsbFieldName, tsbContent From tsbPayAttPaid Where tsbMainCode=@tsbMainCode And tsbKind=@tsbKind",
                              New Hashtable From {{"@tsbMainCode", parMainCode}, {"@tsbKind", parKind}})
        End Function
    End Class

    ''' <summary>Cash06: the case's payments.</summary>
    Public Class BLRptCash06
        Public Shared Function GetPrintData(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcmNo1 As Integer) As DataSet
            ' parAcmNo1 0 keeps every payment of the case. Any other value keeps only payments
            ' with that acmNo1, so payments whose acmNo1 is null drop out. Rows come in payment
            ' order with no running total, unlike Gen02.
            Return BLRptGen01.ToDataSet(GetDbTable(
                " Select M.acmWordNum, P.acpPayYear, P.acpPayNo, P.acpPayMonth, P.acpPayDay, P.acpMoney, P.acpMemo " & vbCrLf &
                "   From actPay P Join actMain M On M.acmYear=P.acmYear And M.acmNo=P.acmNo " & vbCrLf &
                "  Where P.acmYear=@acmYear And P.acmNo=@acmNo And (@acmNo1=0 Or P.acmNo1=@acmNo1) " & vbCrLf &
                "  Order By P.acpPayYear, P.acpPayNo",
                New Hashtable From {{"@acmYear", parAcmYear}, {"@acmNo", parAcmNo}, {"@acmNo1", parAcmNo1}}))
        End Function
    End Class
End Namespace
