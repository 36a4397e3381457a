''' <summary>
''' Encrypt raises each character's code by its zero-based position, and Decrypt lowers it by the
''' same amount to undo the shift; "AA" becomes "AB".
''' </summary>
Public Class MyCrytographyClass

    Public Function Encrypt(ByVal mSource As String) As String
        Dim mStr As String = ""
        For mCount As Integer = 0 To mSource.Length - 1
            mStr = mStr + Chr(Asc(mSource.Substring(mCount, 1)) + mCount)
        Next
        Return mStr
    End Function

    Public Function Decrypt(ByVal mSource As String) As String
        Dim mStr As String = ""
        For mCount As Integer = 0 To mSource.Length - 1
            mStr = mStr + Chr(Asc(mSource.Substring(mCount, 1)) - mCount)
        Next
        Return mStr
    End Function


End Class
