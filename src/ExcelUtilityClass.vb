' Holds shared settings for Excel automation: a Win32 window lookup, range-name prefixes, sheet
' size caps, text delimiters and per-instance state such as the workbook and window handle.
Partial Public Class ExcelUtilityClass

    ' http://www.outlookcode.com/forum/35/0/Excel/VBAExcel/FindWindow/
    Public Declare Auto Function FindWindow Lib "user32" Alias "FindWindow" (ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr

    Public Const RangePrefix As String = "XX_JALVITRO"
    ''' <summary>
    ''' The old prefix appears inside the current one, so a contains-test for it also matches new
    ''' names.
    ''' </summary>
    Public Const RangePrefixOLD As String = "JALVITRO"

    Private Const cMaxExcelColumnLimit As Integer = 256          'http://www2.uvcs.uvic.ca/connect/files/sessions/excel.shtml
    Private Const cMaxExcelRowLimit As Integer = 60000        'http://www2.uvcs.uvic.ca/connect/files/sessions/excel.shtml

    Private Const cMergeFieldSeparator As String = "---"

#Region "Variables"

    Public bNewSheet As Boolean = False
    Public mComment As String = ""
    Public mFormatID As Integer = 1

    Private mWorkbook As Object
    ''' <summary>
    ''' Starts as IntPtr.Zero, which FindWindow also returns when no window matches.
    ''' </summary>
    Private hwnd As IntPtr = System.IntPtr.Zero

#End Region

    Public mMergerHeaderMode As Boolean = False
    ''' <summary>
    ''' A field rather than a Const, so each instance can change it.
    ''' </summary>
    Private cCOID_Delimeter As String = "==>"
    Private Const cFieldDelimeter As String = "|||"
    Private Const cLineDelimeter As String = "@@@"

    Public ExcelBook As String = "Book1"

End Class
