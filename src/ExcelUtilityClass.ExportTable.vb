Partial Public Class ExcelUtilityClass


    ''Export the DataTable to Excell document
    Sub ExportToExcel(ByRef mMainTable As DataTable, Optional ByVal mRangeName As String = "", Optional ByVal mCOID As String = "", Optional ByVal mMacroName As String = "", Optional ByVal mReportLayout As Integer = 0, Optional ByVal bCO_ID As Boolean = True)

        ''Where

        'cRangeName: Range name in Excel template (Not required)
        'mMainTable: Data table that have to be insert into Excel document
        'mMergeHeader: Check header info have to merge -> True ( N/A )
        'mFormatID: If mMergerHeader is True. Please set this ID for Heading cell style.
        'mComment: If you wnat to add comment to mail Excel worksheet please set values to this variable
        'mReportLayout: Report layout ID
        '                   0: Allocation_All
        '                   1: Allocation_All (String Format)
        '                   2: Allocation_All (Split Column)
        '                   3: Allocation_All (Split Column, String Format)
        '                   4: Allocation_Category
        '                   5: Allocation_Category (String Format)
        '                   6: Allocation_Category (Dynamic Column)
        '                   7: Allocation_Category (Dynamic Columns, String Format)
        '                   8: Allocation_Cash_Flow
        '                   9: Allocation_Class
        '                   10: Allocation_Class (String Format)
        '                   11: Allocation_Class By mkt Category
        '                   12: Allocation_Class By mkt Category (String Format)
        'mCOID: CO_ID and Company Sector ID ( Just to show the value in the first column. This also have to pass together with mRangeName)
        'mMacroName : Macro string that have to active after paste the data into Excel Worksheet

        Dim nRows As Integer = mMainTable.Rows.Count()
        Dim mStartCell As Object
        Dim nColumns As Integer = mMainTable.Columns.Count()
        Dim tempArray As Array

        ' The new sheet is moved to the end and activated, so the export lands on it.
        If bNewSheet Then

            Dim mNewSheet = objExcel.ActiveWorkbook.Sheets.Add()
            mNewSheet.Move(After:=objExcel.Sheets(objExcel.Sheets.Count))
            mNewSheet.Activate()
            If bCO_ID And mCOID.Length > 0 Then
                mNewSheet.Range(mCOID).select()
                SetCellPosition("")
            End If
        End If

        ' nHeaderOffset picks one table column to leave out of the sheet: 1 skips column 0, 2
        ' skips column 1, and 0 skips none because no index equals -1. For the row-based label
        ' layouts below, the left-out column is the one whose first-row value is stamped into the
        ' mCOID cell.
        Dim nHeaderOffset As Integer = 0
        If mCOID.Length > 0 Then
            If bCO_ID Then
                Select Case mReportLayout
                    Case 0, 1, 4, 7, 9, 13, 14
                        nHeaderOffset = 1
                    Case 10, 12
                        nHeaderOffset = 2
                End Select
            Else
                Select Case mReportLayout
                    Case 2, 5, 11, 12
                        nHeaderOffset = 1
                    Case 0, 8, 9
                        nHeaderOffset = 2
                End Select
            End If
        End If

        If mRangeName = "" Then
            'Auto assing range name if the range name is blank
            mRangeName = AssignRangeName()
        Else
            ' When the range is missing, nothing is written and screen updating is turned back on
            ' before leaving.
            If Not CheckRangeExist(mRangeName) Then
                objExcel.ScreenUpdating = True
                Exit Sub
            End If

            'Select the defined range into the worksheet
            objExcel.Range(mRangeName).Select()

            ' Clears old values and strips old formatting (Format 0) before the range is redefined
            ' to its new size.
            objExcel.Range(mRangeName).Value = ""
            ''try the new entered data, remove the format setting of coa column
            objExcel.Selection.AutoFormat(Format:=0, Number:=True, Font:=True, Alignment:=True, Border:=True, Pattern:=True, Width:=True)
        End If

        ' Falls back to A1 when there is no active cell.
        If objExcel.ActiveCell Is Nothing Then
            objExcel.range("A1").select
        End If
        ' Kept so the start cell can be reselected after later selections move the active cell.
        mStartCell = objExcel.ActiveCell
        Dim mStartRowIndex As Integer
        Dim mStartColIndex As Integer

        mStartRowIndex = objExcel.ActiveCell.row
        mStartColIndex = objExcel.ActiveCell.column
        If mComment.Length > 0 Then
            ' AddComment fails on a cell that already has a comment, so the old one is removed
            ' first.
            objExcel.ActiveCell.ClearComments()
            objExcel.ActiveCell.AddComment(Text:=mComment)
        End If
        Dim nColMergeFields As Integer = 1
        Dim z As Integer
        ' nColMergeFields becomes the largest number of parts any column name splits into, and at
        ' least 1. It is the number of heading rows above the data, so a name with three separated
        ' parts needs three rows.
        For z = 0 To nColumns - 1
            If z <> nHeaderOffset - 1 Then
                tempArray = Split(mMainTable.Columns.Item(z).ColumnName.ToString, cMergeFieldSeparator)

                If tempArray.Length > nColMergeFields Then
                    nColMergeFields = tempArray.Length
                End If
            End If
        Next
        ' These layouts write only one part of each heading into row 0, so one heading row fewer
        ' is kept.
        If mCOID.Length > 0 Then
            If bCO_ID Then
                Select Case mReportLayout
                    Case 2, 3, 5, 6
                        nColMergeFields = nColMergeFields - 1
                End Select
            Else
                Select Case mReportLayout
                    Case 1, 3, 4, 6
                        nColMergeFields = nColMergeFields - 1
                End Select
            End If
        End If
        ' Resets alignment and unmerges the heading rows left by an earlier export, so new values
        ' can be written and merged again. The row string is like "5:7" for start row 5 and three
        ' heading rows.
        objExcel.ActiveSheet.Rows(mStartRowIndex & ":" & mStartRowIndex + nColMergeFields - 1).select
        With objExcel.Selection
            .VerticalAlignment = XlVAlign.xlVAlignCenter
            .WrapText = False
            .Orientation = 0
            .AddIndent = False
            .ShrinkToFit = False
            .ReadingOrder = XlReadingOrder.xlContext
            .MergeCells = False
        End With
        ' GetCellPosition reads the active cell, which the row selection above moved.
        mStartCell.SELECT()

        'Select the range start from current active cell
        Dim cellAddress As String = GetCellPosition(objExcel.ActiveCell()) & ":"
        Dim mNoOfColumns As Integer
        Dim mLastColIndex As Integer
        ' mLastColIndex is the absolute sheet column of the right edge, capped at
        ' cMaxExcelColumnLimit. mNoOfColumns is the number of table columns read, and it
        ' includes the skipped column. Example: start column 3, 5 table columns and one skipped
        ' column give a right edge of 5 + 2 - 1 = 6 and mNoOfColumns = 6 - 2 + 1 = 5.
        If (nColumns - 1) + mStartColIndex - IIf(nHeaderOffset > 0, 1, 0) > cMaxExcelColumnLimit Then
            mLastColIndex = cMaxExcelColumnLimit
        Else : mLastColIndex = nColumns + (mStartColIndex - 1) - IIf(nHeaderOffset > 0, 1, 0)
        End If
        mNoOfColumns = mLastColIndex - (mStartColIndex - 1) + IIf(nHeaderOffset > 0, 1, 0)

        If nRows > cMaxExcelRowLimit Then
            nRows = cMaxExcelRowLimit
        End If

        ' Bottom-right corner: start row + heading rows + data rows - 1. For example, row 5 with 2
        ' heading rows and 10 data rows gives row 16.
        objExcel.Cells(nRows + nColMergeFields + mStartRowIndex - 1, mLastColIndex).select

        cellAddress = cellAddress & GetCellPosition(objExcel.ActiveCell)

        ' Redefines the name to the exact block, so every later Range(mRangeName) covers the new
        ' size and not the template's.
        objExcel.range(cellAddress).Name = mRangeName

        'Generate data matrix
        Dim mMainData(nRows + nColMergeFields - 1, mNoOfColumns - 1) As Object

        Dim c As Integer
        Dim d As Integer
        Dim m As Integer
        m = 0
        If mCOID.Length > 0 Then
            If bCO_ID Then
                Select Case mReportLayout
                    ' Only the second heading part goes into the sheet; the first part of column 1
                    ' is stamped into the mCOID cell further down instead.
                    Case 2, 3
                        'Check merge fields value
                        'If found populate data table into excel based on merge fields sequence
                        For c = 0 To mNoOfColumns - 1
                            ' c walks table columns and m walks sheet columns; once the skipped
                            ' column is passed, m stays one behind c.
                            If Not c = nHeaderOffset - 1 Then
                                tempArray = Split(mMainTable.Columns.Item(c).ColumnName, cMergeFieldSeparator)
                                If tempArray.Length >= 2 Then
                                    d = 1
                                    mMainData(0, m) = tempArray(d).ToString
                                Else
                                    mMainData(0, m) = mMainTable.Columns.Item(c).ColumnName
                                End If
                                m = m + 1
                            End If
                        Next
                    ' Only the first heading part goes into the sheet; the second part of column 1
                    ' becomes the label.
                    Case 5, 6
                        'Check merge fields value
                        'If found populate data table into excel based on merge fields sequence
                        For c = 0 To mNoOfColumns - 1
                            If Not c = nHeaderOffset - 1 Then
                                tempArray = Split(mMainTable.Columns.Item(c).ColumnName, cMergeFieldSeparator)
                                If tempArray.Length >= 1 Then
                                    d = 0
                                    mMainData(0, m) = tempArray(d).ToString
                                Else
                                    mMainData(0, m) = mMainTable.Columns.Item(c).ColumnName
                                End If
                                m = m + 1
                            End If
                        Next
                    Case 4
                        For c = 0 To mNoOfColumns - 1
                            If Not c = nHeaderOffset - 1 Then
                                tempArray = Split(mMainTable.Columns.Item(c).ColumnName, cMergeFieldSeparator)
                                For d = 0 To tempArray.Length - 1
                                    ' Heading parts are aligned to the bottom heading row, next to
                                    ' the data. With nColMergeFields = 3, a name that splits into
                                    ' two parts fills rows 1 and 2 and leaves row 0 empty, while a
                                    ' three-part name fills rows 0 to 2.
                                    mMainData(d - (tempArray.Length) + nColMergeFields, m) = tempArray(d).ToString
                                Next
                                m = m + 1
                            End If
                        Next
                    Case Else
                        For c = 0 To mNoOfColumns - 1
                            If Not c = nHeaderOffset - 1 Then
                                tempArray = Split(mMainTable.Columns.Item(c).ColumnName, cMergeFieldSeparator)
                                For d = 0 To tempArray.Length - 1
                                    mMainData(d - (tempArray.Length) + nColMergeFields, m) = tempArray(d).ToString
                                Next
                                m = m + 1
                            End If
                        Next
                End Select
            Else
                Select Case mReportLayout
                    ' Same split as layouts 2 and 3 with bCO_ID: the second part goes into the
                    ' heading, and the first part of column 1 becomes the label.
                    Case 4, 6
                        'Check merge fields value
                        'If found populate data table into excel based on merge fields sequence
                        For c = 0 To mNoOfColumns - 1
                            If Not c = nHeaderOffset - 1 Then
                                tempArray = Split(mMainTable.Columns.Item(c).ColumnName, cMergeFieldSeparator)
                                If tempArray.Length >= 2 Then
                                    d = 1
                                    mMainData(0, m) = tempArray(d).ToString
                                Else
                                    mMainData(0, m) = mMainTable.Columns.Item(c).ColumnName
                                End If
                                m = m + 1
                            End If
                        Next
                    ' The first part goes into the heading, and the second part of column 1
                    ' becomes the label.
                    Case 1, 3
                        'Check merge fields value
                        'If found populate data table into excel based on merge fields sequence
                        For c = 0 To mNoOfColumns - 1
                            If Not c = nHeaderOffset - 1 Then
                                tempArray = Split(mMainTable.Columns.Item(c).ColumnName, cMergeFieldSeparator)
                                If tempArray.Length >= 1 Then
                                    d = 0
                                    mMainData(0, m) = tempArray(d).ToString
                                Else
                                    mMainData(0, m) = mMainTable.Columns.Item(c).ColumnName
                                End If
                                m = m + 1
                            End If
                        Next
                    Case Else
                        For c = 0 To mNoOfColumns - 1
                            If Not c = nHeaderOffset - 1 Then
                                tempArray = Split(mMainTable.Columns.Item(c).ColumnName, cMergeFieldSeparator)
                                For d = 0 To tempArray.Length - 1
                                    mMainData(d - (tempArray.Length) + nColMergeFields, m) = tempArray(d).ToString
                                Next
                                m = m + 1
                            End If
                        Next
                End Select
            End If
        Else
            For c = 0 To mNoOfColumns - 1
                If Not c = nHeaderOffset - 1 Then
                    tempArray = Split(mMainTable.Columns.Item(c).ColumnName, cMergeFieldSeparator)
                    For d = 0 To tempArray.Length - 1
                        mMainData(d - (tempArray.Length) + nColMergeFields, m) = tempArray(d).ToString
                    Next
                    m = m + 1
                End If
            Next
        End If


        'POPULATE THE VALUES IN THE DATA TABLE INTO 
        Dim r As Integer
        For r = 0 To nRows - 1
            m = 0
            For c = 0 To mNoOfColumns - 1
                If Not c = nHeaderOffset - 1 Then
                    'Check field data type not equal to the string field add the value directly into excel sheet
                    'is else the value will be format same as the string field then add the value into excel worksheet
                    If Not mMainTable.Columns(c).DataType Is GetType(System.String) Then
                        'Allow numeric value now
                        If IsDBNull(mMainTable.Rows(r)(c)) Then
                            '' do nothing
                        Else
                            ' Numbers are written as formatted text with thousands separators and
                            ' up to five decimals, and the third section shows zero as "0". For
                            ' example, 1234567.5 gives "1,234,567.5". Dates and booleans go in as
                            ' they are. DBNull leaves the cell empty.
                            mMainData((r) + nColMergeFields, m) = If(TypeOf mMainTable.Rows(r)(c) Is Date Or TypeOf mMainTable.Rows(r)(c) Is Boolean, mMainTable.Rows(r)(c), Format(Val(mMainTable.Rows(r)(c)), "###,###,###,###.#####;;0"))
                        End If
                    Else 'data field value is String
                        'CONVERT DBNULL TO EMPTY STRING
                        If IsDBNull(mMainTable.Rows(r)(c)) Then mMainTable.Rows(r)(c) = ""
                        ' Order matters here. Date text whose fifth character is a slash goes in
                        ' unchanged, and numeric text is formatted like numbers. Any other
                        ' date-like text gets a leading apostrophe so Excel keeps it as text.
                        If IsDate(mMainTable.Rows(r)(c).ToString & "") And Mid((mMainTable.Rows(r)(c).ToString & ""), 5, 1) = "/" Then
                            mMainData((r) + nColMergeFields, m) = mMainTable.Rows(r)(c)
                        ElseIf IsNumeric(mMainTable.Rows(r)(c)) Then
                            mMainData((r) + nColMergeFields, m) = Format(CDbl(mMainTable.Rows(r)(c)), "###,###,###,###.#####;;0")
                        ElseIf IsDate(mMainTable.Rows(r)(c).ToString & "") Then
                            mMainData((r) + nColMergeFields, m) = "'" & mMainTable.Rows(r)(c)
                        Else
                            mMainData((r) + nColMergeFields, m) = mMainTable.Rows(r)(c).ToString
                        End If
                    End If
                    m = m + 1
                End If
            Next
        Next
        ' One array assignment fills the whole block in a single call, instead of one call per
        ' cell.
        objExcel.Range(mRangeName).Value = mMainData
        objExcel.Range(mRangeName).Select()
        objExcel.Selection.Columns.Autofit
        objExcel.Selection.AutoFormat(Format:=mFormatID, Number:=True, Font:=True, Alignment:=True, Border:=True, Pattern:=True, Width:=True)

        Dim mTmpHeader = ""

        Dim row As Integer
        row = 0

        If mMergerHeaderMode = True Then
            'max is the row select range : 3 row ->nColMergeFields
            If nColMergeFields > 1 Then
                mTmpHeader = ""
                Dim mRunEnd As Integer
                ' The sheet block leaves out the skipped column, so it is one column narrower
                ' than mNoOfColumns counts.
                Dim mLastColumn As Integer = mNoOfColumns - 1 - IIf(nHeaderOffset > 0, 1, 0)
                mRunEnd = mLastColumn
                Dim column As Integer

                ' Scans heading row 0 from right to left. mRunEnd is the rightmost column of the
                ' run being collected. When a new value appears, the run to its right (column + 1
                ' to mRunEnd) is merged, and its repeated texts have already been blanked. Its
                ' text sits at mRunEnd, so it is moved to column + 1 first, because a merged cell
                ' shows only its top-left value. For A A B B B, columns 2-4 are merged inside the
                ' loop and columns 0-1 after it. Blank cells at the right end equal the empty
                ' starting mTmpHeader, so they join the run to their left.
                For column = mLastColumn To 0 Step -1
                    If Trim(objExcel.ActiveCell.Offset(row, column).Value) <> mTmpHeader Then
                        ''Call merge filed of columns
                        If column < mLastColumn Then
                            objExcel.ActiveCell.Offset(row, mRunEnd).value = ""
                            objExcel.ActiveCell.Offset(row, column + 1).value = mTmpHeader
                            objExcel.Range(objExcel.ActiveCell.Offset(row, column + 1), objExcel.ActiveCell.Offset(row, mRunEnd)).Select()
                            With objExcel.Selection
                                .HorizontalAlignment = -4108
                                .VerticalAlignment = XlVAlign.xlVAlignCenter
                                .WrapText = False
                                .Orientation = 0
                                .AddIndent = False
                                .IndentLevel = 0
                                .ShrinkToFit = False
                                .ReadingOrder = XlReadingOrder.xlContext
                                .MergeCells = True
                            End With
                            ' Offsets are relative to the active cell, and selecting the block
                            ' moved it, so the start cell must be reselected before the next
                            ' Offset.
                            mStartCell.select()

                        End If
                        mTmpHeader = objExcel.ActiveCell.Offset(row, column).Value
                        mRunEnd = column
                    Else
                        objExcel.ActiveCell.Offset(row, column).Value = ""
                    End If
                Next
                ' After the loop, the leftmost run spans columns 0 to mRunEnd, and mRunEnd = 0
                ' means a single cell that needs no merge. Its text sits at mRunEnd, so it is
                ' moved to column 0 first, because a merged cell shows only its top-left value.
                ' When one heading spans every column, that run is the whole row.
                If mRunEnd < mLastColumn Or mTmpHeader <> "" Then
                    If mRunEnd <> 0 Then
                        '' if row of postion is 0 then ignor 
                        objExcel.ActiveCell.Offset(row, 0).value = mTmpHeader
                        objExcel.ActiveCell.Offset(row, mRunEnd).value = ""
                        objExcel.Range(objExcel.ActiveCell.Offset(row, 0), objExcel.ActiveCell.Offset(row, mRunEnd)).Select()
                        With objExcel.Selection
                            .HorizontalAlignment = -4108
                            .VerticalAlignment = XlVAlign.xlVAlignCenter
                            .WrapText = False
                            .Orientation = 0
                            .AddIndent = False
                            .IndentLevel = 0
                            .ShrinkToFit = False
                            .ReadingOrder = XlReadingOrder.xlContext
                            .MergeCells = True
                        End With

                    End If
                End If
            End If
        End If
        If mCOID.Length > 0 Then
            ' Every label gets a leading apostrophe so Excel keeps it as text. Nothing is stamped
            ' when the table has no rows.
            objExcel.Range(mCOID).Select()

            If bCO_ID Then
                If mMainTable.Rows.Count > 0 Then
                    Select Case mReportLayout
                        Case 0, 1, 4, 7, 9
                            objExcel.ActiveCell.value = "'" & mMainTable.Rows(0)(0).ToString & ""
                        Case 2, 3
                            tempArray = Split(mMainTable.Columns(1).ColumnName, cMergeFieldSeparator)
                            objExcel.ActiveCell.value = "'" & tempArray(0) & ""
                        Case 5, 6
                            tempArray = Split(mMainTable.Columns(1).ColumnName, cMergeFieldSeparator)
                            objExcel.ActiveCell.value = "'" & tempArray(1) & ""
                        Case 8, 11
                            objExcel.ActiveCell.value = "'" & mMainTable.Columns(2).ColumnName & ""
                        Case 10, 12
                            objExcel.ActiveCell.value = "'" & mMainTable.Rows(0)(1).ToString & ""
                        Case 13, 14
                            objExcel.ActiveCell.value = "'" & mMainTable.Rows(0)(0).ToString & ""
                    End Select

                End If
            Else
                If mMainTable.Rows.Count > 0 Then
                    Select Case mReportLayout
                        Case 2, 5, 11, 12
                            objExcel.ActiveCell.value = "'" & mMainTable.Rows(0)(0).ToString & ""
                        Case 4, 6
                            tempArray = Split(mMainTable.Columns(1).ColumnName, cMergeFieldSeparator)
                            objExcel.ActiveCell.value = "'" & tempArray(0) & ""
                        Case 1, 3
                            tempArray = Split(mMainTable.Columns(1).ColumnName, cMergeFieldSeparator)
                            objExcel.ActiveCell.value = "'" & tempArray(1) & ""
                        Case 7, 10
                            objExcel.ActiveCell.value = "'" & mMainTable.Columns(2).ColumnName & ""
                        Case 0, 8, 9
                            objExcel.ActiveCell.value = "'" & mMainTable.Rows(0)(1).ToString & ""
                    End Select

                End If
            End If
        End If
        ' Reselects the data block so the macros run with it selected.
        objExcel.Range(mRangeName).Select()
        'select macro assign to the macro string
        Try
            If mMacroName.Length > 0 Then
                Dim mMacroArray As Array = Split(mMacroName, cFieldDelimeter)
                Dim n As Integer
                Dim mSpacePos As Integer
                Dim mParameterArray As Array

                ' An entry like Name(a,b) becomes "Name a,b". The name is the text before the
                ' first space, and the parameters are split on commas with double quotes removed.
                ' Every argument therefore reaches the macro as a string, and a comma inside a
                ' quoted argument splits it. An entry with more than five parameters runs nothing.
                For n = 0 To mMacroArray.Length - 1
                    mMacroArray(n) = Replace(mMacroArray(n), "(", " ")
                    mMacroArray(n) = Replace(mMacroArray(n), ")", "")
                    mSpacePos = InStr(Trim(mMacroArray(n).ToString), " ")
                    If mSpacePos > 0 Then
                        mParameterArray = Split(Mid(Trim(mMacroArray(n).ToString), mSpacePos + 1), ",")

                        Select Case mParameterArray.Length - 1
                            Case 0
                                objExcel.run(Mid(Trim(mMacroArray(n).ToString), 1, mSpacePos), Replace(mParameterArray(0), """", ""))
                            Case 1
                                objExcel.run(Mid(Trim(mMacroArray(n).ToString), 1, mSpacePos), Replace(mParameterArray(0), """", ""), Replace(mParameterArray(1), """", ""))
                            Case 2
                                objExcel.run(Mid(Trim(mMacroArray(n).ToString), 1, mSpacePos), Replace(mParameterArray(0), """", ""), Replace(mParameterArray(1), """", ""), Replace(mParameterArray(2), """", ""))
                            Case 3
                                objExcel.run(Mid(Trim(mMacroArray(n).ToString), 1, mSpacePos), Replace(mParameterArray(0), """", ""), Replace(mParameterArray(1), """", ""), Replace(mParameterArray(2), """", ""), Replace(mParameterArray(3), """", ""))
                            Case 4
                                objExcel.run(Mid(Trim(mMacroArray(n).ToString), 1, mSpacePos), Replace(mParameterArray(0), """", ""), Replace(mParameterArray(1), """", ""), Replace(mParameterArray(2), """", ""), Replace(mParameterArray(3), """", ""), Replace(mParameterArray(4), """", ""))
                        End Select
                    Else
                        objExcel.run(mMacroArray(n).ToString)
                    End If
                Next
            End If
        Catch
        End Try
        ' A failing macro skips the remaining ones without raising an error, and screen updating
        ' is still restored here.
        objExcel.ScreenUpdating = True
    End Sub

End Class
