Imports MyCommonLibrary

' A caller of the library: exports a small table into the running Excel (here the stand-in in
' stubs/Excel) and prints what the library and Excel read back.
Module Program
    Sub Main()
        Dim mTable As New DataTable
        mTable.Columns.Add("Company")
        mTable.Columns.Add("Sales---2024", GetType(Double))
        mTable.Columns.Add("Sales---2025", GetType(Double))
        mTable.Rows.Add("A100 Acme", 1234567.5, 1500000)
        mTable.Rows.Add("B200 Bolt", 98000, 101250.25)

        Dim mExcel As New ExcelUtilityClass With {.mComment = "Exported by the example"}
        mExcel.Init()
        mExcel.ExportToExcel(mTable)
        Dim mRangeName As String = mExcel.GetRanges()(0)
        Console.WriteLine("Range:   " & mRangeName)
        Console.WriteLine("Comment: " & mExcel.GetComment(mRangeName))
        mExcel.Close()

        Dim mValues As Object(,) = New Microsoft.Office.Interop.Excel.Application().Range(mRangeName).Value
        For r As Integer = 1 To mValues.GetUpperBound(0)
            Dim mRow As New List(Of String)
            For c As Integer = 1 To mValues.GetUpperBound(1)
                mRow.Add(String.Format("{0,-12}", mValues(r, c)))
            Next
            Console.WriteLine(String.Join("|", mRow))
        Next
    End Sub
End Module
