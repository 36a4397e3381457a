' Stand-in for Excel, the host of ExcelUtilityClass and ClassExcel03RefreshString. Excel cannot be
' had here, so CreateObject("Excel.Application") makes this class instead. It keeps workbooks of
' sheets of cell values in memory: no files, formulas, drawing or VBA. Every Application object in
' a process shares one running state, as attaching to the running Excel does.
Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Interop.Excel

    <ProgId("Excel.Application")>
    Public Class Application
        Friend Shared Books As New Workbooks
        Private Shared mRunCalls As New List(Of Object())

        Public Shared Version As String = "16.0"
        Public Shared Visible As Boolean = False
        Public Shared ScreenUpdating As Boolean = True
        Public Shared Cursor As Integer = -4143

        Public ReadOnly Property Application() As Application
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property Workbooks() As Workbooks
            Get
                Return Books
            End Get
        End Property

        Public ReadOnly Property ActiveWorkbook() As Workbook
            Get
                Return Books.Active
            End Get
        End Property

        Public ReadOnly Property ActiveSheet() As Worksheet
            Get
                ' With no workbook open, ActiveWorkbook is Nothing and this throws in the stub,
                ' where Excel returns Nothing.
                Return ActiveWorkbook.ActiveSheet
            End Get
        End Property

        Public ReadOnly Property ActiveCell() As Range
            Get
                Return ActiveSheet.ActiveCell
            End Get
        End Property

        Public ReadOnly Property Selection() As Range
            Get
                Return ActiveSheet.Selection
            End Get
        End Property

        ''' <summary>
        ''' With no index the sheets of the active workbook, else the one at that 1-based index or
        ''' with that name.
        ''' </summary>
        Public ReadOnly Property Sheets(Optional ByVal Index As Object = Nothing) As Object
            Get
                If Index Is Nothing Then Return ActiveWorkbook.Sheets
                Return ActiveWorkbook.Sheets(Index)
            End Get
        End Property

        Public Function Range(ByVal Cell1 As Object, Optional ByVal Cell2 As Object = Nothing) As Range
            Return ActiveSheet.Range(Cell1, Cell2)
        End Function

        Public Function Cells(Optional ByVal RowIndex As Object = Nothing, Optional ByVal ColumnIndex As Object = Nothing) As Range
            Return ActiveSheet.Cells(RowIndex, ColumnIndex)
        End Function

        Public Sub [Goto](ByVal Reference As Object)
            ' Excel's Goto takes a name, a Range or an R1C1 string; this stub takes A1 addresses
            ' instead and throws for R1C1 text.
            Range(Reference).Select()
        End Sub

        ''' <summary>
        ''' There is no macro engine: each call is kept in RunCalls, the macro name first and then
        ''' the arguments, as given.
        ''' </summary>
        Public Function Run(ByVal Macro As Object, ByVal ParamArray Args() As Object) As Object
            Dim mCall As New List(Of Object)
            mCall.Add(Macro)
            mCall.AddRange(Args)
            mRunCalls.Add(mCall.ToArray)
            Return Nothing
        End Function

        Public ReadOnly Property RunCalls() As List(Of Object())
            Get
                Return mRunCalls
            End Get
        End Property

        Public Function CountA(ByVal mRange As Range) As Integer
            Return mRange.FilledCells.Count
        End Function
    End Class

    Public Class Workbooks
        Private mList As New List(Of Workbook)
        Friend Active As Workbook

        Public ReadOnly Property Count() As Integer
            Get
                Return mList.Count
            End Get
        End Property

        Public Function Add() As Workbook
            Dim mBook As New Workbook
            mList.Add(mBook)
            Active = mBook
            Return mBook
        End Function
    End Class

    Public Class Workbook
        Public Sheets As New Sheets(Me)
        ' Kept in alphabetical order, case ignored, as Excel lists them.
        Public Names As New List(Of Name)
        Friend ActiveSheet As Worksheet

        Public Sub New()
            Sheets.Add()
        End Sub

        Friend Function FindName(ByVal mName As String) As Name
            Return Names.Find(Function(n) String.Equals(n.Name, mName, StringComparison.OrdinalIgnoreCase))
        End Function
    End Class

    Public Class Name
        Public Name As String
        Public RefersToRange As Range
    End Class

    Public Class Sheets
        Implements IEnumerable

        Private mBook As Workbook
        Friend List As New List(Of Worksheet)
        Private mAdded As Integer = 0

        Public Sub New(ByVal aBook As Workbook)
            mBook = aBook
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Object) As Worksheet
            Get
                If TypeOf Index Is String Then
                    ' An unknown sheet name gives Nothing in this stub, unlike Excel, which raises
                    ' an error.
                    Return List.Find(Function(s) String.Equals(s.Name, Index, StringComparison.OrdinalIgnoreCase))
                End If
                Return List(CInt(Index) - 1)
            End Get
        End Property

        ''' <summary>
        ''' As in Excel, the new sheet goes before the active one and becomes active.
        ''' </summary>
        Public Function Add() As Worksheet
            mAdded += 1
            Dim mSheet As New Worksheet(mBook, "Sheet" & mAdded)
            List.Insert(If(mBook.ActiveSheet Is Nothing, 0, List.IndexOf(mBook.ActiveSheet)), mSheet)
            mSheet.Activate()
            Return mSheet
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.GetEnumerator
        End Function
    End Class

    Public Class Worksheet
        Friend Const MaxRow As Integer = 1048576
        Friend Const MaxColumn As Integer = 16384
        Friend Book As Workbook
        Friend Values As New Dictionary(Of Tuple(Of Integer, Integer), Object)
        Friend Comments As New Dictionary(Of Tuple(Of Integer, Integer), Comment)
        Friend Merged As New List(Of Range)
        Friend Selection As Range
        Friend ActiveCell As Range
        Public Name As String

        Public Sub New(ByVal aBook As Workbook, ByVal aName As String)
            Book = aBook
            Name = aName
            Selection = New Range(Me, 1, 1, 1, 1)
            ActiveCell = Selection
        End Sub

        Public Sub Activate()
            Book.ActiveSheet = Me
            Application.Books.Active = Book
        End Sub

        Public Sub Move(Optional ByVal Before As Object = Nothing, Optional ByVal After As Object = Nothing)
            Dim mList As List(Of Worksheet) = Book.Sheets.List
            mList.Remove(Me)
            If After IsNot Nothing Then
                mList.Insert(mList.IndexOf(After) + 1, Me)
            Else
                ' With neither Before nor After, IndexOf gives -1 and Insert throws, whereas Excel
                ' moves the sheet to a new workbook.
                mList.Insert(mList.IndexOf(Before), Me)
            End If
        End Sub

        ''' <summary>
        ''' Cell1 is an address such as "B2", "$B$2:$D$4" or "5:7", a workbook name, or a Range;
        ''' with Cell2 the range spans both.
        ''' </summary>
        Public Function Range(ByVal Cell1 As Object, Optional ByVal Cell2 As Object = Nothing) As Range
            If Cell2 IsNot Nothing Then
                Dim a As Range = Range(Cell1), b As Range = Range(Cell2)
                Return New Range(Me, Math.Min(a.Row, b.Row), Math.Min(a.Column, b.Column), Math.Max(a.LastRow, b.LastRow), Math.Max(a.LastColumn, b.LastColumn))
            End If
            If TypeOf Cell1 Is Range Then Return Cell1
            Dim mText As String = CStr(Cell1).Replace("$", "").ToUpper
            Dim mName As Name = Book.FindName(mText)
            If mName IsNot Nothing Then Return mName.RefersToRange
            ' A part with letters only or digits only, as in "A:C" or "5:7", stands for whole columns or rows.
            Dim mParts As Text.RegularExpressions.Match() = mText.Split(":"c).Select(Function(p) Text.RegularExpressions.Regex.Match(p, "^([A-Z]{0,3})(\d*)$")).ToArray
            If mParts.Length > 2 OrElse Not mParts.All(Function(p) p.Success And p.Length > 0) OrElse (mParts.Length = 1 And (mParts(0).Groups(1).Length = 0 Or mParts(0).Groups(2).Length = 0)) Then
                ' Unlike Excel, comma-separated unions such as "A1,C3" are rejected, bounds go
                ' unchecked so "A0" or "ZZZ1" still give a range, and failures are
                ' ArgumentException, not a COM error.
                Throw New ArgumentException("Range not found: " & Cell1)
            End If
            Dim mFirst As Text.RegularExpressions.Match = mParts(0), mLast As Text.RegularExpressions.Match = mParts(mParts.Length - 1)
            Dim mRow As Integer = If(mFirst.Groups(2).Length = 0, 1, CInt(mFirst.Groups(2).Value))
            Dim mCol As Integer = If(mFirst.Groups(1).Length = 0, 1, ColumnNumber(mFirst.Groups(1).Value))
            Dim mLastRow As Integer = If(mLast.Groups(2).Length = 0, MaxRow, CInt(mLast.Groups(2).Value))
            Dim mLastCol As Integer = If(mLast.Groups(1).Length = 0, MaxColumn, ColumnNumber(mLast.Groups(1).Value))
            Return New Range(Me, mRow, mCol, mLastRow, mLastCol)
        End Function

        Public Function Cells(Optional ByVal RowIndex As Object = Nothing, Optional ByVal ColumnIndex As Object = Nothing) As Range
            If RowIndex Is Nothing Then Return New Range(Me, 1, 1, MaxRow, MaxColumn)
            ' Excel counts a lone index across rows (Cells(2) is B1) and accepts a column letter;
            ' here a missing column becomes 0 and a letter makes CInt throw.
            Return New Range(Me, CInt(RowIndex), CInt(ColumnIndex), CInt(RowIndex), CInt(ColumnIndex))
        End Function

        ''' <summary>
        ''' A row number, or rows such as "5:7", across every column.
        ''' </summary>
        Public Function Rows(ByVal Index As Object) As Range
            Dim mParts() As String = CStr(Index).Split(":"c)
            Return New Range(Me, CInt(mParts(0)), 1, CInt(mParts(mParts.Length - 1)), MaxColumn)
        End Function

        Private Shared Function ColumnNumber(ByVal mLetters As String) As Integer
            Dim mNumber As Integer = 0
            For Each mLetter As Char In mLetters
                mNumber = mNumber * 26 + (AscW(mLetter) - 64)
            Next
            Return mNumber
        End Function
    End Class

    Public Class Comment
        Private mText As String

        Public Sub New(ByVal aText As String)
            mText = aText
        End Sub

        ''' <summary>
        ''' Read only: Excel's Comment.Text also takes optional arguments that set the text.
        ''' </summary>
        Public Function Text() As String
            Return mText
        End Function
    End Class

End Namespace
