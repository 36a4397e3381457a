''' <summary>
''' Converts text to and from a string of hexadecimal character codes: encoding writes each
''' character's code in hex, and decoding reads two hex digits at a time as one character's code.
''' </summary>
Public Class HexConverter
    Public Function PasswordDecription(ByRef Data As String) As String
        Dim rValue As String = ""
        Dim Tmp As String = ""

        ' Data is consumed two digits per pass, so the caller's ByRef variable ends up empty; for
        ' example, "4142" gives "AB".
        Do While Data.Length > 0
            Tmp = Convert.ToChar(Convert.ToUInt32(Data.Substring(0, 2), 16)).ToString
            rValue &= Tmp
            Data = Data.Substring(2, Data.Length - 2)
        Loop

        Return rValue
    End Function


    Public Function PasswordEncription(ByRef Data As String) As String
        Dim rValue As String = ""
        Dim Tmp As String = ""

        ' Data is consumed one character per pass, so the caller's ByRef variable ends up empty;
        ' for example, "AB" gives "4142".
        Do While Data.Length > 0
            Tmp = Hex(Asc(Data.Substring(0, 1).ToString))
            rValue &= Tmp
            Data = Data.Substring(1, Data.Length - 1)
        Loop

        Return rValue
    End Function


End Class
