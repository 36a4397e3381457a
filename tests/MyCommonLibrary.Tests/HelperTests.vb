Imports Xunit
Imports MyCommonLibrary

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class HelperTests
    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so every test gets its own
    ''' ExcelUtilityClass.
    ''' </summary>
    Private ReadOnly mExcel As New ExcelUtilityClass

    <Fact>
    Public Sub ColumnNumbersAndLettersConvertBothWays()
        ' Columns count in base 26 without a zero digit: 27 is AA, and 256 = 9×26 + 22 gives IV.
        ' Lowercase letters convert back too.
        For Each mPair In {Tuple.Create(3, "C"), Tuple.Create(26, "Z"), Tuple.Create(27, "AA"), Tuple.Create(52, "AZ"), Tuple.Create(256, "IV")}
            Assert.Equal(mPair.Item2, mExcel.ConvertColumnNumberToLetter(mPair.Item1))
            Assert.Equal(mPair.Item1, mExcel.ConvertLetterToColumnNumber(mPair.Item2.ToLower))
        Next
    End Sub

    <Fact>
    Public Sub CellNamesParseAndColumnsPastTheLimitFail()
        Dim mRow As Integer, mColumn As Integer
        ' The row comes back before the column: b12 gives row 12, column 2.
        Assert.True(mExcel.GetCellPositionByName("b12", mRow, mColumn))
        Assert.Equal({12, 2}, {mRow, mColumn})
        Assert.False(mExcel.GetCellPositionByName("AB", mRow, mColumn))
        Assert.True(mExcel.CheckExcelColumnNumber("IV1"))
        ' IW is column 257, one past IV, so it fails. A name also needs both letters and digits.
        Assert.False(mExcel.CheckExcelColumnNumber("IW1"))
        Assert.False(mExcel.CheckExcelColumnNumber("C"))
        Assert.False(mExcel.CheckExcelColumnNumber("12"))
    End Sub

    <Fact>
    Public Sub DateTextIsCheckedAndPadded()
        ' Whole dates must be real days (2024 is a leap year, 2023 is not). Six- and four-digit
        ' forms pass when valid, and seven digits fail.
        Assert.True(mExcel.CheckYYYYMMDD("20240229"))
        Assert.False(mExcel.CheckYYYYMMDD("20230229"))
        Assert.True(mExcel.CheckYYYYMMDD("202402"))
        Assert.False(mExcel.CheckYYYYMMDD("202413"))
        Assert.True(mExcel.CheckYYYYMMDD("2024"))
        Assert.False(mExcel.CheckYYYYMMDD("2024011"))
        Assert.Equal("2024/01/15", mExcel.ConvertYYYYMMDD("2024/01/15"))
        ' A year and month lose the slash, while a full date stays as it is.
        Assert.Equal("202404", mExcel.ConvertYYYYMMDD("2024/04"))
        ' Parts after the first are padded to two digits. Text with three slashes comes back
        ' unchanged.
        Assert.Equal("2024/01/05", mExcel.toDoDate("2024/1/5"))
        Assert.Equal("3/04", mExcel.toDoDate("3/4"))
        Assert.Equal("1/2/3/4", mExcel.toDoDate("1/2/3/4"))
        Assert.False(mExcel.CheckTwoSlash("2024/01"))
    End Sub

    <Fact>
    Public Sub LayoutTablesGiveStartPositionsByLayoutNumber()
        ' Starting at -1 shows that each call writes the positions.
        Dim mRow As Integer = -1, mColumn As Integer = -1, bColumn As Boolean
        mExcel.GetCompanyStartPosition(CInt(ReportLayoutsEnum.ComboCompanySingleDateField_i_txn_d_txn_d_txn_f_txn_f), mRow, mColumn, bColumn, False)
        Assert.Equal({0, 2}, {mRow, mColumn})
        Assert.False(bColumn)
        ' Layouts 13 and 14 both start dates at row 0, column 1, whichever flag is passed.
        mExcel.GetDateStartPosition("13", True, mRow, mColumn, bColumn)
        Assert.Equal({0, 1}, {mRow, mColumn})
        mExcel.GetDateStartPosition("14", False, mRow, mColumn, bColumn)
        Assert.Equal({0, 1}, {mRow, mColumn})
        ' Field layout 0 starts at row 0, column 2.
        mExcel.GetFieldStartPosition("0", False, mRow, mColumn, bColumn)
        Assert.Equal({0, 2}, {mRow, mColumn})
        Assert.False(bColumn)
    End Sub

    <Fact>
    Public Sub HexPasswordsEncodeAndDecodeConsumingTheInput()
        Dim mText As String = "Ab1"
        ' Each character becomes two hex digits of its code, 'A' giving 41, and the passed
        ' variable is emptied.
        Assert.Equal("416231", New HexConverter().PasswordEncription(mText))
        Assert.Equal("", mText)
        Assert.Equal("Ab1", New HexConverter().PasswordDecription("416231"))
    End Sub

    <Fact>
    Public Sub CryptographyShiftsEachCharacterByItsPosition()
        Dim mCrypt As New MyCrytographyClass
        ' Each character moves forward by its zero-based position: a+0 = a, b+1 = c, c+2 = e.
        ' Decrypt moves back by the same amounts.
        Assert.Equal("ace", mCrypt.Encrypt("abc"))
        Assert.Equal("abc", mCrypt.Decrypt("ace"))
    End Sub

    Public Class Sample
        Public Property Id As Integer = 7
        Public Property Name As String = "x"
    End Class

    <Fact>
    Public Sub DynamicObjectReadsPropertiesByName()
        Dim mDynamic As New ClassDynamicObject
        Assert.Equal(7, mDynamic.GetPropertyValue("Id", New Sample))
        ' Each name or value is followed by '#'. An object without properties gives an empty
        ' string.
        Assert.Equal("Id#Name#", mDynamic.GetAllProperties(New Sample))
        Assert.Equal("7#x#", mDynamic.GetAllPropertyValues(New Sample))
        Assert.Equal("", mDynamic.GetAllProperties(New Object))
        Assert.Equal("", mDynamic.GetAllPropertyValues(New Object))
        ' A string's Length reads 2; its indexer Chars cannot be read without an index, so its slot
        ' stays empty.
        Assert.Equal("2##", mDynamic.GetAllPropertyValues("ab"))
    End Sub

    <Fact>
    Public Sub CommonModuleReadsTablesDatesAndMessages()
        Dim mTable As New DataTable
        mTable.Columns.Add("Id")
        mTable.Columns.Add("File")
        mTable.Rows.Add("1", "a.xls")
        mTable.Rows.Add("2", "b.xls")
        ' Only the File column comes back, one value per row.
        Assert.Equal({"a.xls", "b.xls"}, CommonModule.GetDatatableAsArray(mTable))
        Assert.Equal("2024/01/15", CommonModule.ConvertDateString("20240115"))
        ' Slashes go after the fourth and sixth characters with no length check.
        Assert.Equal("1234//", CommonModule.ConvertDateString("1234"))
        ' %1 becomes "%3" first, so the later %3 pass turns both placeholders into c.
        Assert.Equal("c-b-c", CommonModule.GetFullMessage("%1-%2-%3", "%3", "b", "c"))
    End Sub

    <Fact>
    Public Sub KeyFieldsGrowWithTheDatabaseKey()
        ' The number is how many key fields count: 1 covers coid, 2 adds mdate in any case, 4
        ' reaches no, and at 5 even coid fails.
        Assert.True(IsKeyField("coid", 1))
        Assert.False(IsKeyField("mdate", 1))
        Assert.True(IsKeyField("MDate", 2))
        Assert.False(IsKeyField("key3", 2))
        Assert.True(IsKeyField("no", 4))
        Assert.False(IsKeyField("coid", 5))
    End Sub

    <Fact>
    Public Sub FormatOptionsGiveReportTexts()
        Assert.Equal("WEEK", New ClassFMTOption.Table1().Frequency_WEEK)
        Dim mTable3 As New ClassFMTOption.Table3
        Assert.Equal({"SUM", "Average", "-", "%", ""}, {mTable3.FREQUENCY_S, mTable3.FREQUENCY_A, mTable3.FREQUENCY_NA, mTable3.UNIT_Percent, mTable3.UNIT_T})
    End Sub
End Class
