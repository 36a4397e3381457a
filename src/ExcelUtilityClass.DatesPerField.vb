' Reads dates from the active Excel workbook that sit next to a label matching a field name, and
' returns them as one string of comma-terminated entries. GetDatePerField selects the named range
' and moves the active cell by the offsets from GetDateStartPosition, adjusted for layouts 1 and
' 8. It then reads either a two-row block out to the last used column or a two-column block down
' to the last used row, depending on bHDIssueDate. A value is accepted if IsDate parses it, or
' else if its first eight characters, with slashes removed, pass CheckYYYYMMDD. ConvertYYYYMMDD
' and GetLastDayInMonth separately normalize year-only or year-month text.
Imports System.Runtime.InteropServices

Imports System.Data.SqlClient


Partial Public Class ExcelUtilityClass

    ''' <summary>
    ''' 開始日を指定して取得する。縦、横探しを同時に行う
    ''' </summary>
    Public Function GetDatePerField(ByVal mFieldName As String, _
                                            ByVal mRangeName As String, _
                                            ByVal mReportLayoutID As String, _
                                            Optional ByVal bSingleCompanyID As Boolean = False) As String

        Dim i As Integer
        Dim mDateString As String = ""
        Dim mLastUsedColumn As Integer
        Dim v As Object

        Dim mColumn As Integer
        Dim mColValue As String

        Dim c As Object

        Dim mLastUsedRow As Integer

        Dim t As Object

        ' Chooses the branch below: False reads a two-row block across the sheet, and True reads a
        ' two-column block down it. It is passed to GetDateStartPosition before it is tested.
        Dim bHDIssueDate As Boolean = True
        Dim mXOffset As Integer
        Dim mYOffset As Integer

        ' Callers get Nothing here rather than an empty string, so they must handle both.
        If objExcel.ActiveWorkbook Is Nothing Then
            '慢性的な問題だったのだが、ActiveWorkbookはVB6のWorkbookオブジェクトとならないで、nothingとなってしまうケースがある。
            '対処療法として、エラーとせず、Nothingを返すようにする
            Return Nothing
        End If

        '''開始位置を求める
        objExcel.Range(mRangeName).Select()

        ' The offsets apply to the active cell, which the Select above has placed in the named
        ' range.
        Call GetDateStartPosition(mReportLayoutID, bSingleCompanyID, mYOffset, mXOffset, bHDIssueDate)

        '以下１桁ずれるというトラブルが有りましたね。

        Select Case mReportLayoutID
            'ヘッダー（移送日）の場合
            Case 1
                ' Layout 1 starts one row higher and layout 8 one column further left than the
                ' offsets give. The ID is a string compared with integers, so it must be numeric
                ' text.
                mYOffset = mYOffset - 1
            Case 8
                mXOffset = mXOffset - 1
        End Select
        ''''ここまで

        objExcel.ActiveCell.Offset(mYOffset, mXOffset).select()

        If bHDIssueDate = False Then

            With objExcel.Range(mRangeName)

                ' Width of the named range, used below as the lowest column at which the scan may
                ' stop.
                mColumn = .columns.Count

                With objExcel.ActiveSheet.Cells

                    '列範囲の最後のデータがある行
                    c = .SpecialCells(11)
                    ' SpecialCells(11) is the last used cell of the sheet.
                    mLastUsedColumn = c.Column
                End With

                '検索するコレクションを決めて

                objExcel.range(objExcel.ActiveCell.address(True, True) & ":" & objExcel.ActiveCell.Offset(1, mLastUsedColumn - objExcel.activecell.column).address(True, True)).select()
                '選択範囲の値を調べる
                v = objExcel.Selection.value

            End With

            ' Selection.Value is a scalar only when one cell is selected; otherwise it is a
            ' 1-based array indexed (row, column).
            If Not (IsArray(v)) Then
                If IsDate(v) Then
                    If InStr(mDateString, Format(CDate(v), "yyyyMMdd") & ",", vbTextCompare) <= 0 Then
                        mDateString &= Format(CDate(v), "yyyyMMdd") & ","
                    End If
                Else
                    ' Slashes are stripped and eight characters kept, so "yyyy/MM/dd" text becomes
                    ' "yyyyMMdd" before validation.
                    v = Mid(Replace(v, "/", ""), 1, 8)
                    '不適切で、それが日付でなければ、次を検索
                    If CheckYYYYMMDD(v) = True Then
                        mDateString &= (v & ",")
                    End If
                End If

            Else

                '   列きちんと表示するのが厄介なので、値で指定
                For i = 1 To UBound(v, 2)
                    '  データを取得する
                    mColValue = ""
                    ' Layout 1 has the label in the first row and the date below it; layout 4 has
                    ' the date in the first row and the label in the second.
                    If mReportLayoutID = 1 Then
                        'DB : ExpDate         Excel :  Item_XX Acct_Date

                        If mFieldName.Equals(Trim(v(1, i) & "") _
                                , StringComparison.InvariantCultureIgnoreCase) Then

                            mColValue = Trim(v(2, i) & "")

                        End If

                    ElseIf mReportLayoutID = 4 Then

                        'DB : transitDate         Excel :  RCV_DATE  XX

                        If mFieldName.Equals(Trim(v(2, i) & "") _
                                , StringComparison.InvariantCultureIgnoreCase) Then

                            mColValue = Trim(v(1, i) & "")

                        End If

                    End If

                    ' A column with no matching label ends the loop only once i is past the range
                    ' width. With a 3-column range, columns 1 to 3 are always read, and the loop
                    ' stops at the first later column without a match.
                    If mColValue <> "" Then
                        If IsDate(mColValue) Then

                            ' The yyyyMMdd text plus a comma is looked up in the list built so
                            ' far, so the same date is added only once.
                            If InStr(mDateString, Format(CDate(mColValue), "yyyyMMdd") & ",", vbTextCompare) <= 0 Then
                                mDateString &= Format(CDate(mColValue), "yyyyMMdd") & ","
                            End If

                        Else

                            ' CheckYYYYMMDD also accepts 6- and 4-character text, so the list can
                            ' hold "yyyyMM" or "yyyy" entries as well as full dates.
                            mColValue = Mid(Replace(mColValue, "/", ""), 1, 8)


                            '不適切で、それが日付でなければ、次を検索
                            If CheckYYYYMMDD(mColValue) = True Then
                                If InStr(mDateString, mColValue & ",", vbTextCompare) <= 0 Then
                                    mDateString &= mColValue & ","
                                End If
                            Else
                                ' A matched value that is not a date is passed over and the search
                                ' goes on.
                                Continue For
                            End If

                        End If
                    ElseIf i > mColumn Then
                        Exit For
                    End If

                Next
            End If


            ' The result is empty when nothing matched; otherwise each entry ends with a comma,
            ' e.g. "yyyyMMdd,yyyyMMdd,".
            Return mDateString
        Else
            '" HDが横一列にある場合
            '''HDのみを一行取り込む。調整HDを取り込もうとすると１数ないて開始になるので注意
            mColumn = objExcel.Range(mRangeName).Rows.Count


            '''開始位置を求める
            With objExcel.ActiveSheet.Cells

                '列範囲の最後のデータがある行
                c = .SpecialCells(11)
                ' Row of the sheet's last used cell; the two-column block below reaches down to
                ' it.
                mLastUsedRow = c.Row
            End With

            '検索するコレクションを決めて
            ' Selects a two-column block from the active cell down to the last used row of the
            ' sheet.
            objExcel.range(objExcel.ActiveCell.address(True, True) & ":" & objExcel.ActiveCell.Offset(mLastUsedRow - objExcel.activecell.row, 1).address(True, True)).select()
            objExcel.screenUpdating = True
            '選択範囲の値を調べる


            t = objExcel.selection.value


            '   列きちんと表示するのが厄介なので、値で指定
            If Not (IsArray(t)) Then
                If IsDate(t) Then
                    If InStr(mDateString, Format(CDate(t), "yyyyMMdd") & ",", vbTextCompare) <= 0 Then
                        mDateString &= Format(CDate(t), "yyyyMMdd") & ","
                    End If
                Else
                    t = Mid(Replace(t, "/", ""), 1, 8)
                    '不適切で、それが日付でなければ、次を検索
                    If CheckYYYYMMDD(t) = True Then
                        mDateString &= (t & ",")
                    End If
                End If
            Else

                ' Here labels and dates run down the rows, so the loop goes over the first
                ' dimension of the array.
                For i = 1 To UBound(t, 1)
                    '  データを取得する
                    mColValue = ""
                    ' Layout 8 has the label in the first column and the date in the second;
                    ' layout 11 reverses them.
                    If mReportLayoutID = 8 Then
                        'DB : transitDate            '   Excel DateHD XX

                        If mFieldName.Equals(Trim(t(i, 1) & "") _
                                , StringComparison.InvariantCultureIgnoreCase) Then

                            mColValue = Trim(t(i, 2) & "")
                        End If

                    ElseIf mReportLayoutID = 11 Then

                        If mFieldName.Equals(Trim(t(i, 2) & "") _
                                , StringComparison.InvariantCultureIgnoreCase) Then
                            'DB : transitDate       :  調整移送日 : DateHD XX

                            mColValue = Trim(t(i, 1) & "")
                        End If

                    End If

                    ' mColumn holds the range's row count in this branch, so the loop stops at the
                    ' first row past it that has no matching label.
                    If mColValue <> "" Then

                        If IsDate(mColValue) Then

                            If InStr(mDateString, Format(CDate(mColValue), "yyyyMMdd") & ",", vbTextCompare) <= 0 Then
                                mDateString &= Format(CDate(mColValue), "yyyyMMdd") & ","
                            End If

                        Else

                            mColValue = Mid(Replace(mColValue, "/", ""), 1, 8)

                            '不適切で、それが日付でなければ、次を検索
                            If CheckYYYYMMDD(mColValue) = True Then
                                If InStr(mDateString, mColValue & ",", vbTextCompare) <= 0 Then
                                    mDateString &= mColValue & ","
                                End If
                            Else
                                Continue For

                            End If

                        End If

                    ElseIf i > mColumn Then

                        Exit For

                    End If
                Next
            End If

            Return mDateString
        End If

    End Function

    ''' <summary>
    ''' Accepts 8, 6 or 4 characters as year-month-day, year-month (taken as the first day) or year
    ''' (taken as the first of January). IsDate does the parsing, so any other length, e.g. 5
    ''' characters, returns False without being parsed.
    ''' </summary>
    Function CheckYYYYMMDD(ByVal mDateString As String) As Boolean

        If mDateString.Length = 8 Then
            Return IsDate(Mid(mDateString, 1, 4) & "/" _
                                    & Mid(mDateString, 5, 2) & "/" _
                                    & Mid(mDateString, 7, 2))
        ElseIf mDateString.Length = 6 Then
            Return IsDate(Mid(mDateString, 1, 4) & "/" _
                                    & Mid(mDateString, 5, 2) & "/01")
        ElseIf mDateString.Length = 4 Then
            Return IsDate(Mid(mDateString, 1, 4) & "/01/01")
        End If

        Return False
    End Function

    '----------------------------------------------------
    ''日付を yyyy/mm/ddに変換する
    '3桁の西暦は 年月表示とする
    '----------------------------------------------------
    Public Function ConvertYYYYMMDD(ByVal str As String) As String
        Dim s As String

        ' String.Concat turns Nothing into "", so both Nothing and empty input come back
        ' unchanged.
        If String.Concat(str, "").Length < 1 Then Return str
        ' A 10-character string that already parses as a date is taken to be in yyyy/MM/dd form
        ' and is returned as it is.
        If str.Length = 10 And IsDate(str) Then Return str

        ' Only 4- or 6-character text left after removing slashes is handled; any other length
        ' returns the original string with its slashes.
        s = Replace(str, "/", "")
        If s.Length = 4 Then
            If IsDate(s & "/01/01") Then
                ' IIf evaluates both of its arguments, so GetLastDayInMonth runs here with "12"
                ' appended to the year, but the value returned is s.
                Return IIf(s = "", GetLastDayInMonth(Replace(str, "/", "") & "12"), s)
            Else

                ' A year that fails the date check is still returned, with slashes removed.
                Return s
            End If
        ElseIf s.Length = 6 Then
            ' The year-month is checked as the first day of that month.
            If IsDate(Mid(s, 1, 4) & "/" & Mid(s, 5, 2) & "/01") Then
                Return IIf(s = "", GetLastDayInMonth(Replace(str, "/", "")), s)
            Else

                Return s
            End If
        Else
            Return str

        End If

    End Function
    '----------------------------------------------------
    'YYYYMM の文字列を受け取り、その年月の最終日を返す
    '----------------------------------------------------
    Private Function GetLastDayInMonth(ByVal YYYYMM As String) As String
        ' The string is converted to a Date implicitly from "yyyy/MM/01", so YYYYMM must hold a
        ' year and a month that parse.
        Dim TmpDATE As Date
        TmpDATE = (Mid(YYYYMM, 1, 4) & "/" & Mid(YYYYMM, 5, 2) & "/01")
        ' Adds a month and steps back one day to reach the month's last day. For month 12 this
        ' rolls into January of the next year, then back to the 31st.
        Return Format(DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 1, TmpDATE)), "yyyyMMdd")
    End Function

End Class
