''' <summary>The jobs that hand a file to another program (the manual, the INI in debug mode, the log) and the exit.</summary>
Public Class HandOverTests
    Inherits ProgramTest

    ''' <summary>Waits for the program that was handed the file and ends it.</summary>
    Private Shared Function Opened(ByVal program As String, ByVal file As String) As Boolean
        ' Polls /proc every 100 ms for up to ten seconds for a process whose command line starts
        ' with the program name and contains the file. It then kills that process by its folder
        ' name, the process id, so no program stays open after the test.
        Dim deadline As Date = Now.AddSeconds(10)
        Do
            For Each folder As String In Directory.GetDirectories("/proc")
                Dim commandLine As String = ""
                Try
                    ' cmdline separates the arguments with NULs. Folders without one, or of
                    ' processes that end meanwhile, throw an IOException and are read as empty.
                    commandLine = IO.File.ReadAllText(folder & "/cmdline").Replace(vbNullChar, " ")
                Catch ex As IOException
                End Try
                If commandLine.StartsWith(program & " ") AndAlso commandLine.Contains(file) Then
                    System.Diagnostics.Process.Start("kill", Path.GetFileName(folder)).WaitForExit()
                    Return True
                End If
            Next
            Threading.Thread.Sleep(100)
        Loop Until Now > deadline
        Return False
    End Function

    <Fact>
    Public Sub ReadTheManual()
        Start()
        Form.Button101.PerformClick()
        Assert.Equal("dv2kerio.pdf nicht gefunden", Form.ToolStripStatusLabel1.Text)

        File.Copy(Application.StartupPath & "/dv2kerio.pdf", Work & "/dv2kerio.pdf")
        Dim path As String = Environment.GetEnvironmentVariable("PATH")
        Try
            ' With PATH pointing at a missing folder no reader can be started. Finally puts PATH
            ' back even when the assertion fails, since later tests need it.
            Environment.SetEnvironmentVariable("PATH", "/nonexistent")
            Form.Button101.PerformClick()
            Assert.Equal("Kein PDF Reader vorhanden", Form.ToolStripStatusLabel1.Text)
        Finally
            Environment.SetEnvironmentVariable("PATH", path)
        End Try

        ' With PATH restored the manual opens, which is remembered and written to the INI.
        Form.Button101.PerformClick()
        Assert.True(Form.ReadManual)
        Assert.Contains("ReadManual=True", Ini)
        Assert.True(Form.Button102.Enabled)
        Assert.False(Form.Button103.Enabled)
    End Sub

    <Fact>
    Public Sub EditTheIniInDebugMode()
        Dim path As String = Environment.GetEnvironmentVariable("PATH")
        ' With Stubs first in PATH, programs there are found before the system's.
        Environment.SetEnvironmentVariable("PATH", Stubs & ":" & path)
        Try
            Start("[Common]", "Debug=True")
            Form.Button104.PerformClick()
            Assert.True(Opened("xedit", "./dv2kerio.ini"))
        Finally
            Environment.SetEnvironmentVariable("PATH", path)
        End Try
    End Sub

    <Fact>
    Public Sub OpenTheLogInWordpad()
        ' Registers a WordPad document type whose FriendlyTypeName points to WORDPAD.EXE in Stubs,
        ' in the quoted "@path,-1" form. With it, the log is expected to be handed to xedit.
        Microsoft.Win32.Registry.ClassesRoot.CreateSubKey("Wordpad.Document.1").SetValue("FriendlyTypeName", """@" & Stubs & "/WORDPAD.EXE,-1""")
        File.WriteAllText(Work & "/log/dv2kerio.log", "Migration abgeschlossen")
        Start()
        Run("Button501_Click", Nothing, EventArgs.Empty)
        Assert.True(Opened("xedit", "./log/dv2kerio.log"))
    End Sub

    <Fact>
    Public Sub CloseEndsTheProgram()
        ' Without David the program offers "Schließen" alone, and it has the focus after the tab key.
        Environment.SetEnvironmentVariable("DAVID_ROOT", Nothing)
        ' The program runs as its own process, so it inherits the environment without DAVID_ROOT
        ' and its exit code can be checked.
        Dim startInfo As New ProcessStartInfo("mono", "dv2kerio.exe") With {.WorkingDirectory = Application.StartupPath, .UseShellExecute = False}
        Using program As System.Diagnostics.Process = System.Diagnostics.Process.Start(startInfo)
            ' xdotool waits up to 30 seconds for a visible window titled exactly dv2kerio and
            ' pauses two seconds. It then sends Tab and space to that window, pressing the button
            ' that got the focus.
            System.Diagnostics.Process.Start("sh", "-c ""w=$(timeout 30 xdotool search --sync --onlyvisible --name '^dv2kerio$' | head -1) && sleep 2 && xdotool key --window $w Tab space""").WaitForExit()
            Dim ended As Boolean = program.WaitForExit(30000)
            ' A program still running after 30 seconds is killed so it doesn't outlive the test,
            ' and the assertion then fails.
            If Not ended Then program.Kill()
            Assert.True(ended)
            Assert.Equal(0, program.ExitCode)
        End Using
    End Sub
End Class
