''' <summary>The start: options from dv2kerio.ini and the command line, David through the API, Kerio.</summary>
Public Class StartTests
    Inherits ProgramTest

    <Fact>
    Public Sub StartFillsTheFirstTabFromDavid()
        ' No ini and no store installed: the values come from the sample site alone.
        Start()
        Assert.Equal("tmp", Form.TextBox211.Text)
        Assert.Equal("10042-07734", Form.TextBox213.Text)
        Assert.Equal("4F7A2", Form.TextBox215.Text)
        Assert.Equal("Beispiel GmbH", License.TextBox121.Text)
        Assert.Contains("David fx Server:Gefunden, Zugriff möglich.", Log)
        Assert.Same(Form.TabPage1, Form.TabControl1.SelectedTab)
    End Sub

    <Fact>
    Public Sub StartWithoutDavidAborts()
        ' With the site gone, the start logs the failed lookup and aborts. The first tab stays
        ' disabled, and only Button502 is still enabled.
        Directory.Delete(Site, True)
        Start()
        Assert.Contains("Fehler beim Zugriff auf David Registry Werte", Log)
        Assert.EndsWith("Abbruch, David nicht verfügbar!" & vbLf, Log)
        Assert.False(Form.TabPage1.Enabled)
        Assert.True(Form.Button502.Enabled)
    End Sub

    <Fact>
    Public Sub StartFindsKerioThroughTheRegistry()
        ' "0" for PublicFoldersPerDomain shows up as CheckBox231 ticked.
        InstallKerio(KerioCfg("beispiel.de", "0"))
        Directory.CreateDirectory(Kerio & "/store/mail/beispiel.de")
        Start()
        Assert.Contains("Kerio:Gefunden", Log)
        Assert.Equal(Kerio, Form.TextBox221.Text)
        Assert.Equal(Kerio & "/store", Form.TextBox222.Text)
        Assert.Equal("beispiel.de", Form.ComboBox221.SelectedItem)
        Assert.True(Form.CheckBox231.Checked)
        Assert.True(Form.CheckBox233.Checked)
        ' A WinForms control reports Enabled False while its parent is disabled, so the tab page
        ' is enabled first to read the check box's own state.
        Form.TabPage2.Enabled = True
        Assert.True(Form.CheckBox232.Enabled)
    End Sub

    <Fact>
    Public Sub StartWithoutKerioUsesTheTemporaryExport()
        ' No store in the registry: the mail store path comes from the ini, and the store options
        ' stay disabled.
        Start("[Connect]", "Mailstore=/srv/kerio/store", "EmptyMailstore=False")
        Assert.Contains("Kerio:Temp Export", Log)
        Assert.Equal("/srv/kerio/store", Form.TextBox222.Text)
        Form.TabPage2.Enabled = True
        Assert.False(Form.CheckBox233.Enabled)
        Assert.False(Form.CheckBox232.Enabled)

        ' An option that can't be read gives the defaults.
        File.WriteAllLines(Work & "/dv2kerio.ini", {"[Connect]", "EmptyMailstore=vielleicht"})
        Restart()
        Assert.Equal("C:\Kerio\MailServer\store", Form.TextBox222.Text)
        Assert.True(Form.CheckBox232.Checked)
    End Sub

    <Fact>
    Public Sub OptionsComeFromTheIni()
        ' NextGen and Click_n_Run are both True here, and NextGen wins: the label and button text
        ' are NextGen's and Click_n_Run reads False. ClientAuth=False gives "NOAUTH".
        Start("[Common]", "ReadManual=True", "Filter=False", "iCal=TOBIT", "Click_n_Run=True", "NextGen=True", "Debug=True",
              "[dvLogin]", "ClientAuth=False", "Username=admin", "Password=geheim")
        Assert.True(Form.ReadManual)
        Assert.False(CBool(Member("Filter")))
        Assert.True(CBool(Member("iCal")))
        Assert.False(Form.Click_n_Run)
        Assert.Equal("NextGen Mode aktiv", Form.Label114.Text)
        Assert.Equal("Weiter", Form.Button103.Text)
        Assert.True(Form.DataGridView301.Columns(10).Visible)
        Assert.True(Form.Button104.Visible)
        Assert.True(Directory.Exists(Application.StartupPath & "/log"))
        Assert.Equal("NOAUTH", Form.dvAuthStr)
        Assert.Equal("admin", Form.dvUsername)
        ' The licence is refused: only the licence button is offered.
        Assert.True(Form.Button102.Enabled)
        Assert.False(Form.Button103.Enabled)
    End Sub

    <Fact>
    Public Sub OptionsSavedAreReadAtTheNextStart()
        InstallKerio(KerioCfg("beispiel.de"))
        Start()
        ' The licence key is typed with a lower-case "s" and read back upper case after the
        ' restart.
        License.TextBox111.Text = "12345s"
        License.TextBox122.Text = "Max Muster"
        Form.CheckBox232.Checked = False
        Form.SaveKonfig()
        ' SaveCfg writes one key of one section, here NextGen under Common.
        Run("SaveCfg", "Common", "NextGen", "True")
        Restart()
        Assert.Equal("12345S", License.TextBox111.Text)
        Assert.Equal("Max Muster", License.TextBox122.Text)
        Assert.False(Form.CheckBox232.Checked)
        Assert.True(Form.DataGridView301.Columns(10).Visible)
        ' A key that is missing keeps its default; a missing login is written back.
        Assert.True(CBool(Member("Filter")))
        Assert.Equal("AUTH", Form.dvAuthStr)
        Assert.Contains("ClientAuth=True", Ini)
    End Sub

    <Fact>
    Public Sub DebugFromTheCommandLine()
        ' The built program runs as a child process with /DEBUG. It inherits DAVID_ROOT and so
        ' reads this test's site, and it writes its ini and log beside the binary.
        Dim startInfo As New ProcessStartInfo("mono", "dv2kerio.exe /DEBUG ") With {.WorkingDirectory = Application.StartupPath, .UseShellExecute = False}
        Dim cfg As String = Application.StartupPath & "/log/dv2kerio_cfg.xml"
        Using program As System.Diagnostics.Process = System.Diagnostics.Process.Start(startInfo)
            Dim deadline As Date = Now.AddSeconds(60)
            Do Until File.Exists(cfg) OrElse Now > deadline OrElse program.HasExited
                Threading.Thread.Sleep(100)
            Loop
            ' Half a second more after the file appears before a running program is killed.
            Threading.Thread.Sleep(500)
            If Not program.HasExited Then program.Kill()
        End Using
        Assert.Contains("<UserID>00000001</UserID>", File.ReadAllText(cfg))
        ' The child's ini lies beside the binary, outside Root, so Dispose would not remove it.
        File.Delete(Application.StartupPath & "/dv2kerio.ini")
    End Sub
End Class
