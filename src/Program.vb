''' <summary>
''' Runs the Windows Forms message loop on a new xINC100010 form; closing that form ends Main.
''' </summary>
Module Program
    Sub Main()
        Application.Run(New xINC100010)
    End Sub
End Module
