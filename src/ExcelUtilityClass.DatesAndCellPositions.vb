' Reads report dates from the open Excel workbook and answers questions about the active cell.
' GetDate selects a named range and moves the active cell by an offset that GetDateStartPosition
' supplies. It then selects from that cell to the sheet's last used column or row and turns each
' cell's value into a yyyyMMdd string. All methods share the objExcel application object, so
' GetDate and SetCellPosition move the active cell that GetActiveCellPosition and
' CheckCellPosition later read. GetMaxColumnNumber picks a column limit from the application's
' major version.
Partial Public Class ExcelUtilityClass

    ''' <summary>
    ''' Returns Nothing when no workbook is open. Otherwise it returns de-duplicated dates, each
    ''' written as yyyyMMdd and followed by a comma, or an empty string when none are found.
    ''' </summary>
    Public Function GetDate(ByVal mRangeName As String, ByVal mReportLayoutID As String, Optional ByVal bSingleCompanyID As Boolean = False) As String
        Dim mDateEXPositionRow As Integer
        Dim mDateEXPositionColumn As Integer
        Dim bDateEXSameRow As Boolean = True
        Dim iDate, mActCol, mActRow As Integer
        Dim mXDate As String = ""
        Dim iLast As Integer
        Dim mTmparray
        Dim mLastCell
        Dim mrngRow
        Dim mRowCount As Integer
        Dim mxColCount, mxRowCount As Integer
        Dim mDate As String

        If objExcel.ActiveWorkbook Is Nothing Then
            Return Nothing
        End If

        objExcel.Range(mRangeName).Select()
        ' The offsets and the orientation flag come back ByRef. bDateEXSameRow stays True unless
        ' GetDateStartPosition changes it, and True reads dates down a column while False reads
        ' them across a row.
        Call GetDateStartPosition(mReportLayoutID, bSingleCompanyID, mDateEXPositionRow, mDateEXPositionColumn, bDateEXSameRow)
        objExcel.ActiveCell.Offset(mDateEXPositionRow, mDateEXPositionColumn).select()
        mActRow = objExcel.ActiveCell.Row
        mActCol = objExcel.ActiveCell.Column
        If bDateEXSameRow = False Then
            iLast = objExcel.Range(mRangeName).columns.Count
            ' SpecialCells(11) is the sheet's last used cell, so the scan can run past the named
            ' range up to the used area's edge.
            mLastCell = objExcel.ActiveSheet.Cells.SpecialCells(11)
            mxColCount = mLastCell.Column
            ' The selection is one row high, from the active cell rightward to the last used
            ' column.
            objExcel.range(objExcel.ActiveCell.address(True, True) & ":" & objExcel.ActiveCell.Offset(0, mxColCount - objExcel.ActiveCell.column).address(True, True)).select()
            mRowCount = objExcel.Selection.Row
            ' The selection starts at the active cell, so Selection.Row equals mActRow and mrngRow
            ' works out to 1, the first row of the value array.
            mrngRow = mActRow - mRowCount + 1
            objExcel.screenUpdating = True
            mTmparray = objExcel.selection.value
            ' When the selection is a single cell, Value is a scalar rather than an array, so it
            ' is handled separately.
            If Not IsArray(mTmparray) Then
                If IsDate(mTmparray) Then
                    If InStr(mXDate, Format(CDate(mTmparray), "yyyyMMdd") & ",", CompareMethod.Text) <= 0 Then
                        mXDate = mXDate & Format(CDate(mTmparray), "yyyyMMdd") & ","
                    End If
                Else
                    ' Non-date text is kept only if its first eight characters, with slashes
                    ' removed, pass CheckYYYYMMDD.
                    mTmparray = Mid(Replace(mTmparray, "/", ""), 1, 8)
                    If CheckYYYYMMDD(mTmparray) = True Then
                        mXDate = mXDate & mTmparray & ","
                    End If
                End If
            Else
                ' Blank cells are skipped while iDate is within iLast, the named range's width. A
                ' blank beyond that ends the scan. The first non-blank value that cannot be read
                ' as a date returns what has been collected so far.
                For iDate = 1 To UBound(mTmparray, 2)
                    mDate = Trim(mTmparray(mrngRow, iDate) & "")
                    If mDate <> "" Then
                        If (IsDate(mDate) And CheckTwoSlash(mDate)) = True Then
                            If InStr(mXDate, Format(CDate(mDate), "yyyyMMdd") & ",", CompareMethod.Text) <= 0 Then
                                mXDate = mXDate & Format(CDate(mDate), "yyyyMMdd") & ","
                            End If
                        Else
                            mDate = toDoDate(mDate)
                            mDate = ConvertYYYYMMDD(mDate)
                            mDate = Mid(Replace(mDate, "/", ""), 1, 8)
                            If CheckYYYYMMDD(mDate) = True Then
                                If InStr(mXDate, mDate & ",", CompareMethod.Text) <= 0 Then
                                    mXDate = mXDate & mDate & ","
                                End If
                            Else
                                Return mXDate
                            End If
                        End If
                    ElseIf iDate > iLast Then
                        Exit For
                    End If
                Next
            End If
        Else
            iLast = objExcel.Range(mRangeName).Rows.Count
            mLastCell = objExcel.ActiveSheet.Cells.SpecialCells(11)
            mxRowCount = mLastCell.Row
            ' The selection is one column wide, from the active cell down to the last used row.
            objExcel.range(objExcel.ActiveCell.address(True, True) & ":" & objExcel.ActiveCell.Offset(mxRowCount - objExcel.ActiveCell.row, 0).address(True, True)).select()
            mRowCount = objExcel.Selection.Row
            mrngRow = mActRow - mRowCount + 1
            objExcel.screenUpdating = True
            mTmparray = objExcel.selection.value
            If Not IsArray(mTmparray) Then
                If IsDate(mTmparray) Then
                    If InStr(mXDate, Format(CDate(mTmparray), "yyyyMMdd") & ",", CompareMethod.Text) <= 0 Then
                        mXDate = mXDate & Format(CDate(mTmparray), "yyyyMMdd") & ","
                    End If
                Else
                    mTmparray = Mid(Replace(mTmparray, "/", ""), 1, 8)
                    If CheckYYYYMMDD(mTmparray) = True Then
                        mXDate = mXDate & mTmparray & ","
                    End If
                End If
            Else
                For iDate = 1 To UBound(mTmparray, 1)
                    ' mrngRow is 1 here and indexes the array's only column.
                    mDate = Trim(mTmparray(iDate, mrngRow) & "")
                    If mDate <> "" Then
                        If IsDate(mDate) Then
                            If InStr(mXDate, Format(CDate(mDate), "yyyyMMdd") & ",", CompareMethod.Text) <= 0 Then
                                mXDate = mXDate & Format(CDate(mDate), "yyyyMMdd") & ","
                            End If
                        Else
                            mDate = Mid(Replace(mDate, "/", ""), 1, 8)
                            If CheckYYYYMMDD(mDate) = True Then
                                If InStr(mXDate, mDate & ",", CompareMethod.Text) <= 0 Then
                                    mXDate = mXDate & mDate & ","
                                End If
                            Else
                                Return mXDate
                            End If
                        End If
                    ElseIf iDate > iLast Then
                        Exit For
                    End If
                Next
            End If
        End If
        Return mXDate
    End Function

    ''' <summary>
    ''' Reports the active cell through the ByRef arguments, so it reflects wherever GetDate or
    ''' SetCellPosition last left it.
    ''' </summary>
    Public Sub GetActiveCellPosition(ByRef RowNumber As Integer, ByRef ColumnNumber As Integer)
        RowNumber = objExcel.ActiveCell.row()
        ColumnNumber = objExcel.ActiveCell.column()
    End Sub

    Public Function CheckCellPosition(ByVal mCellString As String, ByVal mRowCount As Integer, ByVal mColumnCount As Integer) As Boolean
        Dim mRow, mColumn As Integer
        ' A name that cannot be resolved also gives False, the same result as a cell inside the
        ' block.
        If GetCellPositionByName(mCellString, mRow, mColumn) = False Then Return False
        ' With the active cell at row 5, column 3, two rows and three columns cover rows 5–6 and
        ' columns 3–5. A cell inside that block gives False.
        If (mRow >= objExcel.ActiveCell.row) And (mRow <= objExcel.ActiveCell.row + mRowCount - 1) _
            And (mColumn >= objExcel.ActiveCell.column) And (mColumn <= objExcel.ActiveCell.column + mColumnCount - 1) Then
            Return False
        End If
        Return True
    End Function

    Public Sub SetCellPosition(ByVal mCellString As String)
        ' mCellString is not used. The active cell simply moves down one row.
        objExcel.ActiveCell.offset(1, 0).select()
    End Sub

    Public Function GetMaxColumnNumber() As Integer
        Dim mDotPosition As Integer
        Dim mmsOfficeVersion As String
        mmsOfficeVersion = objExcel.version
        ' Keeps only the major part of the version text, so "12.0" becomes "12".
        mDotPosition = InStr(mmsOfficeVersion, ".")
        If mDotPosition > 0 Then
            mmsOfficeVersion = Mid(mmsOfficeVersion, 1, mDotPosition - 1)
        End If
        ' The string is converted to a number for the comparison with 12. Below 12 returns
        ' cMaxExcelColumnLimit, and 12 or above returns 500.
        If mmsOfficeVersion < 12 Then
            Return cMaxExcelColumnLimit
        Else
            Return 500
        End If
    End Function

End Class
