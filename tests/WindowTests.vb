Imports System.IO
Imports Xunit

''' <summary>
''' Runs the radio test program, whose window title is Title, and checks the window list and the
''' monitor's report against it. StartRadio waits until the window is listed, and each test kills
''' the program in Finally. This way later tests, and the not-found check, start without it running.
''' </summary>
Public Class WindowTests

    Private Const Title As String = "Radio stand-in"
    Private Shared ReadOnly Output As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)

    ''' <summary>
    ''' Starts the radio stand-in through a backslash path, as the start command does, and waits
    ''' until its window is listed.
    ''' </summary>
    Private Shared Function StartRadio() As Process
        ' The path uses backslashes and takes the build configuration's name from the parent of
        ' the test output folder. It is resolved from a working directory four levels above that
        ' output folder.
        Dim radio As Process = Process.Start(New ProcessStartInfo("mono", """stubs\radio\bin\" & Output.Parent.Name & "\net48\SmartSDR.exe""") With {
                                                 .WorkingDirectory = Path.Combine(Output.FullName, "..", "..", "..", ".."),
                                                 .UseShellExecute = False})
        Dim z As Integer
        ' Polls up to 100 times, 100 ms apart, so the wait lasts about ten seconds.
        For i As Integer = 1 To 100
            If getWindowList() AndAlso GetZorder(Title, z) Then Return radio
            Threading.Thread.Sleep(100)
        Next
        ' The program is killed before the throw, so a timed-out start leaves nothing running.
        Close(radio)
        Throw New TimeoutException("The radio stand-in's window did not appear.")
    End Function

    Private Shared Sub Close(radio As Process)
        radio.Kill()
        radio.WaitForExit()
    End Sub

    Private Shared Function RunMonitor(ByRef report As String) As Integer
        Using monitor As Process = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(Output.FullName, "projSDRMonitor.exe") & """") With {
                                                     .UseShellExecute = False, .RedirectStandardOutput = True})
            ' Output is read to the end before WaitForExit, so a full pipe cannot block the
            ' monitor.
            report = monitor.StandardOutput.ReadToEnd()
            monitor.WaitForExit()
            Return monitor.ExitCode
        End Using
    End Function

    <Fact>
    Public Sub Report_ListsTheRadioWindowWhileItRuns()
        Dim report As String = ""
        Dim radio As Process = StartRadio()
        Try
            Assert.Equal(0, RunMonitor(report))
            ' The report prints each visible title after its index and a colon, ending with a line
            ' feed.
            Assert.Contains(": " & Title & vbLf, report)
        Finally
            Close(radio)
        End Try
        ' After the kill, the monitor must exit with 1 and print its not-found message.
        Assert.Equal(1, RunMonitor(report))
        Assert.Contains("not found", report)
    End Sub

    <Fact>
    Public Sub WindowList_GivesTheZorderByTitleAndByHandle()
        Dim radio As Process = StartRadio()
        Try
            Dim z, byHandle As Integer
            Assert.True(getWindowList())
            Assert.True(GetZorder(Title, z))
            Assert.Equal(Title, VisibleWindows(z).Title)
            ' A lookup by handle must give the same position as the lookup by title.
            Assert.True(GetZorder(VisibleWindows(z).hWnd, byHandle))
            Assert.Equal(z, byHandle)
            Assert.False(GetZorder("No such window", z))
            ' A failed lookup sets z to -1.
            Assert.Equal(-1, z)
        Finally
            Close(radio)
        End Try
    End Sub

End Class
