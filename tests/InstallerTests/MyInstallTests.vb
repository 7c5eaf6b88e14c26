Imports System.IO
Imports Xunit

' Each test lays out a medium in a temporary folder and drives MyInstall as the example host does.
Public Class MyInstallTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own class instance, so these two folders get a fresh random name under
    ''' the temp path for every test, and Dispose deletes them.
    ''' </summary>
    Private ReadOnly medium As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    Private ReadOnly target As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    Private ReadOnly driverLog As String = Path.Combine(medium, "USB Driver", "DPInst.log")
    ''' <summary>
    ''' Lies outside the temporary folders and is never deleted by Dispose, so it persists between
    ''' runs.
    ''' </summary>
    Private ReadOnly documentsFolder As String = Path.Combine(My.Computer.FileSystem.SpecialDirectories.MyDocuments, "Miveto", "UniTransfer")

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(medium, True)
        Directory.Delete(target, True)
    End Sub

    Private Sub WriteFile(ByVal folder As String, ByVal name As String, ByVal text As String)
        ' Names may contain "/" subfolders, such as "programas/sub/b.txt", so the file's parent
        ' folders are created first.
        Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(folder, name)))
        File.WriteAllText(Path.Combine(folder, name), text)
    End Sub

    ' Puts the DPInst stand-in on the medium when asked, then runs Install with SOURCEDIR and TARGETDIR.
    Private Sub Install(ByVal withDriver As Boolean)
        If withDriver Then
            Directory.CreateDirectory(Path.GetDirectoryName(driverLog))
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DPInst.exe"), Path.ChangeExtension(driverLog, ".exe"))
        End If
        ' An empty documents folder left by an earlier run is removed, so that Install has to make it.
        If Directory.Exists(documentsFolder) AndAlso Directory.GetFileSystemEntries(documentsFolder).Length = 0 Then Directory.Delete(documentsFolder)

        Dim setup As New installer.MyInstall()
        setup.Context = New System.Configuration.Install.InstallContext()
        setup.Context.Parameters("SOURCEDIR") = medium
        setup.Context.Parameters("TARGETDIR") = target
        setup.Install(New Hashtable)
    End Sub

    <Fact>
    Public Sub InstallCopiesProgramsAndHhrRunsTheDriverAndMakesTheDocumentsFolder()
        WriteFile(medium, "programas/a.txt", "a")
        WriteFile(medium, "programas/sub/b.txt", "b")
        WriteFile(medium, "programas/sub/deeper/c.txt", "c")
        WriteFile(medium, "interno/hhr/hhr.exe", "hhr")
        ' A stale copy in the target, which the assertion on b.txt expects Install to overwrite
        ' with "b".
        WriteFile(target, "programas/sub/b.txt", "old")

        Install(True)

        Assert.Equal("a", File.ReadAllText(Path.Combine(target, "programas/a.txt")))
        Assert.Equal("b", File.ReadAllText(Path.Combine(target, "programas/sub/b.txt")))
        Assert.Equal("c", File.ReadAllText(Path.Combine(target, "programas/sub/deeper/c.txt")))
        ' Five entries: a.txt, sub, sub/b.txt, sub/deeper and sub/deeper/c.txt, so no extra files
        ' or folders may appear.
        Assert.Equal(5, Directory.GetFileSystemEntries(Path.Combine(target, "programas"), "*", SearchOption.AllDirectories).Length)
        ' hhr.exe from "interno/hhr" is expected at the target's top level, not under a matching
        ' subfolder.
        Assert.Equal("hhr", File.ReadAllText(Path.Combine(target, "hhr.exe")))
        Assert.Equal("/q /f", File.ReadAllText(driverLog))
        Assert.True(Directory.Exists(documentsFolder))
    End Sub

    <Fact>
    Public Sub InstallFailsWhenTheMediumLacksThePrograms()
        WriteFile(medium, "interno/hhr/hhr.exe", "hhr")

        ' ThrowsAny also accepts IOException subtypes; the missing log shows the driver step never
        ' ran.
        Assert.ThrowsAny(Of IOException)(Sub() Install(True))
        Assert.False(File.Exists(driverLog))
    End Sub

    <Fact>
    Public Sub InstallWarnsWhenTheDriverInstallerCannotStartAndGoesOn()
        Dim warnings As Integer = 0
        ' On each 200 ms tick the handler counts and closes every form open at that moment.
        Dim closer As New System.Windows.Forms.Timer With {.Interval = 200}
        AddHandler closer.Tick, Sub()
                                    For Each box As System.Windows.Forms.Form In System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form).ToList()
                                        warnings += 1
                                        box.Close()
                                    Next
                                End Sub
        closer.Start()
        WriteFile(medium, "programas/a.txt", "a")
        WriteFile(medium, "interno/hhr/hhr.exe", "hhr")

        ' No DPInst.exe is put on the medium, so the driver installer cannot start.
        Install(False)
        closer.Stop()

        ' Exactly one form must have been closed, and the copy and folder checks after it show
        ' Install still finished.
        Assert.Equal(1, warnings)
        Assert.Equal("a", File.ReadAllText(Path.Combine(target, "programas/a.txt")))
        Assert.True(Directory.Exists(documentsFolder))
    End Sub

    <Fact>
    Public Sub UninstallReturnsWithoutAnError()
        Dim setup As New installer.MyInstall()
        setup.Context = New System.Configuration.Install.InstallContext()
        ' Runs with no parameters at all and passes as long as no exception is thrown.
        setup.Uninstall(New Hashtable)
    End Sub

End Class
