''' <summary>
''' Decides whether a field code belongs to the invoice key at a given key depth. Each DBKey level
''' from 1 to 4 adds one field to the previous set, in the order COID, MDATE, KEY3, NO, so at level
''' 2 "mdate" is a key field but "KEY3" is not. Code is compared without regard to case, and any
''' other DBKey yields False.
''' </summary>
Public Module ModuleTEJDBUtility
    ' ---------------------------------------------------------------------
    ' Invoice Key Fields
    Function IsKeyField(ByVal Code As String, ByVal DBKey As Integer) As Boolean
        Select Case DBKey
            Case 1 ' DB Key 1
                If Code.ToUpper = "COID" Then Return True
            Case 2 ' DB Key 2
                If Code.ToUpper = "COID" Then Return True
                If Code.ToUpper = "MDATE" Then Return True
            Case 3 ' DB Key 3
                If Code.ToUpper = "COID" Then Return True
                If Code.ToUpper = "MDATE" Then Return True
                If Code.ToUpper = "KEY3" Then Return True
            Case 4 ' DB Key 4
                If Code.ToUpper = "COID" Then Return True
                If Code.ToUpper = "MDATE" Then Return True
                If Code.ToUpper = "KEY3" Then Return True
                If Code.ToUpper = "NO" Then Return True
        End Select
        Return False
    End Function
End Module
