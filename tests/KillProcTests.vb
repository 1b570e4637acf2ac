' Runs the built KillProc as its own process, as a user does, and reads what it prints.
Public Class KillProcTests

    ''' <summary>
    ''' Puts the path of KillProc.dll in front of the given arguments so dotnet runs it with them,
    ''' reads all it prints until it closes its output, and trims the trailing newline so tests can
    ''' compare exact text.
    ''' </summary>
    Private Shared Function Run(ParamArray args() As String) As String
        Dim dll As String = Path.Combine(AppContext.BaseDirectory, "KillProc.dll")
        Dim info As New ProcessStartInfo("dotnet", args.Prepend(dll)) With {.RedirectStandardOutput = True}
        Using p As Process = Process.Start(info)
            Return p.StandardOutput.ReadToEnd().Trim()
        End Using
    End Function

    ' Starts sleep under a name of its own, through a link beside the tests.
    Private Shared Function Sleep(name As String) As Process
        Dim link As String = Path.Combine(AppContext.BaseDirectory, name)
        ' The link is made once and reused on later calls and runs, so a second call with the same
        ' name starts another copy under that name.
        If Not File.Exists(link) Then File.CreateSymbolicLink(link, "/bin/sleep")
        ' Sixty seconds keeps the process alive while KillProc looks for it.
        Return Process.Start(link, "60")
    End Function

    <Fact>
    Sub StopsProcessById()
        Dim p As Process = Process.Start("sleep", "60")
        Assert.Equal("Process sleep has been killed", Run(p.Id.ToString()))
        Assert.True(p.HasExited)
    End Sub

    <Fact>
    Sub StopsProcessByName()
        Dim p As Process = Sleep("kpsolo")
        Assert.Equal("Process kpsolo has been killed", Run("kpsolo"))
        Assert.True(p.HasExited)
    End Sub

    <Fact>
    Sub RejectsWrongArgumentsAndUnknownName()
        ' Both no arguments and two arguments give the usage line.
        Assert.Equal("SYNTAX: KillProc pid | procname", Run())
        Assert.Equal("SYNTAX: KillProc pid | procname", Run("a", "b"))
        Assert.Equal("Process not found. Unable to proceed", Run("kpnone"))
    End Sub

    <Fact>
    Sub RefusesAmbiguousName()
        ' Two live processes share the name kptwin, so a lookup by name matches both.
        Dim ps() As Process = {Sleep("kptwin"), Sleep("kptwin")}
        Assert.Equal("Process name is ambiguous. Unable to proceed.", Run("kptwin"))
        For Each p As Process In ps
            Assert.False(p.HasExited)
            ' KillProc left both running, so the test kills them itself rather than leave them
            ' sleeping sixty seconds.
            p.Kill()
        Next
    End Sub

End Class
