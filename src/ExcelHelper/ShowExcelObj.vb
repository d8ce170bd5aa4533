Imports System.Web
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel
Imports NPOI.SS.Util

Namespace Global.ExcelHelper
    Public Class ShowExcelObj
        ''' <summary>
        ''' Sends data (a DataTable; a DataSet, a sheet a table; or a SortedList, a sheet a DataTable
        ''' named by its key) as the .xls download fileName and ends the response. Each sheet holds a
        ''' header row of column names over the rows, with a page break before each row whose
        ''' pageBreakField value differs from the row above. Of the further arguments the sixth
        ''' (the tenth in all) is the number of copies; the others are accepted as the callers pass
        ''' them.
        ''' </summary>
        Public Shared Sub ShowExcel(ByVal data As Object, ByVal fileName As String, ByVal pageBreakField As String, ByVal landscape As Boolean, ByVal ParamArray printSetup() As Object)
            Dim copies As Short = If(printSetup.Length > 5, CShort(Val(printSetup(5) & "")), CShort(1))
            Dim workbook As New HSSFWorkbook()
            If TypeOf data Is DataSet Then
                For Each dt As DataTable In CType(data, DataSet).Tables
                    AddSheet(workbook, dt.TableName, dt, pageBreakField, landscape, copies)
                Next
            ElseIf TypeOf data Is SortedList Then
                For Each entry As DictionaryEntry In CType(data, SortedList)
                    AddSheet(workbook, CStr(entry.Key), CType(entry.Value, DataTable), pageBreakField, landscape, copies)
                Next
            Else
                Dim dt As DataTable = CType(data, DataTable)
                AddSheet(workbook, dt.TableName, dt, pageBreakField, landscape, copies)
            End If

            Dim response As HttpResponse = HttpContext.Current.Response
            response.Clear()
            response.ContentType = "application/vnd.ms-excel"
            response.AddHeader("Content-Disposition", "attachment; filename=" & HttpUtility.UrlPathEncode(fileName))
            workbook.Write(response.OutputStream)
            response.End()
        End Sub

        Private Shared Sub AddSheet(ByVal workbook As HSSFWorkbook, ByVal sheetName As String, ByVal dt As DataTable, ByVal pageBreakField As String, ByVal landscape As Boolean, ByVal copies As Short)
            Dim sheet As ISheet = workbook.CreateSheet(WorkbookUtil.CreateSafeSheetName(If(sheetName = "", "Sheet" & (workbook.NumberOfSheets + 1), sheetName)))
            sheet.PrintSetup.Landscape = landscape
            sheet.PrintSetup.Copies = copies
            Dim header As IRow = sheet.CreateRow(0)
            For c As Integer = 0 To dt.Columns.Count - 1
                header.CreateCell(c).SetCellValue(dt.Columns(c).ColumnName)
            Next
            Dim breakField As String = Trim(pageBreakField & "")
            Dim breakColumn As Integer = If(breakField = "", -1, dt.Columns.IndexOf(breakField))
            For r As Integer = 0 To dt.Rows.Count - 1
                Dim row As IRow = sheet.CreateRow(r + 1)
                For c As Integer = 0 To dt.Columns.Count - 1
                    Dim value As Object = dt.Rows(r)(c)
                    If IsDBNull(value) Then Continue For
                    If TypeOf value Is String OrElse Not IsNumeric(value) Then
                        row.CreateCell(c).SetCellValue(value.ToString())
                    Else
                        row.CreateCell(c).SetCellValue(CDbl(value))
                    End If
                Next
                If breakColumn >= 0 AndAlso r > 0 AndAlso dt.Rows(r)(breakColumn) & "" <> dt.Rows(r - 1)(breakColumn) & "" Then
                    sheet.SetRowBreak(r)
                End If
            Next
        End Sub
    End Class
End Namespace
