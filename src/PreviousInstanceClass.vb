Imports System.Runtime.InteropServices
Imports System.Management

Public Class PreviousInstanceClass
    <DllImport("user32.dll")> _
    Private Shared Function OpenIcon(ByVal hwnd As IntPtr) As Boolean
    End Function 'OpenIcon
    <DllImport("user32.dll")> _
    Private Shared Function SetForegroundWindow(ByVal hwnd As IntPtr) As Boolean
    End Function 'SetForegroundWindow

    Private _running As Boolean
    Private mPrevProcess As Process

    Public Property isRunning() As Boolean
        Set(ByVal value As Boolean)
            _running = value
        End Set
        Get
            Return _running
        End Get
    End Property

    Public Sub TerminateInstance()
        mPrevProcess.CloseMainWindow()
    End Sub

    Public Sub New()
        'Check that no other instance of this application is running as well.
        'get current process
        Dim currentProcess As Process = Process.GetCurrentProcess
        'get all process with the same name as the current
        Dim allProcesses() As Process = Process.GetProcessesByName(currentProcess.ProcessName)
        Dim prevHandle = New IntPtr
        Dim process1 As Process
        For Each process1 In allProcesses
            If process1.Id <> currentProcess.Id Then
                'other process found, then check the executable name if they are equal
                If System.Reflection.Assembly.GetEntryAssembly.Location.Replace("/", "\") = process1.MainModule.FileName Then
                    'set handle to other(previous) process
                    prevHandle = process1.MainWindowHandle
                    'keep the previous process
                    mPrevProcess = process1
                    Exit For
                End If
            End If
        Next
        If prevHandle.Equals(IntPtr.Zero) Then
            'previous not found , this is a new instance
            _running = False
        Else
            'previous found - this is already running
            _running = True
            Dim Retval = OpenIcon(prevHandle)
            'open and bring to front
            Retval = SetForegroundWindow(prevHandle)
        End If

    End Sub '   New 


End Class
