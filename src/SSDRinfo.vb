' Finds a running SmartSDR process and records its handle, main window title, window rectangle and
' minimized state. The constructor calls GetSmartSDRprocess, which scans every process through
' WMI, then reads the window details from the returned process. Callers learn the outcome only
' through the ByRef Success flag, not through an exception.
Imports System.Management

Public Class SSDRinfo

    Friend Property ProcessHandle As IntPtr = -1
    Friend Property WindowHandle As IntPtr = -1
    Friend Property WindowBounds As RECT = New RECT
    Friend Property WindowTitle As String = String.Empty
    Friend Property IsMinimized As Boolean = False

    Private Declare Function GetWindowRect Lib "user32" (ByVal hWnd As IntPtr, ByRef lpRect As RECT) As Boolean


    ''' <summary>
    ''' ErrMsg is written only when an exception occurs, so a process that is not found gives
    ''' Success False with ErrMsg unchanged.
    ''' </summary>
    Sub New(ByRef Success As Boolean, Optional ByRef ErrMsg As String = "")

        Try

            Dim SmartSDR As Process = GetSmartSDRprocess()

            If IsNothing(SmartSDR) Then
                Success = False
            Else
                ProcessHandle = SmartSDR.Handle
                WindowTitle = SmartSDR.MainWindowTitle
                WindowHandle = SmartSDR.MainWindowHandle
                ' A zero handle means no main window was found, so the process is reported as
                ' minimized with an empty rectangle.
                If WindowHandle = 0 Then
                    WindowBounds = New RECT
                    IsMinimized = True
                    Success = True
                Else
                    GetWindowRect(WindowHandle, WindowBounds)
                    IsMinimized = IsIconic(WindowHandle)
                    Success = True
                End If
            End If

        Catch ex As Exception

            ErrMsg = ex.Message
            Success = False

        End Try

    End Sub


    Private Function GetSmartSDRprocess() As Process

        Try

            Dim CommandLine As String = Nothing
            Dim Compare As String = "*\SmartSDR.exe"

            For Each wmiProcess As ManagementObject In (New ManagementObjectSearcher("SELECT * FROM Win32_Process")).Get

                CommandLine = Trim(Replace(wmiProcess("CommandLine"), """", ""))  ' Have found "" in CommandLine

                If Not IsNothing(CommandLine) Then

                    ' Matches only when the unquoted command line ends in \SmartSDR.exe, so
                    ' C:\Radio\SmartSDR.exe matches but the same path followed by arguments does
                    ' not.
                    If CommandLine Like Compare Then

                        ' The first match wins, and any later SmartSDR processes are ignored.
                        Return Process.GetProcessById(wmiProcess("ProcessID"))

                    End If

                End If

            Next

            Return Nothing

        Catch ex As Exception

            ' The error goes on to the caller, which returns its message.
            Throw

        End Try

    End Function

End Class
