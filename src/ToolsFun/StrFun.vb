Namespace Global.ToolsFun
    Public Class StrFun
        ''' <summary>
        ''' The names (column 1 of ds.Tables(0), matched on its Code column) of the codes in value
        ''' split at parSplit; a code with no row gives an empty name.
        ''' </summary>
        Public Shared Function GetNameRowsAry(ByVal ds As DataSet, ByVal parSplit As String, ByVal value As String) As String()
            Dim codes As String() = Split(value, parSplit)
            Dim names(codes.Length - 1) As String
            For i As Integer = 0 To codes.Length - 1
                Dim rows As DataRow() = ds.Tables(0).Select("Code='" & codes(i).Replace("'", "''") & "'")
                names(i) = If(rows.Length > 0, rows(0)(1) & "", "")
            Next
            Return names
        End Function

        ''' <summary>The names at the ranks parRanks ("a~b", 1-based) joined by parJoin.</summary>
        Public Shared Function GetNameRanks(ByVal names As String(), ByVal parRanks As String, ByVal parJoin As String) As String
            Dim ranks As String() = Split(parRanks, "~")
            Dim first As Integer = CInt(ranks(0)), last As Integer = CInt(ranks(ranks.Length - 1))
            Dim kept As New List(Of String)
            For rank As Integer = first To Math.Min(last, names.Length)
                kept.Add(names(rank - 1))
            Next
            Return String.Join(parJoin, kept)
        End Function
    End Class
End Namespace
