Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports System.Environment
Imports System.Data.SqlClient

Partial Public Class ExcelUtilityClass

    ''' <summary>
    ''' Returns vbNullString when no workbook is open. Otherwise it returns the identifier list, the
    ''' "identifier name" list and the name list, joined by cCOID_Delimeter.
    ''' </summary>
    Public Function GetCompanyID(ByVal mRangeName As String, ByVal mReportLayoutID As String, Optional ByVal bSingleDate As Boolean = False) As String
        Dim lRow As Integer
        Dim lColumn As Integer
        Dim i As Integer
        Dim CompanyID As String

        Dim CompanyName As String
        Dim NewCID As String
        Dim CompanyIDName As String
        Dim NewCName As String
        CompanyID = ""
        CompanyName = ""
        NewCID = ""
        CompanyIDName = ""
        NewCName = ""

        Dim lPos As Integer
        lPos = 0

        Dim bDoCommand As Boolean
        bDoCommand = True

        If objExcel.ActiveWorkbook Is Nothing Then
            GetCompanyID = vbNullString
            Exit Function
        End If

        objExcel.Range(mRangeName).Select()

        ' The offsets and the direction used below come from this call. bDoCommand starts True, so
        ' the column walk runs unless this call clears it.
        Call GetCompanyStartPosition(mReportLayoutID, lRow, lColumn, bDoCommand, bSingleDate)

        objExcel.ActiveCell.Offset(lRow, lColumn).select()

        ' From here on, lRow and lColumn hold the active cell's absolute row and column, not
        ' offsets.
        lRow = objExcel.ActiveCell.Row
        lColumn = objExcel.ActiveCell.Column
        Dim iTotalRows As Integer
        ' The row and column of objLast bound the selections made below.
        Dim objLast As Object = objExcel.ActiveSheet.Cells.SpecialCells(11)
        Dim lastRow As Integer = objLast.Row
        Dim LastCol As Integer = objLast.Column

        If bDoCommand Then
            ' Selects from the start cell straight down to the last used row, in one column.
            objExcel.range(objExcel.ActiveCell.address(True, True) & ":" & objExcel.ActiveCell.Offset(lastRow - objExcel.ActiveCell.row, 0).address(True, True)).select()

            Dim iCol As Integer = objExcel.Selection.Column
            ' The selection begins at the active cell, so iCol equals lColumn and this is 1, the
            ' only column of the value array.
            Dim lastCols As Object = lColumn - iCol + 1
            objExcel.screenUpdating = True
            Dim ShtVal As Object = objExcel.selection.value
            ' A one-cell selection yields a single value rather than a 2-D array.
            If Not IsArray(ShtVal) Then
                ' Splits at the first space, so "A100 Acme Corp" gives identifier "A100" and name
                ' "Acme Corp". The three lists take the same form as for several cells.
                lPos = InStr(ShtVal, " ")

                If lPos <= 0 Then
                    CompanyID = ShtVal & ","
                    CompanyName = ","
                Else
                    CompanyID = Replace(Trim(Mid(ShtVal, 1, lPos - 1)), ",", "") & ","
                    CompanyName = Replace(Trim(Mid(ShtVal, lPos + 1)), ",", "") & ","
                End If
                ' Without a space, the pair list equals the identifier list. With "A100 Acme Corp"
                ' it is "A100" & " " & "Acme Corp," = "A100 Acme Corp,".
                CompanyIDName = If(lPos <= 0, CompanyID, Mid(CompanyID, 1, CompanyID.Length - 1) & " " & CompanyName)
            Else
                Dim CellValue As String
                i = 1

                ' Blank cells inside the named range's row count are skipped. A blank cell only
                ' ends the loop once i is past that count.
                iTotalRows = objExcel.Range(mRangeName).Rows.Count
                Do While (i <= UBound(ShtVal, 1))
                    ' Commas are stripped so that a cell value cannot split an entry in the
                    ' comma-separated lists.
                    CellValue = Replace(Trim(ShtVal(i, lastCols) & ""), ",", "")
                    If CellValue <> "" Then
                        lPos = InStr(CellValue, " ")

                        If lPos <= 0 Then
                            NewCID = CellValue & ","
                            NewCName = ""
                        Else
                            NewCID = Trim(Mid(CellValue, 1, lPos - 1)) & ","
                            NewCName = Trim(Mid(CellValue, lPos + 1)) & ","
                        End If

                        ' Skips identifiers already collected. The leading comma stops "A1," from
                        ' matching inside "BA1,". Text compare ignores case, so with CompanyID
                        ' "B2,A1," a new "a1," gives ",B2,A1," containing ",a1," and is dropped.
                        If InStr("," & CompanyID, "," & NewCID, CompareMethod.Text) <= 0 Then
                            CompanyID = CompanyID & NewCID

                            If NewCName.Length > 0 Then
                                CompanyIDName = CompanyIDName & Mid(NewCID, 1, NewCID.Length - 1) & " " & NewCName
                                CompanyName = CompanyName & NewCName
                            Else
                                ' An identifier without a name still adds an empty entry to the
                                ' name list, so all three lists keep the same number of entries in
                                ' the same order.
                                CompanyIDName = CompanyIDName & Mid(NewCID, 1, NewCID.Length - 1) & ","
                                CompanyName = CompanyName & ","
                            End If
                        End If
                    Else    ' There is no more CompanyID defined in spreadshet
                        If i > iTotalRows Then
                            Exit Do
                        End If
                    End If
                    i = i + 1
                Loop
            End If
        Else
            ' Selects from the start cell across to the last used column, in one row.
            objExcel.range(objExcel.ActiveCell.address(True, True) & ":" & objExcel.ActiveCell.Offset(0, lastCol - objExcel.ActiveCell.column).address(True, True)).select()

            Dim iRow As Integer = objExcel.Selection.Row
            ' As in the column case, iRow equals lRow here, so this is 1, the only row of the
            ' value array.
            Dim lastRows As Object = lRow - iRow + 1
            objExcel.screenUpdating = True
            Dim ShtVal As Object = objExcel.selection.value
            If Not IsArray(ShtVal) Then
                lPos = InStr(ShtVal, " ")

                If lPos <= 0 Then
                    CompanyID = ShtVal & ","
                    CompanyName = ","
                Else
                    CompanyID = Replace(Trim(Mid(ShtVal, 1, lPos - 1)), ",", "") & ","
                    CompanyName = Replace(Trim(Mid(ShtVal, lPos + 1)), ",", "") & ","
                End If
                CompanyIDName = If(lPos <= 0, CompanyID, Mid(CompanyID, 1, CompanyID.Length - 1) & " " & CompanyName)
            Else
                Dim CellValue As String
                i = 1

                ' The named range's column count plays the same role as the row count in the
                ' column walk.
                iTotalRows = objExcel.Range(mRangeName).Columns.Count
                Do While (i <= UBound(ShtVal, 2))
                    CellValue = Replace(Trim(ShtVal(lastRows, i) & ""), ",", "")
                    If CellValue <> "" Then
                        lPos = InStr(CellValue, " ")

                        If lPos <= 0 Then
                            NewCID = CellValue & ","
                            NewCName = ""
                        Else
                            NewCID = Trim(Mid(CellValue, 1, lPos - 1)) & ","
                            NewCName = Trim(Mid(CellValue, lPos + 1)) & ","
                        End If

                        If InStr("," & CompanyID, "," & NewCID, CompareMethod.Text) <= 0 Then
                            CompanyID = CompanyID & NewCID

                            If NewCName.Length > 0 Then
                                CompanyIDName = CompanyIDName & Mid(NewCID, 1, NewCID.Length - 1) & " " & NewCName
                                CompanyName = CompanyName & NewCName
                            Else
                                CompanyIDName = CompanyIDName & Mid(NewCID, 1, NewCID.Length - 1) & ","
                                CompanyName = CompanyName & ","
                            End If
                        End If
                    Else    ' There is no more CompanyID defined in spreadshet
                        If i > iTotalRows Then
                            Exit Do
                        End If
                    End If
                    i = i + 1
                Loop
            End If
        End If

        ' Each list ends in a comma before the delimiter, for example "A100," & cCOID_Delimeter &
        ' "A100 Acme Corp," & cCOID_Delimeter & "Acme Corp,".
        CompanyID = CompanyID & cCOID_Delimeter & CompanyIDName & cCOID_Delimeter & CompanyName
        GetCompanyID = CompanyID
    End Function

    ''' <summary>
    ''' Values that are blank, have no slash, or have more than three parts are returned unchanged.
    ''' Only the parts after the first are padded, so "12/3/9" becomes "12/03/09" and the first part
    ''' is never changed.
    ''' </summary>
    Public Function toDoDate(ByVal mValue As String) As String
        Dim vParts As Object

        If Trim(mValue & "") = "" Then
            toDoDate = mValue
            Exit Function
        End If

        If Not mValue.Contains("/") Then
            toDoDate = mValue
            Exit Function
        End If

        vParts = Split(mValue, "/")
        If UBound(vParts, 1) > 2 Then
            toDoDate = mValue
            Exit Function
        End If

        ' When the value has exactly three parts, both later parts are padded. Otherwise it has
        ' two parts, and only the second is padded.
        If CheckTwoSlash(mValue) Then
            vParts(1) = toMMorDD(vParts(1)).Trim
            vParts(2) = toMMorDD(vParts(2)).Trim
            toDoDate = Join(vParts, "/")
        Else
            vParts(1) = toMMorDD(vParts(1)).Trim
            toDoDate = Join(vParts, "/")
        End If

    End Function

    ''' <summary>
    ''' Pads a one-character value with a leading zero, so "3" becomes "03". Blank values and values
    ''' of two or more characters are returned as given.
    ''' </summary>
    Public Function toMMorDD(ByVal mValue As String) As String
        If Trim(mValue & "") = "" Then
            toMMorDD = mValue
            Exit Function
        End If
        If mValue.Length = 1 Then
            toMMorDD = "0" & Trim(mValue)
        Else
            toMMorDD = mValue
        End If
    End Function

    ''' <summary>
    ''' True only when splitting on "/" gives exactly three parts. Blank input gives False.
    ''' </summary>
    Public Function CheckTwoSlash(ByVal mValue As String) As Boolean
        If mValue.Trim.Length <= 0 Then Return False

        Dim vParts As Object = Split(mValue, "/")

        Return UBound(vParts, 1) = 2

    End Function

End Class
