Imports System.IO
Module modLog

    ''' <summary>
    ''' Appends the time, message and stack trace of an exception to the program's log file in the
    ''' user's application-data folder, and optionally shows the message on standard error.
    ''' </summary>
    Friend Sub LogException(ex As Exception, ShowMessage As Boolean)
        Dim folder As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
        Directory.CreateDirectory(folder)
        File.AppendAllText(Path.Combine(folder, My.Application.Info.AssemblyName & ".log"),
                           Now.ToString("yyyy-MM-dd HH:mm:ss") & "  " & ex.Message & vbNewLine & ex.StackTrace & vbNewLine)
        If ShowMessage Then Console.Error.WriteLine(ex.Message)
    End Sub

End Module
