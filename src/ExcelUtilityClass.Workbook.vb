' These routines drive the shared Excel application held in ExcelModule.objExcel, and every method
' except Init dereferences it without a null check. Init finds or creates that application and
' makes sure a workbook is open and active, so it has to run before the other calls. Several
' methods locate a range by moving the selection with Goto, which also switches the active sheet
' as a side effect. AssignRangeName and GetRanges both read the active workbook's Names
' collection, one to pick the next free prefixed name and the other to list the defined names.
Imports Microsoft.Office.Interop.Excel
Imports Microsoft.VisualBasic
Imports Microsoft.Office.Interop

Partial Public Class ExcelUtilityClass

   ''' <summary>
   ''' 獲取註釋
   ''' </summary>
   Public Function GetComment(ByVal mRangeName As String) As String
      ' Goto selects the referenced range and switches sheets if needed, so ActiveCell becomes its
      ' top-left cell and only that cell's comment is read.
      ExcelModule.objExcel.Application.Goto(Reference:=mRangeName)
      ExcelModule.objExcel.ActiveCell.Worksheet.Activate()
      ' A cell without a comment yields Nothing, and it is turned into "" so callers never need a
      ' null test.
      If (ExcelModule.objExcel.ActiveCell.Comment Is Nothing) Then
         Return ""
      Else
         Return ExcelModule.objExcel.ActiveCell.Comment.Text
      End If
   End Function

   ''' <summary>
   ''' 獲取當前激活的Sheet的名稱
   ''' </summary>
   ''' <returns>當前激活的sheet名稱</returns>
   Public Function GetActiveSheetName() As String
      Return ExcelModule.objExcel.Application.ActiveSheet.name
   End Function

   ''' <summary>
   ''' 設置當前激活的sheet
   ''' </summary>
   ''' <param name="mActiveSheet">sheet名稱</param>
   Public Sub SetActiveSheetName(ByVal mActiveSheet As String)
      ExcelModule.objExcel.Application.Sheets(mActiveSheet).activate
   End Sub

   ''' <summary>
   ''' 檢查Range是否存在
   ''' </summary>
   Public Function CheckRangeExist(ByVal mRangeName As String) As Boolean
      ' Existence is tested by trying to navigate, so any failure, such as an unknown name, gives
      ' False; on success the selection and active sheet have moved to that range.
      Try
         ExcelModule.objExcel.Application.Goto(Reference:=mRangeName)
         ExcelModule.objExcel.ActiveCell.Worksheet.Activate()
      Catch
         Return False
      End Try
      Return True
   End Function

   ''' <summary>
   ''' Excel 表格初始化
   ''' </summary>
   Public Sub Init()
      'ExcelBook傳入檔名，判断是否已在打開的terminal中
      ExcelModule.GetExcel(ExcelBook)

      Dim bExelapplicationNeedtoOpenOrNot As Boolean
      ' The test comes after GetExcel, so an existing application is reused and a new one is
      ' created only when ObjExcel is still Nothing.
      bExelapplicationNeedtoOpenOrNot = ObjExcel Is Nothing

      If bExelapplicationNeedtoOpenOrNot Then
         're-use opened Objexcel,if need open one new excel，then open a new one
         ObjExcel = CreateObject("Excel.Application")
      End If

      ' Both checks add a workbook, the first when none is open and the second when none is
      ' active, so later ActiveWorkbook reads find one.
      If ObjExcel.workbooks.count <= 0 Then
         mWorkbook = ObjExcel.Workbooks.Add
      End If

      If ObjExcel.ActiveWorkbook Is Nothing Then
         mWorkbook = ObjExcel.Workbooks.Add
      End If

      ExcelModule.objExcel.Visible = True
      ExcelModule.objExcel.ScreenUpdating = True
      ExcelModule.objExcel.Cursor = 2
   End Sub

   Public Sub Close()

      ' Errors are swallowed, so Close does not throw if the Excel instance is no longer
      ' reachable.
      Try
         ExcelModule.objExcel.Cursor = -4143
      Catch
      End Try
   End Sub

   ''' <summary>
   ''' 設置Range的名字
   ''' </summary>
   ''' <remarks>名字統一以XX_TEJ為前綴，後面加上順序的數字，這樣区别于人工命名的Range名稱，
   ''' 并且在一個Excel工作表中最多不会超過由数字组成的99999個，足够了。</remarks>
   Private Function AssignRangeName() As String
      Dim mRangecount As Integer = 0
      If ExcelModule.objExcel.ActiveWorkbook Is Nothing Then
         Return RangePrefix & "1"
      End If

      For Each mRange As Object In ExcelModule.objExcel.ActiveWorkbook.Names
         Dim mRangeName As String = mRange.Name
         ' Sheet-scoped names come back as "Sheet!Name", so only the text after the first "!" is
         ' tested against the prefix.
         Dim mSheetMarkPos As Integer = InStr(mRangeName, "!", CompareMethod.Text)
         If mSheetMarkPos > 0 Then
            mRangeName = Mid(mRangeName, mSheetMarkPos + 1)
         End If

         If InStr(mRangeName, RangePrefix, CompareMethod.Text) > 0 Then
            ' Suffixes are compared as numbers, so with XX_JALVITRO3 and XX_JALVITRO7 present the
            ' next name is XX_JALVITRO8, not XX_JALVITRO4. The prefix is removed in any case, and
            ' text that does not start with a number counts as 0.
            If Val(Replace(mRangeName, RangePrefix, "", Compare:=CompareMethod.Text)) > mRangecount Then
               mRangecount = Val(Replace(mRangeName, RangePrefix, "", Compare:=CompareMethod.Text))
            End If
         End If
      Next
      ' With no prefixed names the count stays 0 and the first name returned ends in 1.
      mRangecount = mRangecount + 1
      Return RangePrefix & mRangecount
   End Function

   ''' <summary>
   ''' 獲取當前工作表中定義好的Range清單，并返回一個Range數组數據
   ''' </summary>
   Public Function GetRanges() As String()
      Dim mRangeNames() As String
      If ExcelModule.objExcel.ActiveWorkbook Is Nothing Then
         Return Nothing
      End If
      If ExcelModule.objExcel.ActiveWorkbook.Names.Count >= 1 Then
         Dim i As Integer = 0
         ' Sheet names are joined as ##name## markers, so sheets A and B give "^^^^^##A####B##"; a
         ' defined name spelled exactly like a sheet is left out.
         Dim mSheetNameList As String = "^^^^^"

         For Each ss As Object In ExcelModule.objExcel.ActiveWorkbook.sheets

            mSheetNameList = mSheetNameList & ("##" & ss.name & "##")
         Next

         For Each mRange As Object In ExcelModule.objExcel.ActiveWorkbook.Names

            If InStr(mSheetNameList, "##" & mRange.Name & "##") <= 0 Then
               ' The array grows by one for each name kept; if every name is left out, Nothing is
               ' returned.
               ReDim Preserve mRangeNames(i)
               mRangeNames(i) = mRange.Name
               i = i + 1
            End If
         Next
         Return mRangeNames
      Else
         Return Nothing
      End If

   End Function
   ''' <summary>
   ''' 獲取指定Range的单個Company ID
   ''' </summary>
   Public Function GetSingleCompanyID(ByVal mRangeName As String, ByVal mCellPosition As String) As String
      If ExcelModule.objExcel.ActiveWorkbook Is Nothing Then

         Return Nothing
      Else
         ' mCellPosition is read as an address on its own, not as an offset inside mRangeName.
         ExcelModule.objExcel.Range(mRangeName).Select()

         ' An empty cell gives "".
         Return If(ExcelModule.objExcel.Range(mCellPosition).value, "").ToString

      End If
   End Function

   Public Sub UnMerge(ByVal mRangeName As String)
      ExcelModule.objExcel.Range(mRangeName).Select()
      ' Alignment, wrapping, orientation and indent are reset on the selection before the merge is
      ' cleared.
      With ExcelModule.objExcel.Selection
         .VerticalAlignment = XlVAlign.xlVAlignCenter
         .WrapText = False
         .Orientation = 0
         .AddIndent = False
         .ShrinkToFit = False
         .ReadingOrder = XlReadingOrder.xlContext
         .MergeCells = False
      End With
   End Sub

End Class
