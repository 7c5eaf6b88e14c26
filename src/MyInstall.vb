Imports System
Imports System.Collections
Imports System.ComponentModel
Imports System.Configuration.Install
Imports System.Windows.Forms


<System.ComponentModel.RunInstaller(True)> Public Class MyInstall
    Inherits System.Configuration.Install.Installer


    Public Overrides Sub Install(ByVal stateSaver As System.Collections.IDictionary)
        'Call base class method
        Try
            ' A failure in the base install is shown, then rethrown so the setup fails and rolls back.
            MyBase.Install(stateSaver)
        Catch ex As Exception
            MsgBox(ex.Message)
            Throw
        End Try

        Try
            ' SOURCEDIR and TARGETDIR must be passed as custom action parameters. Copy errors are
            ' rethrown so the setup fails and rolls back.
            Call RecursiveCopyFiles(Me.Context.Parameters("SOURCEDIR") & "\programas\", Me.Context.Parameters("TARGETDIR") & "\programas\", True, True)

        Catch ex As Exception
            Throw
        End Try

        Try
            System.IO.File.Copy(Me.Context.Parameters("SOURCEDIR") & "\interno\hhr\hhr.exe", Me.Context.Parameters("TARGETDIR") & "\hhr.exe", True)
        Catch ex As Exception
            Throw
        End Try

        Dim driverInstaller As New Process
        driverInstaller.StartInfo.FileName = Me.Context.Parameters("SOURCEDIR") & "\USB Driver\DPInst.exe"
        driverInstaller.StartInfo.Arguments = "/q /f"
        driverInstaller.StartInfo.WindowStyle = ProcessWindowStyle.Normal
        driverInstaller.StartInfo.CreateNoWindow = False


        Try
            driverInstaller.Start()
            ' Polls until the driver installer exits, pumping messages with DoEvents so the setup
            ' window keeps repainting meanwhile.
            While Not (driverInstaller.HasExited)
                Application.DoEvents()
            End While

            If Not (driverInstaller.HasExited) Then driverInstaller.Kill()

        Catch ex As Exception
            MsgBox("Se ha producido un error durante la instalación del driver del lector." & vbCrLf & "An error ocurred while installing the driver of the reader", MsgBoxStyle.Exclamation, "ATENCIÓN/WARNING")
        End Try

        Try
            ' Documents of the account running the installer.
            Dim ruta As String = My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\UniTransfer"
            If Not (System.IO.Directory.Exists(ruta)) Then
                System.IO.Directory.CreateDirectory(ruta)
            End If

        Catch ex As Exception

        End Try


    End Sub
    Public Overrides Sub Uninstall(ByVal savedState As IDictionary)

        Try
            'Call base class method
            MyBase.Uninstall(savedState)

        Catch ex As Exception

            ' Errors are swallowed so the uninstall is not aborted.
            Exit Sub

        End Try

    End Sub

    'copies files recursively.
    'sourceDir must exist.
    'destDir will be created if it does not exist.
    Private Sub RecursiveCopyFiles(ByVal sourceDir As String, ByVal destDir As String, ByVal fRecursive As Boolean, ByVal overWrite As Boolean)

        'check for ending backslash in source dir
        If (sourceDir.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()) = False) Then
            ' Ends with a separator so names can be appended directly.
            sourceDir = sourceDir & System.IO.Path.DirectorySeparatorChar
        End If

        'check for ending backslash in destination dir
        If (destDir.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()) = False) Then
            destDir = destDir & System.IO.Path.DirectorySeparatorChar
        End If

        'recurse subdirectories
        If (fRecursive) Then
            Dim directory As String
            Dim reldirPos As Integer
            Dim reldirectory As String
            For Each directory In System.IO.Directory.GetDirectories(sourceDir)
                'calculate directory under source dir
                reldirPos = directory.LastIndexOf(System.IO.Path.DirectorySeparatorChar)
                ' The name after the last separator; for "C:\a\bin", reldirPos is 4 and
                ' reldirectory is "bin" (8 - 5 = 3 characters).
                reldirectory = directory.Substring(reldirPos + 1, directory.Length - (reldirPos + 1))

                'recurse
                Call RecursiveCopyFiles(directory, destDir & reldirectory, fRecursive, overWrite)
            Next
        End If

        'copy all files in the current directory
        System.IO.Directory.CreateDirectory(destDir)
        Dim fname As String
        Dim filePos As Integer
        Dim relFname As String
        For Each fname In System.IO.Directory.GetFiles(sourceDir)
            'calculate file under source dir
            filePos = fname.LastIndexOf(System.IO.Path.DirectorySeparatorChar)
            relFname = fname.Substring(filePos + 1, fname.Length - (filePos + 1))

            Try

                ' Copies without overwriting first. Any failure, not only an existing target,
                ' leads to a second copy with overwrite when overWrite is True; with overWrite
                ' False the file is skipped silently.
                System.IO.File.Copy(fname, destDir & relFname, False)

            Catch ex As Exception
                'Copy will throw an exception when trying to rewrite an existing file.
                'Copy fails if destination file exists and overWrite is set to false.
                If (overWrite = False) Then
                    'do nothing if overwrite is false
                Else
                    Call System.IO.File.Copy(fname, destDir & relFname, True)
                End If
            End Try

        Next
    End Sub
End Class
