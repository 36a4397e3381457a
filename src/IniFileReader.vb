''' <summary>
''' Wraps the Windows profile-string API to read, write and delete entries in the INI file named by
''' INIPath, which must be set before any call because every method passes it straight through.
''' Reads all go through the three-argument INIRead, and the shorter overloads fill in an empty
''' default and, for the section-only form, a Nothing key. Writes and deletes share
''' WritePrivateProfileString, where a Nothing value removes one key and a Nothing key removes the
''' whole section.
''' </summary>
Public Class IniFileReader

    Private Declare Unicode Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringW" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    Private Declare Unicode Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringW" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer

    Public INIPath As String = ""

    Public Function INIRead(ByVal SectionName As String, ByVal KeyName As String, ByVal DefaultValue As String) As String
        Dim RetVal As String
        Dim StrLength As Int32
        RetVal = Space$(1024)
        ' The API copies at most 1023 characters plus a terminator into the 1024-space buffer and
        ' returns the count written, so a longer value comes back cut short.
        StrLength = GetPrivateProfileString(SectionName, KeyName, DefaultValue, RetVal, RetVal.Length, INIPath)
        If StrLength > 0 Then
            ' Drops the unused padding; a stored value "abc" returns 3, giving "abc".
            Return RetVal.Substring(0, StrLength)
        Else
            Return ""
        End If

    End Function

    Public Function INIRead(ByVal SectionName As String, ByVal KeyName As String) As String
        Return INIRead(SectionName, KeyName, "")
    End Function

    Public Function INIRead(ByVal SectionName As String) As String
        ' With a Nothing key the API fills the buffer with every key name in the section, each
        ' followed by a null character, so the result keeps those separators.
        Return INIRead(SectionName, Nothing, "")
    End Function

    Public Sub INIWrite(ByVal SectionName As String, ByVal KeyName As String, ByVal TheValue As String)
        WritePrivateProfileString(SectionName, KeyName, TheValue, INIPath)
    End Sub

    Public Sub INIDelete(ByVal SectionName As String, ByVal KeyName As String)
        WritePrivateProfileString(SectionName, KeyName, Nothing, INIPath)
    End Sub

    Public Sub INIDelete(ByVal SectionName As String)
        WritePrivateProfileString(SectionName, Nothing, Nothing, INIPath)
    End Sub


End Class
