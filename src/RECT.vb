''' <summary>
''' The Win32 rectangle that GetWindowRect fills: screen coordinates of the window's edges.
''' </summary>
Friend Structure RECT
    Dim Left As Integer
    Dim Top As Integer
    Dim Right As Integer
    Dim Bottom As Integer
End Structure
