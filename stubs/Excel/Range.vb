' Part of the Excel stand-in (see Application.vb): a block of cells on one sheet of the in-memory
' workbook, with the members that the library calls.
Namespace Microsoft.Office.Interop.Excel

    Public Class Range
        Private mSheet As Worksheet
        Private mRow, mColumn, mLastRow, mLastColumn As Integer
        ' 0 counts cells, 1 rows, 2 columns.
        Private mCountBy As Integer = 0

        Public HorizontalAlignment As Object
        Public VerticalAlignment As Object
        Public WrapText As Object
        Public Orientation As Object
        Public AddIndent As Object
        Public IndentLevel As Object
        Public ShrinkToFit As Object
        Public ReadingOrder As Object

        Friend Sub New(ByVal aSheet As Worksheet, ByVal aRow As Integer, ByVal aColumn As Integer, ByVal aLastRow As Integer, ByVal aLastColumn As Integer)
            mSheet = aSheet
            mRow = aRow
            mColumn = aColumn
            mLastRow = aLastRow
            mLastColumn = aLastColumn
        End Sub

        Public ReadOnly Property Worksheet() As Worksheet
            Get
                Return mSheet
            End Get
        End Property

        Public ReadOnly Property Row() As Integer
            Get
                Return mRow
            End Get
        End Property

        Public ReadOnly Property Column() As Integer
            Get
                Return mColumn
            End Get
        End Property

        Friend ReadOnly Property LastRow() As Integer
            Get
                Return mLastRow
            End Get
        End Property

        Friend ReadOnly Property LastColumn() As Integer
            Get
                Return mLastColumn
            End Get
        End Property

        Public Function Rows() As Range
            Return New Range(mSheet, mRow, mColumn, mLastRow, mLastColumn) With {.mCountBy = 1}
        End Function

        Public Function Columns() As Range
            Return New Range(mSheet, mRow, mColumn, mLastRow, mLastColumn) With {.mCountBy = 2}
        End Function

        Public ReadOnly Property Count() As Integer
            Get
                Dim mRows As Integer = mLastRow - mRow + 1, mColumns As Integer = mLastColumn - mColumn + 1
                Return If(mCountBy = 1, mRows, If(mCountBy = 2, mColumns, mRows * mColumns))
            End Get
        End Property

        ''' <summary>
        ''' Selects the range, activates its sheet and makes its top-left cell the active cell.
        ''' </summary>
        Public Sub [Select]()
            mSheet.Selection = Me
            mSheet.ActiveCell = New Range(mSheet, mRow, mColumn, mRow, mColumn)
            ' Select also activates the range's sheet here; Excel's Range.Select raises an error
            ' instead when that sheet is not the active one.
            mSheet.Activate()
        End Sub

        Public Function Offset(Optional ByVal RowOffset As Integer = 0, Optional ByVal ColumnOffset As Integer = 0) As Range
            ' There is no bounds check, so an offset past row 1 or column 1 gives a zero or
            ' negative index here, where Excel raises an error.
            Return New Range(mSheet, mRow + RowOffset, mColumn + ColumnOffset, mLastRow + RowOffset, mLastColumn + ColumnOffset)
        End Function

        Public Function Address(Optional ByVal RowAbsolute As Boolean = True, Optional ByVal ColumnAbsolute As Boolean = True) As String
            Dim mRowMark As String = If(RowAbsolute, "$", ""), mColumnMark As String = If(ColumnAbsolute, "$", "")
            Address = mColumnMark & ColumnLetters(mColumn) & mRowMark & mRow
            If mLastRow <> mRow Or mLastColumn <> mColumn Then
                Address &= ":" & mColumnMark & ColumnLetters(mLastColumn) & mRowMark & mLastRow
            End If
        End Function

        ''' <summary>
        ''' A single cell gives its value, a block a 1-based two-dimensional array. Setting a single
        ''' value fills every cell; an array fills from the top-left cell, and what falls outside
        ''' the range is dropped.
        ''' </summary>
        Public Property Value() As Object
            Get
                If mRow = mLastRow And mColumn = mLastColumn Then Return GetCell(mRow, mColumn)
                Dim mValues As Array = Array.CreateInstance(GetType(Object), New Integer() {mLastRow - mRow + 1, mLastColumn - mColumn + 1}, New Integer() {1, 1})
                For r As Integer = mRow To mLastRow
                    For c As Integer = mColumn To mLastColumn
                        mValues.SetValue(GetCell(r, c), r - mRow + 1, c - mColumn + 1)
                    Next
                Next
                Return mValues
            End Get
            Set(ByVal aValue As Object)
                Dim mValues As Array = TryCast(aValue, Array)
                For r As Integer = mRow To mLastRow
                    For c As Integer = mColumn To mLastColumn
                        If mValues Is Nothing Then
                            SetCell(r, c, aValue)
                        ElseIf r - mRow <= mValues.GetUpperBound(0) - mValues.GetLowerBound(0) And c - mColumn <= mValues.GetUpperBound(1) - mValues.GetLowerBound(1) Then
                            SetCell(r, c, mValues.GetValue(mValues.GetLowerBound(0) + r - mRow, mValues.GetLowerBound(1) + c - mColumn))
                        End If
                    Next
                Next
            End Set
        End Property

        ''' <summary>
        ''' Defines the workbook name, or moves an existing one, to this range.
        ''' </summary>
        Public WriteOnly Property Name() As String
            Set(ByVal aName As String)
                mSheet.Book.Names.RemoveAll(Function(n) String.Equals(n.Name, aName, StringComparison.OrdinalIgnoreCase))
                mSheet.Book.Names.Add(New Name With {.Name = aName, .RefersToRange = Me})
                mSheet.Book.Names.Sort(Function(a, b) String.Compare(a.Name, b.Name, StringComparison.OrdinalIgnoreCase))
            End Set
        End Property

        ''' <summary>
        ''' Only type 11, the last cell: the highest row and highest column holding a value.
        ''' </summary>
        Public Function SpecialCells(ByVal Type As Integer) As Range
            ' Type is ignored, so every call gives the last cell, which Excel returns only for
            ' type 11. Only cells holding values count here; Excel also counts formatted cells.
            Dim mLast As New Range(mSheet, 1, 1, 1, 1)
            For Each mKey As Tuple(Of Integer, Integer) In mSheet.Values.Keys
                mLast = New Range(mSheet, Math.Max(mLast.Row, mKey.Item1), Math.Max(mLast.Column, mKey.Item2), Math.Max(mLast.Row, mKey.Item1), Math.Max(mLast.Column, mKey.Item2))
            Next
            Return mLast
        End Function

        Friend Function FilledCells() As List(Of Tuple(Of Integer, Integer))
            Return mSheet.Values.Keys.Where(Function(k) k.Item1 >= mRow And k.Item1 <= mLastRow And k.Item2 >= mColumn And k.Item2 <= mLastColumn).ToList
        End Function

        Public ReadOnly Property Comment() As Comment
            Get
                Dim mComment As Comment = Nothing
                mSheet.Comments.TryGetValue(Tuple.Create(mRow, mColumn), mComment)
                Return mComment
            End Get
        End Property

        Public Function AddComment(Optional ByVal Text As Object = Nothing) As Comment
            ' An existing comment is replaced here; Excel's AddComment raises an error when the
            ' cell already has one.
            mSheet.Comments(Tuple.Create(mRow, mColumn)) = New Comment(CStr(Text))
            Return Comment
        End Function

        Public Sub ClearComments()
            mSheet.Comments.Remove(Tuple.Create(mRow, mColumn))
        End Sub

        ''' <summary>
        ''' Merging keeps only the value of the top-left cell; the other values are lost.
        ''' </summary>
        Public Property MergeCells() As Boolean
            Get
                ' A range that is only partly merged gives False here, where Excel returns Null.
                Return mSheet.Merged.Exists(Function(m) m.Row <= mRow And m.Column <= mColumn And m.LastRow >= mLastRow And m.LastColumn >= mLastColumn)
            End Get
            Set(ByVal aMerge As Boolean)
                mSheet.Merged.RemoveAll(Function(m) m.Row <= mLastRow And m.LastRow >= mRow And m.Column <= mLastColumn And m.LastColumn >= mColumn)
                If aMerge Then
                    Dim mKept As Object = GetCell(mRow, mColumn)
                    Value = Nothing
                    SetCell(mRow, mColumn, mKept)
                    mSheet.Merged.Add(Me)
                End If
            End Set
        End Property

        ' Formatting and column widths are not kept.
        Public Sub AutoFormat(Optional ByVal Format As Object = Nothing, Optional ByVal Number As Object = Nothing, Optional ByVal Font As Object = Nothing, Optional ByVal Alignment As Object = Nothing, Optional ByVal Border As Object = Nothing, Optional ByVal Pattern As Object = Nothing, Optional ByVal Width As Object = Nothing)
        End Sub

        Public Sub AutoFit()
        End Sub

        Private Function GetCell(ByVal r As Integer, ByVal c As Integer) As Object
            Dim mValue As Object = Nothing
            mSheet.Values.TryGetValue(Tuple.Create(r, c), mValue)
            Return mValue
        End Function

        ' An empty text empties the cell, as in Excel. A leading apostrophe marks text and is not
        ' kept.
        Private Sub SetCell(ByVal r As Integer, ByVal c As Integer, ByVal aValue As Object)
            If TypeOf aValue Is String AndAlso CStr(aValue).StartsWith("'") Then aValue = CStr(aValue).Substring(1)
            If aValue Is Nothing OrElse (TypeOf aValue Is String AndAlso CStr(aValue) = "") Then
                mSheet.Values.Remove(Tuple.Create(r, c))
            Else
                ' The value is stored as given. Excel converts text that looks like a number or
                ' date, such as "1,234", into a number or date.
                mSheet.Values(Tuple.Create(r, c)) = aValue
            End If
        End Sub

        Private Shared Function ColumnLetters(ByVal aColumn As Integer) As String
            ColumnLetters = ""
            Do While aColumn > 0
                ColumnLetters = ChrW(65 + (aColumn - 1) Mod 26) & ColumnLetters
                aColumn = (aColumn - 1) \ 26
            Loop
        End Function
    End Class

End Namespace
