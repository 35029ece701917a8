' Plain stand-in for the radio control program: opens one window with a fixed title and runs
' until it is closed.
Module modRadio

    Sub Main()
        System.Windows.Forms.Application.Run(New System.Windows.Forms.Form With {.Text = "Radio stand-in"})
    End Sub

End Module
