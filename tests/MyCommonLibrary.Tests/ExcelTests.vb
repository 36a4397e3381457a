Imports System.Windows.Forms
Imports Xunit
Imports MyCommonLibrary
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' Each test seeds a new workbook of the running Excel through its own Application, then calls the
''' library after ExcelUtilityClass.Init, as a caller does.
''' </summary>
Public Class ExcelTests
    ''' <summary>
    ''' The tests seed and read the workbook through mApp, while mUtility reaches the workbook on
    ''' its own after Init. Every assertion assumes both see the same active workbook and sheet.
    ''' </summary>
    Private ReadOnly mApp As New Excel.Application
    Private ReadOnly mUtility As New ExcelUtilityClass

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets a new workbook and a fresh
    ''' Init. The workbook is added before Init, as it is in a caller that already has one open.
    ''' </summary>
    Public Sub New()
        mApp.Workbooks.Add()
        mUtility.Init()
    End Sub

    ''' <summary>
    ''' A heading with "---" has two levels: "Sales---Q1" is expected to show "Sales" in an upper
    ''' row over "Q1" below it, while "Name" and "Day" fill only the lower row. Acme's 1234567.5
    ''' comes back as "1,234,567.5", its 0 as "0", and its DBNull as an empty cell.
    ''' </summary>
    Private Shared Function Sales() As DataTable
        Sales = New DataTable
        Sales.Columns.Add("Name")
        Sales.Columns.Add("Sales---Q1", GetType(Double))
        Sales.Columns.Add("Sales---Q2", GetType(Double))
        Sales.Columns.Add("Cost---Q1", GetType(Double))
        Sales.Columns.Add("Day")
        Sales.Rows.Add("Acme", 1234567.5, 0, DBNull.Value, "2024/01/05")
        Sales.Rows.Add("Bolt", 2, 3.25, 4, "5 Jan 2024")
    End Function

    ''' <summary>
    ''' Enumerating a two-dimensional array walks its last dimension fastest, so a block comes back
    ''' row by row: "B2:E5" gives B2 to E2, then B3 to E3. A single value is wrapped so it also
    ''' compares as an array.
    ''' </summary>
    Private Function Cells(ByVal mAddress As String) As Object()
        Dim mValues As Object = mApp.Range(mAddress).Value
        Return If(TypeOf mValues Is Array, CType(mValues, Array).Cast(Of Object).ToArray, {mValues})
    End Function

    ''' <summary>
    ''' Writes along one row from the address. Put("C2", "X1 Ex", Nothing, "Y2") fills C2 and E2 and
    ''' leaves D2 empty.
    ''' </summary>
    Private Sub Put(ByVal mAddress As String, ByVal ParamArray mValues() As Object)
        For i As Integer = 0 To mValues.Length - 1
            mApp.Range(mAddress).Offset(0, i).Value = mValues(i)
        Next
    End Sub

    ''' <summary>
    ''' Closes the next message box with the given answer once it is shown on this thread.
    ''' </summary>
    Private Shared Function Answer(ByVal mResult As DialogResult) As Timer
        ' A Windows Forms timer ticks only while the thread pumps messages, as a modal dialog
        ' does. For that reason Answer is called just before the library call that shows the box.
        Dim mTimer As New Timer With {.Interval = 200}
        AddHandler mTimer.Tick, Sub()
                                    If Application.OpenForms.Count > 0 Then
                                        mTimer.Stop()
                                        Application.OpenForms(0).DialogResult = mResult
                                    End If
                                End Sub
        mTimer.Start()
        Return mTimer
    End Function

    <Fact>
    Public Sub InitShowsExcelWithABusyCursorAndCloseRestoresIt()
        Assert.True(Excel.Application.Visible)
        Assert.Equal(2, Excel.Application.Cursor)
        mUtility.Close()
        Assert.Equal(-4143, Excel.Application.Cursor)
    End Sub

    <Fact>
    Public Sub ExportWritesStackedHeadingsNumbersCommentAndMergedRuns()
        ' With no range name, the export starts at the selected cell. Two heading rows and two
        ' data rows over five columns give $B$2:$F$5.
        mApp.Range("B2").Select()
        mUtility.mComment = "note"
        mUtility.mMergerHeaderMode = True
        mUtility.ExportToExcel(Sales)
        Assert.Equal({"XX_JALVITRO1"}, mUtility.GetRanges())
        Assert.Equal("$B$2:$F$5", mApp.Range("XX_JALVITRO1").Address)
        ' Row 2 holds the upper headings. "Sales" appears only in C2 because merging C2:D2 keeps
        ' only the top-left value. B2 stays empty because "Name" has no upper part.
        Assert.Equal({Nothing, "Sales", Nothing, "Cost", "Name", "Q1", "Q2", "Q1", "Acme", "1,234,567.5", "0", Nothing, "Bolt", "2", "3.25", "4"}, Cells("B2:E5"))
        Assert.Equal({"Day", "2024/01/05", "5 Jan 2024"}, Cells("F3:F5"))
        Assert.True(mApp.Range("C2:D2").MergeCells)
        Assert.False(mApp.Range("B2:C2").MergeCells)
        Assert.Equal("note", mUtility.GetComment("XX_JALVITRO1"))
        ' Names that differ only in case count as taken. With xx_jalvitro3 defined, the next
        ' export is numbered 4, one past the highest suffix, and not 2.
        mApp.Range("J1").Name = "xx_jalvitro3"
        mApp.Range("J2").Name = "XX_JALVITRO_old"
        mApp.Range("H2").Select()
        mUtility.ExportToExcel(Sales)
        Assert.Equal({"XX_JALVITRO1", "xx_jalvitro3", "XX_JALVITRO4", "XX_JALVITRO_old"}, mUtility.GetRanges())
        ' One heading over every column is merged whole; dates, booleans and text with a
        ' thousands separator keep their values.
        Dim mShared As New DataTable
        ' mMergerHeaderMode is still True from the first export, so the shared "Total" heading is
        ' merged.
        mShared.Columns.Add("Total---Day", GetType(Date))
        mShared.Columns.Add("Total---Paid", GetType(Boolean))
        mShared.Columns.Add("Total---Amount")
        mShared.Rows.Add(New Date(2024, 1, 5), True, "1,234")
        mApp.Range("B10").Select()
        mUtility.ExportToExcel(mShared)
        Assert.Equal({"Total", Nothing, Nothing, "Day", "Paid", "Amount", New Date(2024, 1, 5), True, "1,234"}, Cells("B10:D12"))
        Assert.True(mApp.Range("B10:D10").MergeCells)
    End Sub

    <Fact>
    Public Sub ExportOnANewSheetStampsTheIdentifierSkipsItsColumnAndRunsTheMacro()
        ' RunCalls is cleared so that Single() sees only this export's macro.
        mApp.RunCalls.Clear()
        mUtility.bNewSheet = True
        ' A1 is the identifier cell and gets the first row's Name, "Acme". The Name column itself
        ' is not written, so the headings start in A2. Merging is off, so "Sales" is written over
        ' both Q columns.
        mUtility.ExportToExcel(Sales, "", "A1", "Fmt(1,""b"")", ReportLayoutsEnum.SingleCompanySingleDateField_i_txn_d_txn_d)
        Assert.Equal(2, mApp.ActiveWorkbook.Sheets.Count)
        Assert.Equal("Sheet2", mApp.ActiveWorkbook.Sheets(2).Name)
        Assert.Equal("Sheet2", mUtility.GetActiveSheetName())
        Assert.Equal("Acme", mUtility.GetSingleCompanyID("XX_JALVITRO1", "A1"))
        Assert.Equal({"Sales", "Sales", "Cost", "Q1", "Q2", "Q1", "1,234,567.5", "0", Nothing}, Cells("A2:C4"))
        ' "Fmt(1,"b")" is expected to run as "Fmt " (with a trailing space), with the arguments
        ' "1" and "b" and the quotes stripped.
        Assert.Equal({"Fmt ", "1", "b"}, mApp.RunCalls.Single())
        ' With no identifier cell the table starts at A1 of the next new sheet.
        mUtility.ExportToExcel(Sales.DefaultView.ToTable(False, "Name", "Day"))
        Assert.Equal("Sheet3", mApp.Range("XX_JALVITRO2").Worksheet.Name)
        Assert.Equal("$A$1:$B$3", mApp.Range("XX_JALVITRO2").Address)
    End Sub

    <Fact>
    Public Sub ExportToAMissingRangeWritesNothing()
        ' An unknown range name makes the export write nothing. With no names in the workbook,
        ' GetRanges is expected to give Nothing rather than an empty array.
        mUtility.ExportToExcel(Sales, "Missing")
        Assert.Null(mUtility.GetRanges())
        Assert.Equal({Nothing}, Cells("A1"))
    End Sub

    <Fact>
    Public Sub GridExportWritesItsTableAndPassesEveryMacroArgument()
        ' Outside a form, the grid binds its DataSource only once it has a BindingContext.
        ' AllowUserToAddRows is off so that no blank new row gets exported.
        Dim mGrid As New DataGridView With {.AllowUserToAddRows = False, .BindingContext = New BindingContext, .DataSource = Sales()}
        mApp.RunCalls.Clear()
        ' Report covers only A1:B2 and is expected to grow to the whole exported block, $A$1:$E$4.
        mApp.Range("A1:B2").Name = "Report"
        ' "|||" separates macros; each one runs in order with its own arguments.
        mUtility.ExportToExcel(mGrid, "Report", "", "One(1)|||Two(1,2)")
        Assert.Equal("$A$1:$E$4", mApp.Range("Report").Address)
        Assert.Equal({Nothing, "Sales", "Sales", "Cost", "Name", "Q1", "Q2", "Q1", "Acme", "1,234,567.5", "0", Nothing}, Cells("A1:D3"))
        Assert.Equal({"One ", "1"}, mApp.RunCalls(0))
        Assert.Equal({"Two ", "1", "2"}, mApp.RunCalls(1))
        mUtility.bNewSheet = True
        mUtility.ExportToExcel(mGrid)
        Assert.Equal("Sheet2", mApp.Range("XX_JALVITRO1").Worksheet.Name)
        Assert.Equal("$A$1:$E$4", mApp.Range("XX_JALVITRO1").Address)
        ' Under a decimal comma numbers keep their fractions, dates and booleans their values, and
        ' a merged heading run shows its text.
        Dim mTable As New DataTable
        mTable.Columns.Add("Note")
        mTable.Columns.Add("Total---Day", GetType(Date))
        mTable.Columns.Add("Total---Paid", GetType(Boolean))
        mTable.Columns.Add("Total---Amount", GetType(Double))
        mTable.Rows.Add("1,234", New Date(2024, 1, 5), True, 3.25)
        mUtility.mMergerHeaderMode = True
        Dim mCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' Under de-DE, 3.25 is expected as "3,25", while the text "1,234" stays as written. The
        ' Finally restores the culture for later tests on this thread.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            mUtility.ExportToExcel(New DataGridView With {.AllowUserToAddRows = False, .BindingContext = New BindingContext, .DataSource = mTable})
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = mCulture
        End Try
        Assert.Equal({Nothing, "Total", Nothing, Nothing, "Note", "Day", "Paid", "Amount", "1,234", New Date(2024, 1, 5), True, "3,25"}, Cells("A1:D3"))
        Assert.True(mApp.Range("B1:D1").MergeCells)
    End Sub

    <Fact>
    Public Sub CompanyIdsAreReadDownAColumnAndAcrossARow()
        mApp.Range("B2:D6").Name = "Down"
        ' The read goes down column B from the row below the range's top-left B2. "a100 Acme Corp"
        ' repeats A100 in a different case and is expected to be dropped.
        Put("B3", "A100 Acme Corp")
        Put("B4", "B200")
        Put("B5", "a100 Acme Corp")
        Put("B6", "C300 Cee")
        ' The result is three lists joined by "==>", with each item followed by a comma: the first
        ' words, the full texts, and what follows the first word (empty for "B200").
        Assert.Equal("A100,B200,C300,==>A100 Acme Corp,B200,C300 Cee,==>Acme Corp,,Cee,", mUtility.GetCompanyID("Down", "0"))
        mApp.ActiveWorkbook.Sheets.Add()
        mApp.Range("B2:C2").Name = "Across"
        ' Mode "2" reads along row 2 from C2. D2 is empty and E2 lies past the range's end, yet
        ' "Y2" is still expected.
        Put("C2", "X1 Ex", Nothing, "Y2")
        Assert.Equal("X1,Y2,==>X1 Ex,Y2,==>Ex,,", mUtility.GetCompanyID("Across", "2"))
        mApp.ActiveWorkbook.Sheets.Add()
        mApp.Range("B2:C2").Name = "Commas"
        ' Commas inside a cell are expected to be removed, since the results separate their items
        ' with commas.
        Put("C2", "A01 Alpha Corp", "B02", "C03 Gamma, Inc")
        Assert.Equal("A01,B02,C03,==>A01 Alpha Corp,B02,C03 Gamma Inc,==>Alpha Corp,,Gamma Inc,", mUtility.GetCompanyID("Commas", "2"))
        ' A single cell gives the same lists as several cells do.
        mApp.ActiveWorkbook.Sheets.Add()
        mApp.Range("B2:B3").Name = "Solo"
        Put("B3", "A100 Acme Corp")
        Assert.Equal("A100,==>A100 Acme Corp,==>Acme Corp,", mUtility.GetCompanyID("Solo", "0"))
        Put("B3", "B200")
        Assert.Equal("B200,==>B200,==>,", mUtility.GetCompanyID("Solo", "0"))
    End Sub

    <Fact>
    Public Sub DatesAreReadDownAColumnAndAcrossARowUntilATextCell()
        mApp.Range("A1:C3").Name = "Down"
        ' The read starts at B2, one row and one column in from A1. Dates come back as yyyymmdd,
        ' "202402" stays as is, and the repeated 2024/01/05 appears only once.
        Put("B2", "2024/01/05")
        Put("B3", "2024/01/05")
        Put("B4", "202402")
        Put("B5", "Total")
        Put("B6", "2024/03/01")
        ' "Total" is text and ends the read, so B6 is never reached.
        Assert.Equal("20240105,202402,", mUtility.GetDate("Down", "0"))
        mApp.ActiveWorkbook.Sheets.Add()
        mApp.Range("A1:D1").Name = "Across"
        ' Across a row, the empty D2 is skipped without ending the read, and "2024/1/6" is padded
        ' to 20240106.
        Put("B2", "2024/1/6", "2024/02", Nothing, "20240301")
        Assert.Equal("20240106,202402,20240301,", mUtility.GetDate("Across", "1"))
    End Sub

    <Fact>
    Public Sub DatesPerFieldFollowTheirLabelInARowOrAColumn()
        mApp.Range("A1").Name = "Row"
        ' Values are taken from the row under each label that matches the field without regard to
        ' case; the date under "Item" is ignored.
        Put("B1", "Item", "ExpDate", "expdate")
        Put("B2", "2024/09/09", "2024/01/05", "20240201")
        Assert.Equal("20240105,20240201,", mUtility.GetDatePerField("ExpDate", "Row", "1"))
        mApp.ActiveWorkbook.Sheets.Add()
        mApp.Range("A1:A4").Name = "Column"
        ' Mode "8" reads labels down column A and takes the value to the right of each match,
        ' skipping "Other".
        Put("A2", "DateHD", "2024/03/01")
        Put("A3", "Other", "2024/04/01")
        Put("A4", "datehd", "202405")
        Assert.Equal("20240301,202405,", mUtility.GetDatePerField("DateHD", "Column", "8"))
    End Sub

    <Fact>
    Public Sub RangesCommentsSheetsAndMergesAreReadBack()
        mApp.Range("B2:C3").Name = "Data"
        ' A name that equals a sheet's name is expected to be left out of GetRanges; the other
        ' names come back sorted.
        mApp.Range("A1").Name = "Sheet1"
        Put("B2", "ID7")
        mApp.Range("B2").AddComment(Text:="hello")
        mApp.Range("D1").Name = "Totals"
        mApp.Range("E1").Name = "Prices"
        Assert.Equal({"Data", "Prices", "Totals"}, mUtility.GetRanges())
        Assert.True(mUtility.CheckRangeExist("Data"))
        Assert.False(mUtility.CheckRangeExist("Nope"))
        ' GetComment reads the comment on the range's top-left cell. A1 has no comment, which
        ' gives an empty string.
        Assert.Equal("hello", mUtility.GetComment("Data"))
        Assert.Equal("", mUtility.GetComment("Sheet1"))
        Assert.Equal("ID7", mUtility.GetSingleCompanyID("Data", "B2"))
        Assert.Equal("", mUtility.GetSingleCompanyID("Data", "C3"))
        mApp.ActiveWorkbook.Sheets.Add()
        Assert.Equal("Sheet2", mUtility.GetActiveSheetName())
        mUtility.SetActiveSheetName("Sheet1")
        Assert.Equal("Sheet1", mUtility.GetActiveSheetName())
        mApp.Range("B2:C2").MergeCells = True
        mUtility.UnMerge("Data")
        Assert.False(mApp.Range("B2:C2").MergeCells)
    End Sub

    <Fact>
    Public Sub CellPositionsAreReadCheckedAndMoved()
        Dim mRow As Integer, mColumn As Integer
        mApp.Range("C5").Select()
        ' Row and column come back through the ByRef arguments: C5 is row 5, column 3.
        mUtility.GetActiveCellPosition(mRow, mColumn)
        Assert.Equal({5, 3}, {mRow, mColumn})
        ' From the active cell C5, D6 is one row and one column away and fails. F6 (three columns
        ' right) and C7 (two rows down) both pass. "D" has no row and fails.
        Assert.False(mUtility.CheckCellPosition("D6", 2, 3))
        Assert.True(mUtility.CheckCellPosition("F6", 2, 3))
        Assert.True(mUtility.CheckCellPosition("C7", 2, 3))
        Assert.False(mUtility.CheckCellPosition("D", 2, 3))
        ' An empty address is expected to move the active cell one row down, from C5 to C6.
        mUtility.SetCellPosition("")
        Assert.Equal("$C$6", mApp.ActiveCell.Address)
        Excel.Application.Version = "11.0"
        Assert.Equal(256, mUtility.GetMaxColumnNumber())
        Excel.Application.Version = "16.0"
        Assert.Equal(500, mUtility.GetMaxColumnNumber())
    End Sub

    <Fact>
    Public Sub LastRowWithDataIsShownAndReturned()
        Put("A3", "x")
        Put("C7", "y")
        ' LastRowWithData shows its result in a message box, which this call answers. C7 is the
        ' lowest filled cell, so the result is 7.
        Answer(DialogResult.OK)
        Assert.Equal(7, mUtility.LastRowWithData())
    End Sub

    <Fact>
    Public Sub WriteExcelPutsTheRefreshStringAsTheCommentOrRefusesABadCell()
        Dim mRefresh As New ClassExcel03RefreshString With {.eArrField = {New ClassExcel03RefreshString.ClassEField("Q1", "Q1", "T1", "DOUBLE", 1)}}
        mRefresh.eCOID = "A1"
        mApp.Range("C3").Select()
        ' WriteExcel exports at C3 and stores GetRefreshString() as the comment, with Acme in A1.
        ' The Name column is left out, so Sales---Q1 lands in column C.
        Assert.True(mRefresh.WriteExcel(Sales))
        Assert.Equal(mRefresh.GetRefreshString(), mUtility.GetComment("XX_JALVITRO1"))
        Assert.Equal({"Acme"}, Cells("A1"))
        Assert.Equal({"Sales", "Q1", "1,234,567.5"}, Cells("C3:C5"))
        ' IW is column 257, and "5B" puts the row before the column. Each is expected to be
        ' refused with a message box, which Answer closes, and a False result.
        For Each mCell As String In {"IW1", "5B"}
            mRefresh.eCOID = mCell
            Answer(DialogResult.OK)
            Assert.False(mRefresh.WriteExcel(Sales))
        Next
    End Sub
End Class
