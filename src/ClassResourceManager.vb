Imports System.Resources
Imports System.Reflection

Public Class ClassResourceManager
    Private rm As ResourceManager
    ''' <summary>
    ''' The base name is the entry assembly's file name plus the resource name; for example,
    ''' "App.exe" and "Strings" give "App.Strings".
    ''' </summary>
    Public Sub New(mResourceName As String)
        rm = New  _
          ResourceManager(System.IO.Path.GetFileNameWithoutExtension(Assembly.GetEntryAssembly. _
          Location) & "." & mResourceName, Assembly.GetEntryAssembly)
    End Sub

    ''' <summary>
    ''' Parameters fill %1, %2 and so on in argument order. The last is filled first, so %1 does
    ''' not take the start of %10.
    ''' </summary>
    Public Function GetLocalString(id As String, ByVal ParamArray parameters() As String) As String
        Dim nCount As Integer = parameters.Length
        Dim strValue As String = rm.GetString(id)
        Dim strparameter As String
        For Each strparameter In Enumerable.Reverse(parameters)
            strValue = Replace(strValue, "%" & nCount, strparameter)
            nCount -= 1
        Next
        Return strValue
    End Function
End Class
