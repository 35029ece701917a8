''' <summary>
''' Reports on the radio program's main window and where it sits among the visible windows.
''' SSDRinfo's constructor sets Success and ErrMsg to say whether the program was found; after that,
''' its title, handles, bounds and minimized state are printed. getWindowList must succeed before
''' GetZorder and VisibleWindows are used, because it fills the list that both read.
''' </summary>
Module modMain

    Sub Main()
        Dim Success As Boolean = False
        Dim ErrMsg As String = ""
        Dim Radio As New SSDRinfo(Success, ErrMsg)
        If Not Success Then
            Console.WriteLine("The radio program was not found." & If(ErrMsg = "", "", " " & ErrMsg))
            ' Exit code 1 is what the window tests check to tell that the radio program is not
            ' running.
            Environment.Exit(1)
        End If

        Console.WriteLine("Window title: " & Radio.WindowTitle)
        Console.WriteLine("Process handle: " & Radio.ProcessHandle.ToString)
        Console.WriteLine("Window handle: " & Radio.WindowHandle.ToString)
        With Radio.WindowBounds
            Console.WriteLine("Bounds: Left " & .Left & ", Top " & .Top & ", Right " & .Right & ", Bottom " & .Bottom)
        End With
        Console.WriteLine("Minimized: " & Radio.IsMinimized)

        If Not getWindowList() Then
            Console.WriteLine("The window list could not be read.")
            ' This Return still ends the run with exit code 0.
            Return
        End If
        Dim z As Integer
        If GetZorder(Radio.WindowHandle, z) Then
            Console.WriteLine("Z position: " & z)
        Else
            Console.WriteLine("Z position: the window is not among the visible windows")
        End If
        Console.WriteLine("Visible windows, top first:")
        For i As Integer = 0 To VisibleWindows.Length - 1
            Console.WriteLine(i & ": " & VisibleWindows(i).Title)
        Next
    End Sub

End Module
