''' <summary>
''' Runs the built launcher as its own process from throwaway folders and checks its exit code and
''' output in three cases: a real engine copied from the test output, no App folder, and an engine
''' file that cannot start. Launch returns the folder path so tests can build the expected path
''' text.
''' </summary>
Public Class LauncherTests
    ' Starts a copy of the built launcher as a user does, from a fresh folder whose App/PaponIP.exe
    ' holds engine (no App folder when Nothing), and returns the folder, exit code and output.
    Private Shared Function Launch(engine As String) As (Dir As String, Code As Integer, Out As String, Err As String)
        Dim dir = IO.Directory.CreateTempSubdirectory().FullName
        ' Copies every file in the test output whose name starts with PaponIPLauncher.
        For Each f In IO.Directory.GetFiles(AppContext.BaseDirectory, "PaponIPLauncher*")
            IO.File.Copy(f, IO.Path.Combine(dir, IO.Path.GetFileName(f)))
        Next
        If engine IsNot Nothing Then
            Dim exe = IO.Directory.CreateDirectory(IO.Path.Combine(dir, "App")).FullName & "/PaponIP.exe"
            IO.File.WriteAllText(exe, engine)
            ' Mode 755 lets the launcher try to run the file.
            IO.File.SetUnixFileMode(exe, CType(&O755, IO.UnixFileMode))
        End If
        Using p = Process.Start(New ProcessStartInfo(IO.Path.Combine(dir, "PaponIPLauncher")) With {.RedirectStandardOutput = True, .RedirectStandardError = True})
            ' Stderr is read asynchronously while stdout is drained, so neither pipe fills and
            ' stalls the child.
            Dim err = p.StandardError.ReadToEndAsync()
            Dim out = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            ' The folder is gone once Launch returns; callers use only its path string.
            IO.Directory.Delete(dir, True)
            Return (dir, p.ExitCode, out, err.Result)
        End Using
    End Function

    <Fact>
    Sub StartsEngineFromAppAndExits()
        Dim r = Launch(IO.File.ReadAllText(AppContext.BaseDirectory & "PaponIP.exe"))
        Assert.Equal(0, r.Code)
        Assert.Equal("engine started in " & r.Dir & "/App" & vbLf, r.Out)
    End Sub

    <Fact>
    Sub MissingEngineNamesExpectedPath()
        Dim r = Launch(Nothing)
        ' The launcher exits with code 0 even when the engine is missing.
        Assert.Equal(0, r.Code)
        Assert.Contains("Le moteur de PaponIP est introuvable.", r.Err)
        Assert.Contains(r.Dir & "/App/PaponIP.exe", r.Err)
    End Sub

    <Fact>
    Sub FailedStartShowsExceptionMessage()
        Dim r = Launch("not a program")
        Assert.Equal(0, r.Code)
        Assert.Contains("Impossible de démarrer PaponIP.", r.Err)
        ' Expects the .NET Process start error text, which includes the full path.
        Assert.Contains("An error occurred trying to start process '" & r.Dir & "/App/PaponIP.exe'", r.Err)
    End Sub
End Class
