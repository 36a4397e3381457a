' Writes the contents of a DataGridView, read through its DataTable source, into a named range of
' the active Excel workbook, then can merge repeated top headings and run workbook macros. Column
' captions split on cMergeFieldSeparator become one or more heading rows, and every heading and
' data value is built into one two-dimensional array that is assigned to the range in a single
' call. mReportLayout, together with mCOID and bCO_ID, decides which table column, if any, is left
' out of the sheet, how many heading rows are drawn and what identifier text goes into the
' separate mCOID cell. Shared members such as objExcel, bNewSheet, mComment, mFormatID and
' mMergerHeaderMode steer the output. The active cell is reselected at several points because
' later offsets are measured from it.
Imports System.Data.OleDb
Imports System.Windows.Forms
Partial Public Class ExcelUtilityClass
#Region "Excel functions"

    ''' <summary>
    ''' Steps run in a fixed order: place the sheet and start cell, size and name the range, fill
    ''' the array, write it, format and merge headings, write the identifier cell, then run macros.
    ''' The range is sized from the active cell, so the cell active at call time becomes the
    ''' report's top-left corner unless an existing mRangeName is selected first.
    ''' </summary>
    Public Sub ExportToExcel(ByVal DataGridView1 As DataGridView, Optional ByVal mRangeName As String = "", Optional ByVal mCOID As String = "", Optional ByVal mMacroName As String = "", Optional ByVal mReportLayout As Integer = 0, Optional ByVal bCO_ID As Boolean = True)
        ' Special Function for M09-C-100 & M09-A-100 Layout- mCOID is line code or agents ID for M09-C-100 and M09-A-100.
        Dim iRows As Integer = DataGridView1.Rows.Count
        ' DataSource is cast to a DataTable, so the grid must be bound to one. Captions, types and
        ' values come from this table, while the row count comes from the grid.
        Dim dt As DataTable = DataGridView1.DataSource
        Dim iColumns As Integer = dt.Columns.Count
        Dim i As Integer = 0
        Dim sCellPosition As String
        Dim sTemp As String
        Dim aSheetData(,) As Object, k As Integer, j As Integer
        Dim iLastCol As Integer, iSheetCol As Integer, iStartCol As Integer
        Dim vTemp As Object
        Dim iStartRowIndex As Integer, objDataReportActiveCell As Object
        Dim iStartColIndex As Integer, iNoOfColumn As Integer
        Dim aSpiltTemp As Array, iHeadingRows As Integer, iRunEndCol As Integer, iMovediff As Integer
        Dim aSplitMacro As Array, iSpacePos As Integer, ay As Integer, aTempParaList As Array, z As Integer

        objExcel.ScreenUpdating = True

        If bNewSheet = True Then
            ' A new sheet is appended after the last one and activated, so the report starts on
            ' it. When mCOID is used with bCO_ID, that cell is selected on the new sheet before
            ' SetCellPosition runs.
            vTemp = objExcel.ActiveWorkbook.Sheets.Add
            vTemp.Move(After:=objExcel.Sheets(objExcel.Sheets.Count))
            vTemp.Activate()
            If bCO_ID = True And mCOID.Length > 0 Then
                vTemp.Range(mCOID).select()
                SetCellPosition("")
            End If
        End If
        ' j is the one-based position of a table column that goes to the mCOID cell instead of the
        ' sheet, and j - 1 is compared with each zero-based column index below. For layout 10 with
        ' bCO_ID set, j = 2 leaves out column 1. Without mCOID, or for other layouts, j stays 0,
        ' so j - 1 = -1 matches no column.
        j = 0
        If mCOID.Length > 0 Then
            If bCO_ID = True Then
                Select Case mReportLayout
                    Case 0, 1, 4, 7, 9, 13, 14
                        j = 1
                    Case 10, 12
                        j = 2
                End Select
            Else
                Select Case mReportLayout
                    Case 2, 5, 11, 12
                        j = 1
                    Case 0, 8, 9
                        j = 2
                End Select
            End If
        End If
        ' With no name given, AssignRangeName supplies one and the report starts at the current
        ' active cell. A given name must already exist. If CheckRangeExist fails, the sub returns
        ' before anything is written.
        If mRangeName = "" Then
            mRangeName = AssignRangeName()
        Else
            If Not CheckRangeExist(mRangeName) Then
                objExcel.ScreenUpdating = True
                Exit Sub
            Else
                ' Selecting the existing range makes its first cell the report's start. Its old
                ' values are cleared before the name is moved to the new, possibly different,
                ' size.
                objExcel.Range(mRangeName).Select()
                objExcel.Range(mRangeName).Value = ""
                objExcel.selection.AutoFormat(Format:=0, Number:=True, Font:=True, Alignment:=True, Border:=True, Pattern:=True, Width:=True)
            End If
        End If
        ' The start cell is kept so it can be reselected after later selections. Its row and
        ' column fix where the range begins.
        objDataReportActiveCell = objExcel.ActiveCell
        iStartRowIndex = objExcel.ActiveCell.row
        iStartColIndex = objExcel.ActiveCell.column
        ' Any earlier comment on the start cell is removed first, so only mComment remains.
        If mComment.Length > 0 Then
            Call objExcel.ActiveCell.ClearComments()
            Call objExcel.ActiveCell.AddComment(Text:=mComment)
        End If
        ' The heading depth is the most parts any kept caption splits into, so a caption with
        ' three parts gives 3 rows. It stays 1 when no caption contains the separator.
        iHeadingRows = 1
        For z = 0 To iColumns - 1
            If z <> j - 1 Then
                aSpiltTemp = Split(dt.Columns(z).Caption.ToString, cMergeFieldSeparator)
                If aSpiltTemp.Length > iHeadingRows Then
                    iHeadingRows = aSpiltTemp.Length
                End If
            End If
        Next
        ' These layouts write only one caption part into the sheet and send another part to the
        ' mCOID cell, so one heading row is dropped. Two-part captions then give iHeadingRows = 1.
        If mCOID.Length > 0 Then
            If bCO_ID = True Then
                Select Case mReportLayout
                    Case 2, 3, 5, 6
                        iHeadingRows -= 1
                End Select
            Else
                Select Case mReportLayout
                    Case 1, 3, 4, 6
                        iHeadingRows -= 1
                End Select
            End If
        End If
        ' The heading rows are selected as whole sheet rows, for example "5:6" when the report
        ' starts on row 5 with two heading rows. They are then reset to unmerged, vertically
        ' centred, unwrapped text.
        objExcel.ActiveSheet.Rows(iStartRowIndex & ":" & iStartRowIndex + iHeadingRows - 1).select()
        With objExcel.Selection
            .VerticalAlignment = XlVAlign.xlVAlignCenter
            .WrapText = False
            .Orientation = 0
            .AddIndent = False
            .ShrinkToFit = False
            .ReadingOrder = XlReadingOrder.xlContext
            .MergeCells = False
        End With
        objDataReportActiveCell.select()
        sCellPosition = GetCellPosition(objExcel.ActiveCell) & ":"
        ' The last column is the start column plus the table's column count, minus one when a
        ' column is skipped. With 6 columns starting at column 3 and j > 0, iLastCol = 7 and
        ' iNoOfColumn = 6. If that would pass cMaxExcelColumnLimit, the range stops at the limit
        ' and iNoOfColumn shrinks, so the loops below read only the columns that fit.
        If (iColumns - 1 + iStartColIndex) - IIf(j > 0, 1, 0) > cMaxExcelColumnLimit Then
            iLastCol = cMaxExcelColumnLimit
        Else
            iLastCol = iColumns + (iStartColIndex - 1) - IIf(j > 0, 1, 0)
        End If
        ' iNoOfColumn counts table columns read, including a skipped one, not columns written.
        iNoOfColumn = iLastCol - (iStartColIndex - 1) + IIf(j > 0, 1, 0)
        ' Getting the Last column and Row and Selecting the Last Cell and addding the Name of Excel range.
        objExcel.Cells(iRows + iHeadingRows + iStartRowIndex - 1, iLastCol).select()
        sCellPosition = sCellPosition & GetCellPosition(objExcel.ActiveCell)

        ' Gating error if record reach max limit(Now only for 255 max column) then loop will be continue till max column of excel
        objExcel.Range(sCellPosition).Name = mRangeName

        ' Array bounds are inclusive. Rows 0 to iHeadingRows - 1 hold headings, and grid row k
        ' sits at k + iHeadingRows.
        ReDim aSheetData(iRows + iHeadingRows - 1, iNoOfColumn - 1)
        ' iSheetCol advances only for kept columns, so the array has no gap where the skipped
        ' column would be.
        iSheetCol = 0
        If mCOID.Length > 0 Then
            If bCO_ID = True Then
                Select Case mReportLayout
                    Case 2, 3
                        ' Layouts 2 and 3 fall back to the grid's header text, not the table
                        ' caption, when a caption has fewer than two parts.
                        For iStartCol = 0 To iNoOfColumn - 1
                            If iStartCol <> j - 1 Then
                                aSpiltTemp = Split(dt.Columns(iStartCol).Caption.ToString, cMergeFieldSeparator)
                                If aSpiltTemp.Length >= 2 Then
                                    ' Printing 2nd Caption name as field Name in files.
                                    iMovediff = 1
                                    aSheetData(0, iSheetCol) = aSpiltTemp(iMovediff).ToString
                                Else
                                    aSheetData(0, iSheetCol) = DataGridView1.Columns(iStartCol).HeaderCell.Value.ToString
                                End If
                                iSheetCol += 1
                            End If
                        Next
                    Case 5, 6
                        ' Printing 1st Caption name as field Name in files.
                        For iStartCol = 0 To iNoOfColumn - 1
                            If iStartCol <> j - 1 Then
                                aSpiltTemp = Split(dt.Columns(iStartCol).Caption.ToString, cMergeFieldSeparator)
                                If aSpiltTemp.Length >= 1 Then
                                    iMovediff = 0
                                    aSheetData(0, iSheetCol) = aSpiltTemp(iMovediff).ToString
                                Else
                                    aSheetData(0, iSheetCol) = dt.Columns(iStartCol).Caption.ToString
                                End If
                                iSheetCol += 1
                            End If
                        Next
                    Case Else
                        For iStartCol = 0 To iNoOfColumn - 1
                            If iStartCol <> j - 1 Then
                                aSpiltTemp = Split(dt.Columns(iStartCol).Caption.ToString, cMergeFieldSeparator)
                                For iMovediff = 0 To aSpiltTemp.Length - 1
                                    ' Caption parts are aligned to the bottom heading row. With
                                    ' iHeadingRows = 3, a caption with two parts fills rows 1 and
                                    ' 2 and leaves row 0 empty. No caption can have more parts
                                    ' than iHeadingRows, because that value is their maximum.
                                    aSheetData(iMovediff - aSpiltTemp.Length + iHeadingRows, iSheetCol) = aSpiltTemp(iMovediff).ToString
                                Next
                                iSheetCol += 1
                            End If
                        Next
                End Select
            Else
                ' If CO_ID is at Begining then header space used by COID has to ignore.
                Select Case mReportLayout
                    Case 4, 6
                        ' Printing 2nd Caption name as field Name in files.
                        For iStartCol = 0 To iNoOfColumn - 1
                            If iStartCol <> j - 1 Then
                                aSpiltTemp = Split(dt.Columns(iStartCol).Caption.ToString, cMergeFieldSeparator)
                                If aSpiltTemp.Length >= 2 Then
                                    iMovediff = 1
                                    aSheetData(0, iSheetCol) = aSpiltTemp(iMovediff).ToString
                                Else
                                    aSheetData(0, iSheetCol) = dt.Columns(iStartCol).Caption.ToString
                                End If
                                iSheetCol += 1
                            End If
                        Next
                    Case 1, 3
                        ' Printing 1st Caption name as field Name in files.
                        For iStartCol = 0 To iNoOfColumn - 1
                            If iStartCol <> j - 1 Then
                                aSpiltTemp = Split(dt.Columns(iStartCol).Caption.ToString, cMergeFieldSeparator)
                                If aSpiltTemp.Length >= 1 Then
                                    iMovediff = 0
                                    aSheetData(0, iSheetCol) = aSpiltTemp(iMovediff).ToString
                                Else
                                    aSheetData(0, iSheetCol) = dt.Columns(iStartCol).Caption.ToString
                                End If
                                iSheetCol += 1
                            End If
                        Next
                    Case Else
                        For iStartCol = 0 To iNoOfColumn - 1
                            If iStartCol <> j - 1 Then
                                aSpiltTemp = Split(dt.Columns(iStartCol).Caption.ToString, cMergeFieldSeparator)
                                For iMovediff = 0 To aSpiltTemp.Length - 1
                                    aSheetData(iMovediff - aSpiltTemp.Length + iHeadingRows, iSheetCol) = aSpiltTemp(iMovediff).ToString
                                Next
                                iSheetCol += 1
                            End If
                        Next
                End Select
            End If
        Else
            For iStartCol = 0 To iNoOfColumn - 1
                If iStartCol <> j - 1 Then
                    aSpiltTemp = Split(dt.Columns(iStartCol).Caption.ToString, cMergeFieldSeparator)
                    For iMovediff = 0 To aSpiltTemp.Length - 1
                        aSheetData(iMovediff - aSpiltTemp.Length + iHeadingRows, iSheetCol) = aSpiltTemp(iMovediff).ToString
                    Next
                    iSheetCol += 1
                End If
            Next
        End If

        ' Data values use the same column skip as the headings, so each value stays under its
        ' caption.
        For k = 0 To iRows - 1
            iSheetCol = 0
            For iStartCol = 0 To iNoOfColumn - 1
                If iStartCol <> j - 1 Then
                    ' The branch depends on the column's declared type, not the value. Typed
                    ' columns are formatted from their value, while text columns are inspected to
                    ' decide how Excel should read them.
                    If Not dt.Columns(iStartCol).DataType Is GetType(System.String) Then
                        If IsDBNull(dt.Rows(k).Item(iStartCol)) Then
                        Else
                            ' Val reads the number itself, not its text, so the culture's decimal
                            ' separator does not cut it. The format adds group separators, allows
                            ' up to five decimals and shows zero as "0". Dates and booleans go in
                            ' as they are. A DBNull value leaves the array element empty, so the
                            ' cell stays blank.
                            aSheetData(k + iHeadingRows, iSheetCol) = If(TypeOf dt.Rows(k).Item(iStartCol) Is Date Or TypeOf dt.Rows(k).Item(iStartCol) Is Boolean, dt.Rows(k).Item(iStartCol), Format(Val(dt.Rows(k).Item(iStartCol)), "###,###,###,###.#####;;0"))
                        End If
                    Else
                        If IsDBNull(dt.Rows(k).Item(iStartCol)) Then
                        ElseIf IsDate(dt.Rows(k).Item(iStartCol)) And Mid(dt.Rows(k).Item(iStartCol) & "", 5, 1) = "/" Then
                            aSheetData(k + iHeadingRows, iSheetCol) = dt.Rows(k).Item(iStartCol)
                        ElseIf IsNumeric(dt.Rows(k).Item(iStartCol)) Then
                            aSheetData(k + iHeadingRows, iSheetCol) = Format(CDbl(dt.Rows(k).Item(iStartCol)), "###,###,###,###.#####;;0")

                        Else
                            ' Other date-like text gets a leading apostrophe, which makes Excel
                            ' keep it as text instead of converting it. Anything else is written
                            ' as its string form.
                            If IsDate(dt.Rows(k).Item(iStartCol) & "") Then
                                aSheetData(k + iHeadingRows, iSheetCol) = "'" & dt.Rows(k).Item(iStartCol)
                            Else
                                aSheetData(k + iHeadingRows, iSheetCol) = dt.Rows(k).Item(iStartCol) & ""
                            End If
                        End If
                    End If
                    iSheetCol += 1
                End If
            Next
        Next
        ' The whole array is written in one assignment rather than cell by cell. The range was
        ' sized and named above to match the heading rows plus the data rows.
        objExcel.Range(mRangeName).Value = aSheetData
        objExcel.Range(mRangeName).Select()
        ' Columns are autofitted before the autoformat chosen by mFormatID is applied to the whole
        ' range.
        objExcel.Selection.Columns.Autofit()
        objExcel.Selection.AutoFormat(Format:=mFormatID, Number:=True, Font:=True, Alignment:=True, Border:=True, Pattern:=True, Width:=True)
        sTemp = ""
        ' i is the row offset of the heading row to merge. At 0 it is the top heading row,
        ' measured from the active cell, which selecting the range has made its first cell.
        i = 0
        ' Merging happens only when mMergerHeaderMode is set and there is more than one heading
        ' row.
        If mMergerHeaderMode = True Then
            If iHeadingRows > 1 Then
                sTemp = ""
                ' The named range leaves out the skipped column, so it is one column narrower
                ' than iNoOfColumn counts.
                Dim iLastMergeCol As Integer = iNoOfColumn - 1 - IIf(j > 0, 1, 0)
                iRunEndCol = iLastMergeCol

                ' Walks the top heading row from right to left. A cell equal to the one on its
                ' right is blanked. When the text changes, the run just passed is merged, and its
                ' value is first moved from the run's rightmost cell to its first cell, because a
                ' merged cell shows only its top-left value.
                For iLastCol = iLastMergeCol To 0 Step -1
                    ' With top cells A, A, B, B, B and iLastMergeCol = 4, column 4 starts run B,
                    ' and columns 3 and 2 are blanked. At column 1 the text changes, so B is
                    ' written to column 2, column 4 is blanked and columns 2 to 4 are merged.
                    ' Column 0 is then blanked, and the A run is left for the step after the loop.
                    If Trim(objExcel.ActiveCell.Offset(i, iLastCol).Value) <> sTemp Then
                        ' At the rightmost column no earlier run exists yet, so only sTemp and
                        ' iRunEndCol are set.
                        If iLastCol < iLastMergeCol Then
                            objExcel.ActiveCell.Offset(i, iRunEndCol).Value = ""
                            objExcel.ActiveCell.Offset(i, iLastCol + 1).Value = sTemp
                            objExcel.Range(objExcel.ActiveCell.Offset(i, iLastCol + 1), objExcel.ActiveCell.Offset(i, iRunEndCol)).Select()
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
                            ' The start cell is reselected because the Offset calls are measured
                            ' from the active cell, which the merge selection changed.
                            objDataReportActiveCell.select()
                        End If
                        ' Blank heading cells also form runs, so a stretch of empty cells is
                        ' merged the same way as a stretch of equal text.
                        sTemp = objExcel.ActiveCell.Offset(i, iLastCol).Value
                        iRunEndCol = iLastCol
                    Else
                        objExcel.ActiveCell.Offset(i, iLastCol).Value = ""
                    End If
                Next

                ' The leftmost run is only merged after the loop. Its text is moved to column 0
                ' and the old cell is blanked, so the value sits in the first cell of the merged
                ' area. If the run starts and ends at column 0, nothing needs merging. When one
                ' heading spans every column, that run is the whole row.
                If iRunEndCol < iLastMergeCol Or sTemp <> "" Then
                    ' In the A, A, B, B, B example iRunEndCol ends at 1, so A is moved to column
                    ' 0, column 1 is blanked and columns 0 and 1 are merged.
                    If iRunEndCol <> 0 Then
                        objExcel.ActiveCell.Offset(i, 0).value = sTemp
                        objExcel.ActiveCell.Offset(i, iRunEndCol).value = ""
                        objExcel.Range(objExcel.ActiveCell.Offset(i, 0), objExcel.ActiveCell.Offset(i, iRunEndCol)).Select()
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
        ' The identifier cell gets text the sheet left out. Layouts with j > 0 take the skipped
        ' column from the first grid row, and caption layouts take the caption part not used as a
        ' heading. Some layouts take the third grid column's header. The apostrophe makes Excel
        ' store the text as is, and nothing is written when the grid has no rows.
        If mCOID.Length > 0 Then
            objExcel.Range(mCOID).Select()
            If bCO_ID = True Then
                If DataGridView1.Rows.Count > 0 Then
                    Select Case mReportLayout
                        Case 0, 1, 4, 7, 9
                            objExcel.ActiveCell.value = "'" & DataGridView1.Rows(0).Cells(0).Value & ""
                        ' Layouts 2 and 3 headed the sheet with part 1 of each caption, so part 0
                        ' of the second grid column's header goes here. Layouts 5 and 6 do the
                        ' opposite.
                        Case 2, 3
                            aSpiltTemp = Split(DataGridView1.Columns(1).HeaderCell.Value.ToString, cMergeFieldSeparator)
                            objExcel.ActiveCell.value = "'" & aSpiltTemp(0) & ""
                        Case 5, 6
                            aSpiltTemp = Split(DataGridView1.Columns(1).HeaderCell.Value.ToString, cMergeFieldSeparator)
                            objExcel.ActiveCell.value = "'" & aSpiltTemp(1) & ""
                        Case 8, 11
                            objExcel.ActiveCell.value = "'" & DataGridView1.Columns(2).HeaderCell.Value.ToString & ""
                        Case 10, 12
                            objExcel.ActiveCell.value = "'" & DataGridView1.Rows(0).Cells(1).Value & ""
                        Case 13, 14
                            objExcel.ActiveCell.value = "'" & DataGridView1.Rows(0).Cells(0).Value & ""
                    End Select
                End If
            Else
                If DataGridView1.Rows.Count > 0 Then
                    Select Case mReportLayout
                        Case 2, 5, 11, 12
                            objExcel.ActiveCell.value = "'" & DataGridView1.Rows(0).Cells(0).Value & ""
                        ' As in the other branch, layouts 4 and 6 show part 1 in the sheet and
                        ' take part 0 here, while layouts 1 and 3 show part 0 and take part 1.
                        Case 4, 6
                            aSpiltTemp = Split(DataGridView1.Columns(1).HeaderCell.Value.ToString, cMergeFieldSeparator)
                            objExcel.ActiveCell.value = "'" & aSpiltTemp(0) & ""
                        Case 1, 3
                            aSpiltTemp = Split(DataGridView1.Columns(1).HeaderCell.Value.ToString, cMergeFieldSeparator)
                            objExcel.ActiveCell.value = "'" & aSpiltTemp(1) & ""
                        Case 7, 10
                            objExcel.ActiveCell.value = "'" & DataGridView1.Columns(2).HeaderCell.Value.ToString & ""
                        Case 0, 8, 9
                            objExcel.ActiveCell.value = "'" & DataGridView1.Rows(0).Cells(1).Value & ""
                    End Select
                End If
            End If
        End If
        ' The range is reselected so macros run with the report as the selection.
        objExcel.Range(mRangeName).Select()
        ' Macro function calling
        Try
            ' Any exception from a macro lands in the empty Catch. That stops the remaining macros
            ' but still lets the sub finish and restore ScreenUpdating.
            If mMacroName.Length > 0 Then
                ' An entry such as Fmt("A",2) has "(" turned into a space and ")" removed, giving
                ' Fmt "A",2. The text up to the first space names the macro. The rest splits on
                ' commas into arguments with double quotes removed, here A and 2, all passed as
                ' strings. An entry like Name() trims down to Name and is run with no arguments.
                aSplitMacro = Split(mMacroName, cFieldDelimeter)
                For i = 0 To aSplitMacro.Length - 1
                    aSplitMacro(i) = Replace(aSplitMacro(i), "(", " ")
                    aSplitMacro(i) = Replace(aSplitMacro(i), ")", "")
                    iSpacePos = InStr(Trim(aSplitMacro(i).ToString), " ")
                    If iSpacePos > 0 Then
                        aTempParaList = Split(Mid(Trim(aSplitMacro(i).ToString), iSpacePos + 1), ",")
                        ay = aTempParaList.Length - 1
                        ' Only one to five arguments are handled. With more, no case matches and
                        ' that macro is not run.
                        Select Case ay
                            Case 0
                                objExcel.Run(Mid(Trim(aSplitMacro(i).ToString), 1, iSpacePos), Replace(aTempParaList(0), Chr(34), ""))
                            Case 1
                                objExcel.Run(Mid(Trim(aSplitMacro(i).ToString), 1, iSpacePos), Replace(aTempParaList(0), Chr(34), ""), Replace(aTempParaList(1), Chr(34), ""))
                            Case 2
                                objExcel.Run(Mid(Trim(aSplitMacro(i).ToString), 1, iSpacePos), Replace(aTempParaList(0), Chr(34), ""), Replace(aTempParaList(1), Chr(34), ""), Replace(aTempParaList(2), Chr(34), ""))
                            Case 3
                                objExcel.Run(Mid(Trim(aSplitMacro(i).ToString), 1, iSpacePos), Replace(aTempParaList(0), Chr(34), ""), Replace(aTempParaList(1), Chr(34), ""), Replace(aTempParaList(2), Chr(34), ""), Replace(aTempParaList(3), Chr(34), ""))
                            Case 4
                                objExcel.Run(Mid(Trim(aSplitMacro(i).ToString), 1, iSpacePos), Replace(aTempParaList(0), Chr(34), ""), Replace(aTempParaList(1), Chr(34), ""), Replace(aTempParaList(2), Chr(34), ""), Replace(aTempParaList(3), Chr(34), ""), Replace(aTempParaList(4), Chr(34), ""))
                        End Select
                    Else
                        objExcel.Run(aSplitMacro(i).ToString)
                    End If
                Next
            End If
        Catch ex As Exception
        End Try
        ' ScreenUpdating is set True at entry, on the early exit and again here at the end.
        objExcel.ScreenUpdating = True
    End Sub
#End Region
End Class
