' Converts between A1-style cell references and column numbers, finds the last populated row of
' the active sheet in a late-bound Excel session, and looks up where the company, date and field
' blocks start for each report layout. GetCellPositionByName splits a reference into letters and
' digits and uses ConvertLetterToColumnNumber for the column. CheckExcelColumnNumber adds a column
' limit check on top of that parse, while ConvertColumnNumberToLetter goes the other way and
' GetCellPosition applies it to a cell object. The three layout lookups are fixed tables keyed by
' the layout ID and a Boolean, and they return a row offset, a column offset and an orientation
' flag through ByRef parameters. The sheet work needs the shared objExcel field to already hold an
' Excel application with an active sheet.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices.Marshal
Imports Microsoft.Win32
Imports System
Imports System.Text.RegularExpressions
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Exception
Imports System.Configuration.ConfigurationManager
Imports System.Array
Imports VB = Microsoft.VisualBasic

Partial Public Class ExcelUtilityClass

    ''' <summary>
    ''' Returns False when the reference cannot be parsed or when its column exceeds
    ''' cMaxExcelColumnLimit; the row is parsed but not range-checked here. For example, "AB3"
    ''' parses to column 28 and passes only if the limit is at least 28.
    ''' </summary>
    Public Function CheckExcelColumnNumber(ByVal mCellString As String) As Boolean
        Dim mColumn As Integer
        Dim mRow As Integer

        If GetCellPositionByName(mCellString, mRow, mColumn) = False Then
            Return False
        End If

        If mColumn > cMaxExcelColumnLimit Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Splits a reference such as "AB12" into column 28 and row 12, returns them through the ByRef
    ''' parameters, and returns True. The letters are the leading run of A to Z after upper-casing,
    ''' so "ab12" gives the same result, and everything after that run must be numeric. ColumnNumber
    ''' is written before the row is checked, so on a False return caused by a bad row it may
    ''' already hold a value while RowNumber keeps what was passed in.
    ''' </summary>
    Public Function GetCellPositionByName(ByVal mCellString As String, ByRef RowNumber As Integer, ByRef ColumnNumber As Integer) As Boolean
        Dim mColumnName As String = ""
        Dim i As Integer
        Dim mRowString As String

        mCellString = UCase(mCellString)
        ' The loop stops at the first non-letter, so a reference with no leading letters, such as
        ' "12", leaves mColumnName empty and the function returns False below.
        For i = 1 To mCellString.Length
            If mCellString.Substring(i - 1, 1) >= "A" And mCellString.Substring(i - 1, 1) <= "Z" Then
                mColumnName = mColumnName & mCellString.Substring(i - 1, 1)
            Else
                Exit For
            End If
        Next
        ' Mid is 1-based, so starting at the letter count plus one takes everything after the
        ' letters: "AB12" gives "12".
        mRowString = Mid(mCellString, mColumnName.Length + 1)
        ' This check must stay ahead of the conversion call, because ConvertLetterToColumnNumber
        ' never allocates its array for an empty name and its UBound call would then fail.
        If mColumnName = "" Then Return False
        ColumnNumber = ConvertLetterToColumnNumber(mColumnName)
        ' An empty remainder, as in "AB", is not numeric and returns False. IsNumeric also accepts
        ' decimals, which CInt rounds, so "A2.6" gives row 3; a row too large for Integer makes
        ' CInt throw instead of returning False.
        If IsNumeric(mRowString) = False Then
            Return False
        Else
            RowNumber = CInt(mRowString)
        End If

        Return True
    End Function

    ''' <summary>
    ''' Builds an A1-style reference from any object exposing column and row members, such as an
    ''' Excel Range; with Option Strict Off these members are resolved at run time, so an object
    ''' without them fails only when called. Column 3, row 7 gives "C7".
    ''' </summary>
    Private Function GetCellPosition(ByVal mCell As Object) As String
        GetCellPosition = ConvertColumnNumberToLetter(mCell.column) & mCell.row
    End Function

    ''' <summary>
    ''' Produces results of one or two letters: the quotient by 26 chooses an optional first letter
    ''' and the remainder chooses the last. Multiples of 26 take separate branches because their
    ''' remainder is zero and has to become Z. Input is expected to be 1 or more.
    ''' </summary>
    Public Function ConvertColumnNumberToLetter(ByVal ColumnNumber As Integer) As String
        'Purpose: Convert an integer to a column letter
        'Pass: Integer number to convert to a column letter
        'Returns the column letter by coverting the column number
        Dim mPrefixSuffix As Object
        Dim TotalCount As Object
        Dim mLetter As String
        Dim mBase As Integer

        ' mBase is the integer quotient and mPrefixSuffix is the fraction left over from true
        ' division. The fraction is zero exactly when ColumnNumber is a multiple of 26, which is
        ' what the Z branches test. For 27, mBase is 1, the fraction is about 0.038 and TotalCount
        ' is 1.
        mBase = ColumnNumber \ 26
        mPrefixSuffix = ColumnNumber / 26 - mBase
        'Get the prefix using the modulo function, such as A-Z representing 724
        TotalCount = ColumnNumber Mod 26
        'Setting up the suffix code based upon current multiple of 26

        'Set the prefix
        If mBase = 0 Then
            ' Below 26 there is no first letter, so 1 to 25 become A to Y from the suffix step
            ' alone; for example, 3 gives C.
            ConvertColumnNumberToLetter = ""
        ElseIf mBase = 1 And mPrefixSuffix = 0 Then
            ConvertColumnNumberToLetter = ""
            ' Exactly 26 is a single Z. The function exits here because the suffix step would
            ' otherwise turn remainder 0 into a non-letter.
            ConvertColumnNumberToLetter = "Z"
            Exit Function
        ElseIf mBase > 1 And mPrefixSuffix = 0 Then
            ' Other multiples of 26 end in Z with a first letter one step lower than mBase,
            ' because the Z absorbs one full group of 26: 52 gives mBase 2, so A then Z makes
            ' "AZ", and 78 gives "BZ".
            ConvertColumnNumberToLetter = Chr(64 + (mBase - 1))
            ConvertColumnNumberToLetter = ConvertColumnNumberToLetter & "Z"
            Exit Function
        Else
            ' In every other case the quotient maps directly to the first letter: 53 gives mBase 2
            ' and remainder 1, so B then A makes "BA".
            ConvertColumnNumberToLetter = Chr(64 + mBase)
        End If

        'Set the suffix
        mLetter = Chr(64 + TotalCount)
        ' The remainder 1 to 25 maps to A to Y as character code 64 plus the remainder, the same
        ' offset that ConvertLetterToColumnNumber subtracts.
        ConvertColumnNumberToLetter = ConvertColumnNumberToLetter & mLetter

    End Function


    'This function takes up to 256 letter combinations and returns the corresponding column number
    Public Function ConvertLetterToColumnNumber(ByVal LtrIn As String) As Integer
        ' Treats the letters as base-26 digits worth 1 to 26 each, most significant first: "AB" is
        ' 1×26 + 2 = 28 and "ZZ" is 26×26 + 26 = 702. The input is upper-cased first, so case does
        ' not matter.
        Dim ColumnNumber As Integer : ColumnNumber = 0
        Dim OrdinalValue As Integer
        Dim i As Integer
        Dim arrValue() As Integer
        Dim strX, Letter As String
        Dim strLen As Integer

        strX = "" : Letter = ""
        LtrIn = UCase(LtrIn)
        strLen = Len(LtrIn)
        For i = 1 To strLen
            strX = ""
            Letter = Mid(LtrIn, i, 1)
            ' ReDim Preserve grows the array by one slot per letter and never fills index 0, so
            ' UBound equals the letter count and the values sit at indexes 1 to strLen.
            ReDim Preserve arrValue(i)
            arrValue(i) = Asc(Letter) - 64					 'Convert the letter to a numeric, 
            'based upon the ANSI value.
        Next i
        ' The first letter gets the highest power, strLen − 1; for "AB" the powers are 1 and then
        ' 0.
        OrdinalValue = UBound(arrValue) - 1  'Start at the max value of entry and chop off one letter
        ' 26 ^ OrdinalValue is a Double, and with Option Strict Off the sum is converted back to
        ' Integer on each pass.
        For i = 1 To UBound(arrValue)	  'Loop through the number of good entries determined by the 
            'length of original entry
            ColumnNumber = ColumnNumber + ((arrValue(i) * (26 ^ OrdinalValue)))
            OrdinalValue = OrdinalValue - 1
        Next i

        Return ColumnNumber

    End Function

    ''' <summary>
    ''' Starts at the cell that SpecialCells returns for argument 11 on the active sheet and moves
    ''' upward while objExcel's CountA reports the whole row empty. The result is the lowest row at
    ''' or above that cell holding any value, or 1 when all of those rows are empty. The row number
    ''' is also shown in a modal message box before the function returns.
    ''' </summary>
    Public Function LastRowWithData() As Integer
        Dim mLastPopulatedRow As Integer
        Dim mObject As Object

        mObject = objExcel.ActiveSheet.Cells.SpecialCells(11)
        mLastPopulatedRow = mObject.Row
        ' The row-1 guard stops the loop from stepping above the first row of the sheet.
        While objExcel.CountA(objExcel.ActiveSheet.Rows(mLastPopulatedRow)) = 0 And mLastPopulatedRow <> 1
            mLastPopulatedRow = mLastPopulatedRow - 1
        End While
        MsgBox(mLastPopulatedRow)
        Return mLastPopulatedRow

    End Function

    'Gets the Starting row collumn for each layout.
    Public Sub GetCompanyStartPosition(ByVal mReportLayoutID As String, ByRef mStartRow As Integer, ByRef mStartCol As Integer, ByRef bColumnOriented As Boolean, ByVal bSingleDate As Boolean)

        ' Looks up the company block's start offsets and orientation for a layout. mReportLayoutID
        ' must be a numeric string, because CInt converts it before matching against
        ' ReportLayoutsEnum and throws on anything else. bSingleDate picks one of two tables that
        ' list the same 13 layouts with different values. An ID matching no case leaves mStartRow,
        ' mStartCol and bColumnOriented as the caller passed them. Unlike the date and field
        ' lookups, this method takes its Boolean selector as the last parameter.
        If bSingleDate = False Then
            'Single Date, Multiple Company
            Select Case CInt(mReportLayoutID)
                Case ReportLayoutsEnum.SingleCompanySingleDateField_i_txn_d_txn_d 'Field
                    mStartRow = 1
                    mStartCol = 0
                    bColumnOriented = True

                Case ReportLayoutsEnum.SingleCompanySingleDateField_txn_d_i_txn_f_txn_f 'Alternate i_txn_f_i_txn_f
                    mStartRow = 2
                    mStartCol = 0
                    bColumnOriented = True

                Case ReportLayoutsEnum.SingleCompanySingleDateField_txn_f_txn_f_i_txn_d_i_txn_d 'Data
                    mStartRow = 0
                    mStartCol = 1
                    bColumnOriented = False

                Case ReportLayoutsEnum.SingleCompanySingleDateField_txn_d_txn_d_txn_f_txn_f_i 'Alternate
                    mStartRow = 0
                    mStartCol = 1
                    bColumnOriented = False

                Case ReportLayoutsEnum.SingleCompanyMultipleDateField_i_txn_f_txn_d_txn_d 'Field
                    mStartRow = 2
                    mStartCol = 0
                    bColumnOriented = True

                Case ReportLayoutsEnum.ComboCompanyMultipleDateField_txn_f_txn_f_i 'Data
                    mStartRow = 1
                    mStartCol = 1
                    bColumnOriented = False

                Case ReportLayoutsEnum.ComboCompanyMultipleDateField_txn_f_txn_d_txn_f_i 'Alternate
                    mStartRow = 1
                    mStartCol = 1
                    bColumnOriented = False

                Case ReportLayoutsEnum.ComboCompanySingleDateField_i_txn_f_txn_f_txn_d_txn_d 'Field
                    mStartRow = 1
                    mStartCol = 0
                    bColumnOriented = True

                Case ReportLayoutsEnum.ComboCompanySingleDateField_i_txn_d_txn_d_txn_f_txn_f 'Alternate
                    mStartRow = 0
                    mStartCol = 2
                    bColumnOriented = False

                Case ReportLayoutsEnum.ComboCompanySingleDateField_txn_f_txn_f_txn_f_txn_d_txn_d_i 'Data
                    mStartRow = 1
                    mStartCol = 0
                    bColumnOriented = True

                Case ReportLayoutsEnum.ComboCompanySingleDateField_txn_f_txn_f_txn_d_txn_d_txn_f_i 'Misc
                    mStartRow = 1
                    mStartCol = 1
                    bColumnOriented = True

                ' Without bSingleDate this layout starts at column offset 2; in the other table
                ' below it drops to 1, and the orientation stays False in both.
                Case ReportLayoutsEnum.ComboCompanySingleDateField_txn_f_txn_f_txn_d_txn_d_txn_f_txn_d_i_txn_f 'Misc 2 / Icon at the End
                    mStartRow = 0
                    mStartCol = 2
                    bColumnOriented = False

                Case ReportLayoutsEnum.SingleCompanyMultipleDateField_i_txn_f_i_txn_f_txn_d_txn_d 'Journal Report
                    mStartRow = 1
                    mStartCol = 1
                    bColumnOriented = True
            End Select
        Else 'Group Info
            ' This table differs from the one above for most layouts; for example, the Journal
            ' Report layout moves from row 1, column 1 here in the first table to row 1, column 0.
            Select Case CInt(mReportLayoutID)
                Case ReportLayoutsEnum.SingleCompanySingleDateField_i_txn_d_txn_d 'Field
                    mStartRow = 1
                    mStartCol = 0
                    bColumnOriented = True

                Case ReportLayoutsEnum.SingleCompanySingleDateField_txn_d_i_txn_f_txn_f 'Alternate i_txn_f_i_txn_f
                    mStartRow = 1
                    mStartCol = 0
                    bColumnOriented = True

                Case ReportLayoutsEnum.SingleCompanySingleDateField_txn_f_txn_f_i_txn_d_i_txn_d 'Data
                    mStartRow = 0
                    mStartCol = 0
                    bColumnOriented = False

                Case ReportLayoutsEnum.SingleCompanySingleDateField_txn_d_txn_d_txn_f_txn_f_i 'Alternate
                    mStartRow = 0
                    mStartCol = 1
                    bColumnOriented = False

                Case ReportLayoutsEnum.SingleCompanyMultipleDateField_i_txn_f_txn_d_txn_d 'Field
                    mStartRow = 1
                    mStartCol = 0
                    bColumnOriented = True

                Case ReportLayoutsEnum.ComboCompanyMultipleDateField_txn_f_txn_f_i 'Data
                    mStartRow = 1
                    mStartCol = 0
                    bColumnOriented = False

                Case ReportLayoutsEnum.ComboCompanyMultipleDateField_txn_f_txn_d_txn_f_i 'Alternate
                    mStartRow = 0
                    mStartCol = 1
                    bColumnOriented = False

                Case ReportLayoutsEnum.ComboCompanySingleDateField_i_txn_f_txn_f_txn_d_txn_d 'Field
                    mStartRow = 0
                    mStartCol = 0
                    bColumnOriented = True

                Case ReportLayoutsEnum.ComboCompanySingleDateField_i_txn_d_txn_d_txn_f_txn_f 'Alternate
                    mStartRow = 0
                    mStartCol = 1
                    bColumnOriented = False

                Case ReportLayoutsEnum.ComboCompanySingleDateField_txn_f_txn_f_txn_f_txn_d_txn_d_i 'Data
                    mStartRow = 1
                    mStartCol = 0
                    bColumnOriented = True

                Case ReportLayoutsEnum.ComboCompanySingleDateField_txn_f_txn_f_txn_d_txn_d_txn_f_i 'Misc
                    mStartRow = 0
                    mStartCol = 1
                    bColumnOriented = True

                Case ReportLayoutsEnum.ComboCompanySingleDateField_txn_f_txn_f_txn_d_txn_d_txn_f_txn_d_i_txn_f 'Misc 2 / Icon at the End
                    mStartRow = 0
                    mStartCol = 1
                    bColumnOriented = False

                Case ReportLayoutsEnum.SingleCompanyMultipleDateField_i_txn_f_i_txn_f_txn_d_txn_d 'Journal Report
                    mStartRow = 1
                    mStartCol = 0
                    bColumnOriented = True
            End Select
        End If
    End Sub

    'Gets the Starting row collumn for each layout.
    Public Sub GetDateStartPosition(ByVal mReportLayoutID As String, ByVal bSingleCompanyID As Boolean, ByRef mStartRow As Integer, ByRef mStartCol As Integer, ByRef bColumnOriented As Boolean)
        ' Has the same shape as the company lookup but is selected by bSingleCompanyID, given as
        ' the second parameter. The True table has two layouts that the False table lacks, Daily
        ' PnL and Total, so with bSingleCompanyID False those IDs match no case and the outputs
        ' keep their incoming values.
        If bSingleCompanyID = False Then
            'Single Company / Multiple Date
            Select Case CInt(mReportLayoutID)
                ' Apart from this first layout, this False table matches GetFieldStartPosition's
                ' False table value for value, so a change to one affects how the two compare.
                Case ReportLayoutsEnum.SingleCompanySingleDateField_i_txn_d_txn_d 'Field
                    mStartRow = 1
                    mStartCol = 1
                    bColumnOriented = True

                Case ReportLayoutsEnum.SingleCompanySingleDateField_txn_d_i_txn_f_txn_f 'Alternate i_txn_f_i_txn_f
                    mStartRow = 1
                    mStartCol = 1
                    bColumnOriented = False

                Case ReportLayoutsEnum.SingleCompanySingleDateField_txn_f_txn_f_i_txn_d_i_txn_d 'Data
                    mStartRow = 2
                    mStartCol = 0
                    bColumnOriented = True

                Case ReportLayoutsEnum.SingleCompanySingleDateField_txn_d_txn_d_txn_f_txn_f_i 'Alternate
                    mStartRow = 1
                    mStartCol = 1
                    bColumnOriented = False

                Case ReportLayoutsEnum.SingleCompanyMultipleDateField_i_txn_f_txn_d_txn_d 'Field
                    mStartRow = 0
                    mStartCol = 1
                    bColumnOriented = False

                Case ReportLayoutsEnum.ComboCompanyMultipleDateField_txn_f_txn_f_i 'Data
                    mStartRow = 2
                    mStartCol = 0
                    bColumnOriented = True

                Case ReportLayoutsEnum.ComboCompanyMultipleDateField_txn_f_txn_d_txn_f_i 'Alternate
                    mStartRow = 0
                    mStartCol = 1
                    bColumnOriented = False

                Case ReportLayoutsEnum.ComboCompanySingleDateField_i_txn_f_txn_f_txn_d_txn_d 'Field
                    mStartRow = 0
                    mStartCol = 2
                    bColumnOriented = False

                Case ReportLayoutsEnum.ComboCompanySingleDateField_i_txn_d_txn_d_txn_f_txn_f 'Alternate
                    mStartRow = 1
                    mStartCol = 1
                    bColumnOriented = True

                Case ReportLayoutsEnum.ComboCompanySingleDateField_txn_f_txn_f_txn_f_txn_d_txn_d_i 'Data
                    mStartRow = 1
                    mStartCol = 1
                    bColumnOriented = True

                Case ReportLayoutsEnum.ComboCompanySingleDateField_txn_f_txn_f_txn_d_txn_d_txn_f_i 'Misc
                    mStartRow = 0
                    mStartCol = 2
                    bColumnOriented = False

                Case ReportLayoutsEnum.ComboCompanySingleDateField_txn_f_txn_f_txn_d_txn_d_txn_f_txn_d_i_txn_f 'Misc 2 / Icon at the End
                    mStartRow = 1
                    mStartCol = 0
                    bColumnOriented = True

                Case ReportLayoutsEnum.SingleCompanyMultipleDateField_i_txn_f_i_txn_f_txn_d_txn_d 'Journal Report
                    mStartRow = 1
                    mStartCol = 0
                    bColumnOriented = True
            End Select
        Else 'Group Info
            ' For the 13 layouts both contain, this table is identical to the True table in
            ' GetFieldStartPosition.
            Select Case CInt(mReportLayoutID)
                Case ReportLayoutsEnum.SingleCompanySingleDateField_i_txn_d_txn_d 'Field
                    mStartRow = 1
                    mStartCol = 0
                    bColumnOriented = True

                Case ReportLayoutsEnum.SingleCompanySingleDateField_txn_d_i_txn_f_txn_f 'Alternate i_txn_f_i_txn_f
                    mStartRow = 1
                    mStartCol = 0
                    bColumnOriented = False

                Case ReportLayoutsEnum.SingleCompanySingleDateField_txn_f_txn_f_i_txn_d_i_txn_d 'Data
                    mStartRow = 1
                    mStartCol = 0
                    bColumnOriented = True

                Case ReportLayoutsEnum.SingleCompanySingleDateField_txn_d_txn_d_txn_f_txn_f_i 'Alternate
                    mStartRow = 0
                    mStartCol = 1
                    bColumnOriented = False

                Case ReportLayoutsEnum.SingleCompanyMultipleDateField_i_txn_f_txn_d_txn_d 'Field
                    mStartRow = 0
                    mStartCol = 1
                    bColumnOriented = False

                Case ReportLayoutsEnum.ComboCompanyMultipleDateField_txn_f_txn_f_i 'Data
                    mStartRow = 1
                    mStartCol = 0
                    bColumnOriented = True

                Case ReportLayoutsEnum.ComboCompanyMultipleDateField_txn_f_txn_d_txn_f_i 'Alternate
                    mStartRow = 0
                    mStartCol = 1
                    bColumnOriented = False

                Case ReportLayoutsEnum.ComboCompanySingleDateField_i_txn_f_txn_f_txn_d_txn_d 'Field
                    mStartRow = 0
                    mStartCol = 1
                    bColumnOriented = False

                Case ReportLayoutsEnum.ComboCompanySingleDateField_i_txn_d_txn_d_txn_f_txn_f 'Alternate
                    mStartRow = 0
                    mStartCol = 1
                    bColumnOriented = True

                Case ReportLayoutsEnum.ComboCompanySingleDateField_txn_f_txn_f_txn_f_txn_d_txn_d_i 'Data
                    mStartRow = 1
                    mStartCol = 0
                    bColumnOriented = True

                Case ReportLayoutsEnum.ComboCompanySingleDateField_txn_f_txn_f_txn_d_txn_d_txn_f_i 'Misc
                    mStartRow = 0
                    mStartCol = 1
                    bColumnOriented = False

                Case ReportLayoutsEnum.ComboCompanySingleDateField_txn_f_txn_f_txn_d_txn_d_txn_f_txn_d_i_txn_f 'Misc 2 / Icon at the End
                    mStartRow = 0
                    mStartCol = 0
                    bColumnOriented = True

                Case ReportLayoutsEnum.SingleCompanyMultipleDateField_i_txn_f_i_txn_f_txn_d_txn_d 'Journal Report
                    mStartRow = 1
                    mStartCol = 0
                    bColumnOriented = True

                ' This layout and the Total layout below appear only in this table;
                ' GetFieldStartPosition and GetCompanyStartPosition have no case for them and
                ' leave their outputs unchanged.
                Case ReportLayoutsEnum.SingleCompanyMultipleDateField_i_txn_d_txn_d_txn_f_i_txn_f_txn_d_txn_d 'Daily PnL Icon at the End
                    mStartRow = 0
                    mStartCol = 1
                    bColumnOriented = False

                Case ReportLayoutsEnum.ComboCompanySingleDateField_txn_f_txn_d_txn_f_txn_d_txn_f_txn_d_txn_f_txn_d_txn_f_txn_d_txn_f_i 'Total
                    mStartRow = 2
                    mStartCol = 0
                    bColumnOriented = True
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Looks up the field block's start offsets and orientation with the same contract as
    ''' GetDateStartPosition: CInt converts the string ID, bSingleCompanyID chooses the table, and
    ''' the outputs stay untouched when no case matches. Its values equal GetDateStartPosition's
    ''' everywhere except the first layout in the False table, and its True table lacks the Daily
    ''' PnL and Total layouts.
    ''' </summary>
    Public Sub GetFieldStartPosition(ByVal mReportLayoutID As String, ByVal bSingleCompanyID As Boolean, ByRef mStartRow As Integer, ByRef mStartCol As Integer, ByRef bColumnOriented As Boolean)
        If bSingleCompanyID = False Then
            'Single Company / Multiple Date
            Select Case CInt(mReportLayoutID)
                ' This is the only False-table entry that differs from GetDateStartPosition, which
                ' returns row 1, column 1, column-oriented for the same layout.
                Case ReportLayoutsEnum.SingleCompanySingleDateField_i_txn_d_txn_d 'Field
                    mStartRow = 0
                    mStartCol = 2
                    bColumnOriented = False

                Case ReportLayoutsEnum.SingleCompanySingleDateField_txn_d_i_txn_f_txn_f 'Alternate i_txn_f_i_txn_f
                    mStartRow = 1
                    mStartCol = 1
                    bColumnOriented = False

                Case ReportLayoutsEnum.SingleCompanySingleDateField_txn_f_txn_f_i_txn_d_i_txn_d 'Data
                    mStartRow = 2
                    mStartCol = 0
                    bColumnOriented = True

                Case ReportLayoutsEnum.SingleCompanySingleDateField_txn_d_txn_d_txn_f_txn_f_i 'Alternate
                    mStartRow = 1
                    mStartCol = 1
                    bColumnOriented = False

                Case ReportLayoutsEnum.SingleCompanyMultipleDateField_i_txn_f_txn_d_txn_d 'Field
                    mStartRow = 0
                    mStartCol = 1
                    bColumnOriented = False

                Case ReportLayoutsEnum.ComboCompanyMultipleDateField_txn_f_txn_f_i 'Data
                    mStartRow = 2
                    mStartCol = 0
                    bColumnOriented = True

                Case ReportLayoutsEnum.ComboCompanyMultipleDateField_txn_f_txn_d_txn_f_i 'Alternate
                    mStartRow = 0
                    mStartCol = 1
                    bColumnOriented = False

                Case ReportLayoutsEnum.ComboCompanySingleDateField_i_txn_f_txn_f_txn_d_txn_d 'Field
                    mStartRow = 0
                    mStartCol = 2
                    bColumnOriented = False

                Case ReportLayoutsEnum.ComboCompanySingleDateField_i_txn_d_txn_d_txn_f_txn_f 'Alternate
                    mStartRow = 1
                    mStartCol = 1
                    bColumnOriented = True

                Case ReportLayoutsEnum.ComboCompanySingleDateField_txn_f_txn_f_txn_f_txn_d_txn_d_i 'Data
                    mStartRow = 1
                    mStartCol = 1
                    bColumnOriented = True

                Case ReportLayoutsEnum.ComboCompanySingleDateField_txn_f_txn_f_txn_d_txn_d_txn_f_i 'Misc
                    mStartRow = 0
                    mStartCol = 2
                    bColumnOriented = False

                Case ReportLayoutsEnum.ComboCompanySingleDateField_txn_f_txn_f_txn_d_txn_d_txn_f_txn_d_i_txn_f 'Misc 2 / Icon at the End
                    mStartRow = 1
                    mStartCol = 0
                    bColumnOriented = True

                Case ReportLayoutsEnum.SingleCompanyMultipleDateField_i_txn_f_i_txn_f_txn_d_txn_d 'Journal Report
                    mStartRow = 1
                    mStartCol = 0
                    bColumnOriented = True
            End Select
        Else 'Group Info
            ' Group-info table, shared value for value with GetDateStartPosition's True table for
            ' every layout listed here.
            Select Case CInt(mReportLayoutID)
                Case ReportLayoutsEnum.SingleCompanySingleDateField_i_txn_d_txn_d 'Field
                    mStartRow = 1
                    mStartCol = 0
                    bColumnOriented = True

                Case ReportLayoutsEnum.SingleCompanySingleDateField_txn_d_i_txn_f_txn_f 'Alternate i_txn_f_i_txn_f
                    mStartRow = 1
                    mStartCol = 0
                    bColumnOriented = False

                Case ReportLayoutsEnum.SingleCompanySingleDateField_txn_f_txn_f_i_txn_d_i_txn_d 'Data
                    mStartRow = 1
                    mStartCol = 0
                    bColumnOriented = True

                Case ReportLayoutsEnum.SingleCompanySingleDateField_txn_d_txn_d_txn_f_txn_f_i 'Alternate
                    mStartRow = 0
                    mStartCol = 1
                    bColumnOriented = False

                Case ReportLayoutsEnum.SingleCompanyMultipleDateField_i_txn_f_txn_d_txn_d 'Field
                    mStartRow = 0
                    mStartCol = 1
                    bColumnOriented = False

                Case ReportLayoutsEnum.ComboCompanyMultipleDateField_txn_f_txn_f_i 'Data
                    mStartRow = 1
                    mStartCol = 0
                    bColumnOriented = True

                Case ReportLayoutsEnum.ComboCompanyMultipleDateField_txn_f_txn_d_txn_f_i 'Alternate
                    mStartRow = 0
                    mStartCol = 1
                    bColumnOriented = False

                Case ReportLayoutsEnum.ComboCompanySingleDateField_i_txn_f_txn_f_txn_d_txn_d 'Field
                    mStartRow = 0
                    mStartCol = 1
                    bColumnOriented = False

                Case ReportLayoutsEnum.ComboCompanySingleDateField_i_txn_d_txn_d_txn_f_txn_f 'Alternate
                    mStartRow = 0
                    mStartCol = 1
                    bColumnOriented = True

                Case ReportLayoutsEnum.ComboCompanySingleDateField_txn_f_txn_f_txn_f_txn_d_txn_d_i 'Data
                    mStartRow = 1
                    mStartCol = 0
                    bColumnOriented = True

                Case ReportLayoutsEnum.ComboCompanySingleDateField_txn_f_txn_f_txn_d_txn_d_txn_f_i 'Misc
                    mStartRow = 0
                    mStartCol = 1
                    bColumnOriented = False

                Case ReportLayoutsEnum.ComboCompanySingleDateField_txn_f_txn_f_txn_d_txn_d_txn_f_txn_d_i_txn_f 'Misc 2 / Icon at the End
                    mStartRow = 0
                    mStartCol = 0
                    bColumnOriented = True

                ' The Journal Report layout returns row 1, column 0, column-oriented in both
                ' tables here and in both tables of GetDateStartPosition, unlike
                ' GetCompanyStartPosition, whose first table starts it at column 1.
                Case ReportLayoutsEnum.SingleCompanyMultipleDateField_i_txn_f_i_txn_f_txn_d_txn_d 'Journal Report
                    mStartRow = 1
                    mStartCol = 0
                    bColumnOriented = True
            End Select
        End If
    End Sub
End Class
