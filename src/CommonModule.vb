''' <summary>
''' Shared helpers that flatten a DataTable column into an array, reformat a compact date string and
''' fill numbered placeholders.
''' </summary>
Public Class CommonModule

    Public Shared Function GetDatatableAsArray(ByVal mTable As DataTable) As String()
        Dim mFileNames(mTable.Rows.Count - 1) As String
        For nLoop As Integer = 0 To mTable.Rows.Count - 1
            ' Takes the second column (index 1) of each row; an empty table gives an empty array.
            mFileNames(nLoop) = mTable.Rows(nLoop).Item(1).ToString
        Next
        Return mFileNames
    End Function

    Public Shared Function ConvertDateString(ByVal strDate As String) As String
        ' Cuts fixed positions 1-4, 5-6 and 7-8, so "12345678" becomes "1234/56/78". Mid tolerates
        ' short input and simply yields shorter or empty parts.
        Return Mid(strDate, 1, 4) & "/" & Mid(strDate, 5, 2) & "/" & Mid(strDate, 7, 2)
    End Function

    Public Shared Function GetFullMessage(ByVal ErrorID As String, Optional ByVal Paramerter1 As String = "", Optional ByVal Paramerter2 As String = "", Optional ByVal Paramerter3 As String = "", Optional ByVal Paramerter4 As String = "", Optional ByVal Paramerter5 As String = "") As String
        ' ErrorID is itself the template and no lookup happens; omitted parameters default to ""
        ' and so erase their placeholder.
        Dim strfullmessage As String = ErrorID
        strfullmessage = Replace(strfullmessage, "%1", Paramerter1)
        strfullmessage = Replace(strfullmessage, "%2", Paramerter2)
        strfullmessage = Replace(strfullmessage, "%3", Paramerter3)
        strfullmessage = Replace(strfullmessage, "%4", Paramerter4)
        strfullmessage = Replace(strfullmessage, "%5", Paramerter5)
        Return strfullmessage
    End Function
End Class
