' Stand-in for DPInst.exe, Windows' driver package installer that Install runs from the medium's
' "USB Driver" folder. It installs no driver: it writes the arguments it was started with, as one
' line, to DPInst.log beside itself and exits with 0.
Module DPInst

    Sub Main()
        System.IO.File.WriteAllText(System.IO.Path.ChangeExtension(System.Reflection.Assembly.GetExecutingAssembly().Location, ".log"), Command())
    End Sub

End Module
