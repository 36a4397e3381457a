' Points the shared objExcel at Excel through COM and returns True when an Application object was
' obtained.
Imports Microsoft.VisualBasic.Interaction
Module ExcelModule
    Public objExcel As Object
    Public Function GetExcel(ByVal mWorkbookName As String) As Boolean
        On Error Resume Next
        Dim m_workbook As Object = GetObject(mWorkbookName)
        ' Under Resume Next, a failed GetObject leaves Nothing, so the code falls back to any
        ' running Excel.
        If m_workbook Is Nothing Then
            objExcel = GetObject(, "Excel.Application")
            Return objExcel IsNot Nothing
        Else
            objExcel = m_workbook.Application
            If Err.Number <> 0 Then Return False
            Err.Clear()
            Return True
        End If
    End Function
End Module
