' Example host: does the part of the setup's custom action that runs MyInstall.
' Host.exe /SOURCEDIR=<medium> /TARGETDIR=<folder> installs; with /u as well it uninstalls.
Module Host

    Sub Main(ByVal args() As String)
        Dim context As New System.Configuration.Install.InstallContext()
        For Each arg As String In args
            Dim equals As Integer = arg.IndexOf("=")
            If arg.StartsWith("/") AndAlso equals > 1 Then context.Parameters(arg.Substring(1, equals - 1)) = arg.Substring(equals + 1)
        Next

        Dim setup As New installer.MyInstall()
        setup.Context = context
        If Array.IndexOf(args, "/u") >= 0 Then
            setup.Uninstall(New Hashtable)
        Else
            setup.Install(New Hashtable)
        End If
    End Sub

End Module
