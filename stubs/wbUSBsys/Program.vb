' Stand-in for the product's USB system program wbUSBsys.exe, which is not in this repository.
' The update checker only reads its FileVersion (set in wbUSBsys.vbproj); it does nothing else.
Module Program
    Sub Main()
    End Sub
End Module
