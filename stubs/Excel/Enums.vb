' Replacement for the two enums of the Excel interop assembly that ExcelUtilityClass uses.
' The interop package is not served here; the values are Excel's own.
Namespace Microsoft.Office.Interop.Excel

    Public Enum XlVAlign
        xlVAlignCenter = -4108
    End Enum

    Public Enum XlReadingOrder
        xlContext = -5002
    End Enum

End Namespace
