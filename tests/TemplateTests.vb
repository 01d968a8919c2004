''' <summary>Next (the David templates), the domain footers, and the Click'n'Run chain.</summary>
Public Class TemplateTests
    Inherits ProgramTest

    <Fact>
    Public Sub NextReadsTheDavidTemplates()
        ' A text template without an HTML field.
        File.WriteAllText(Site & "/archive/resource/template/00000002", "Type: 2" & vbLf & "Subject: Nur Text" & vbLf & vbLf & "Gruß")
        File.AppendAllText(Site & "/archive/resource/template/archive.dat", "00000002" & vbLf)
        Start()
        ' Button103 reads the templates and moves on to the now enabled second tab.
        Run("Button103_Click", Nothing, EventArgs.Empty)
        Assert.True(Form.TabPage2.Enabled)
        Assert.Same(Form.TabPage2, Form.TabControl1.SelectedTab)
        Assert.Equal({"Nur Text", "Gruß", ""}, Form.dtTemplates.Rows(1).ItemArray)
        Assert.Equal("Signatur", Form.dtTemplates.Rows(0)(0))
        Assert.StartsWith("Mit freundlichen Grüßen" & vbCrLf & "%(Benutzer Name)", CStr(Form.dtTemplates.Rows(0)(1)))
        Assert.Equal("<p>Mit freundlichen Grüßen<br>%(Benutzer Name)<br>%(Benutzer Titel)<br>Tel. %(Benutzer Tel.)</p>", Form.dtTemplates.Rows(0)(2))
    End Sub

    <Fact>
    Public Sub DomainFootersFromTheTemplates()
        InstallKerio(KerioCfg("beispiel.de"))
        Start()
        Run("Button103_Click", Nothing, EventArgs.Empty)
        ' Button203 opens the Match dialog and disables the main form until the dialog is closed.
        Run("Button203_Click", Nothing, EventArgs.Empty)
        Assert.True(Match.Visible)
        Assert.False(Form.Enabled)
        Assert.Equal({"beispiel.de", "beispiel.com"}, {Match.DataGridView101.Rows(0).Cells(0).Value, Match.DataGridView101.Rows(1).Cells(0).Value})
        Match.DataGridView101.Rows(0).Cells(1).Value = "Signatur"
        Match.Button102.PerformClick()
        Assert.False(Match.Visible)
        Assert.True(Form.Enabled)
        ' Placeholders of the form %(Benutzer …) become ## names; a domain with no template chosen
        ' gets "keine".
        Assert.Equal("<p>Mit freundlichen Grüßen<br>##fullname##<br>##jobtitle##<br>Tel. ##phone##</p>", Form.dtFooter.Rows(0)(1))
        Assert.Equal("keine", Form.dtFooter.Rows(1)(1))

        ' The footer reaches the domain in mailserver.cfg, in UTF-8.
        Form.CheckBox233.Checked = True
        ' The footer is stored with an "html:" prefix and its markup escaped as XML text.
        Run("SaveKerioCfg")
        Assert.Contains("<variable name=""Footer"">html:&lt;p&gt;Mit freundlichen Grüßen", File.ReadAllText(Kerio & "/mailserver.cfg"))

        ' Closed with the window button, the dialog opens again.
        Run("Button203_Click", Nothing, EventArgs.Empty)
        ' Closing by the window rather than Button102 must not keep the dialog from opening again.
        Match.Close()
        Run("Button203_Click", Nothing, EventArgs.Empty)
        Assert.True(Match.Visible)
    End Sub

    <Fact>
    Public Sub FooterPlaceholdersAreJoinedAndMapped()
        File.WriteAllText(Site & "/archive/resource/template/00000001",
                          "Type: 2" & vbLf & "Subject: Signatur" & vbLf & "HTML: <HTML></HTML>" & vbLf & vbLf & "Gruß" & vbLf & "%(Benutzer " & vbLf & "   Name)" & vbLf & "%(Benutzer Zusatz 1)Ende")
        Start("[Common]", "NextGen=True")
        Run("Button103_Click", Nothing, EventArgs.Empty)
        Run("Button203_Click", Nothing, EventArgs.Empty)
        Match.DataGridView101.Rows(0).Cells(1).Value = "Signatur"
        ' Column 2 set False makes the footer the text body with CRLF lines, as the expected value
        ' shows.
        Match.DataGridView101.Rows(0).Cells(2).Value = False
        Match.DataGridView201.Rows(0).Cells(1).Value = "##description##"
        ' The placeholder mapping is applied with Button201 before the dialog is confirmed.
        RunOn(Match, "Button201_Click", Nothing, EventArgs.Empty)
        Match.Button102.PerformClick()
        Assert.Equal("Gruß" & vbCrLf & "##description##" & vbCrLf & "Ende", Form.dtFooter.Rows(0)(1))
    End Sub

    <Fact>
    Public Sub ClickNRunStopsAtTheLicenceCheck()
        Start("[Common]", "Click_n_Run=True", "ReadManual=True")
        Assert.Equal("Click'n'Run Mode aktiv", Form.Label114.Text)
        Assert.Equal("Start", Form.Button103.Text)
        ' With ReadManual the Start button is disabled, yet calling its handler directly still
        ' runs it. The result is one template row, Button202 disabled and only two tab pages.
        Assert.False(Form.Button103.Enabled)
        Run("Button103_Click", Nothing, EventArgs.Empty)
        Assert.Equal(1, Form.dtTemplates.Rows.Count)
        Assert.False(Form.Button202.Enabled)
        Assert.Equal(2, Form.TabControl1.TabCount)
    End Sub
End Class
