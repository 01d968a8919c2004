''' <summary>The licence dialog: shown, activation requested, the check refused, closed.</summary>
Public Class LicenceTests
    Inherits ProgramTest

    <Fact>
    Public Sub LicenceDialogRequestsActivationAndRefusesWithoutValidCode()
        Start()
        ' Button102 of the main form opens the licence dialog, which starts with no valid licence.
        Run("Button102_Click", Nothing, EventArgs.Empty)
        Assert.True(License.Visible)
        Assert.Equal("Lizenz ungültig", License.ToolStripStatusLabel1.Text)
        Assert.Equal("Lizenz: Keine", License.Label131.Text)

        ' The licence number is saved in upper case, the dialog moves to TabPage2 and Button202 is
        ' enabled.
        License.TextBox111.Text = "12345s"
        License.TextBox112.Text = "1234"
        License.TextBox122.Text = "Max Muster"
        License.TextBox123.Text = "max@beispiel.de"
        License.Button101.PerformClick()
        Assert.Contains("LizenzNr=12345S", Ini)
        Assert.Same(License.TabPage2, License.TabControl1.SelectedTab)
        Assert.True(License.Button202.Enabled)

        ' A code that fails the check is refused but still stored in the INI.
        License.TextBox113.Text = "MTIzNDVTfDIwMDEwMXwx"
        RunOn(License, "Button102_Click", Nothing, EventArgs.Empty)
        Assert.Equal("Lizenz ungültig", License.ToolStripStatusLabel1.Text)
        Assert.Contains("Aktivierungscode=MTIzNDVTfDIwMDEwMXwx", Ini)

        ' Closing hides the dialog, and without a licence Button103 of the main form stays
        ' disabled.
        RunOn(License, "Button103_Click", Nothing, EventArgs.Empty)
        Assert.False(License.Visible)
        Assert.False(Form.Button103.Enabled)
    End Sub

    <Fact>
    Public Sub ActivationNeedsCompleteData()
        Start()
        License.TextBox111.Text = "12345S"
        License.TextBox112.Text = "1234"
        License.TextBox121.Text = "Beispiel GmbH"
        License.TextBox122.Text = "Max Muster"
        License.TextBox123.Text = "max@beispiel.de"
        Assert.True(License.RegisterComplete())
        ' Each wrong value is tried on its own and the right one put back, so each case fails for
        ' one field only. The cases are a four-character licence number, five digits in
        ' TextBox112, a two-letter name or company, an address without "@" or without a dot after
        ' it, and one that is too short.
        For Each wrong In {({"TextBox111", "1234"}), ({"TextBox112", "12345"}), ({"TextBox122", "Ma"}), ({"TextBox121", "AG"}),
                           ({"TextBox123", "max.beispiel.de"}), ({"TextBox123", "max@beispiel"}), ({"TextBox123", "m@b.de"})}
            ' VB exposes WithEvents controls as properties, so the text box is found by name as a
            ' non-public instance property.
            Dim box = CType(License.GetType().GetProperty(wrong(0), Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(License), TextBox)
            Dim good As String = box.Text
            box.Text = wrong(1)
            Assert.False(License.RegisterComplete(), wrong(0) & "=" & wrong(1))
            box.Text = good
        Next
    End Sub

    <Fact>
    Public Sub ActivationNeedsTheDavidSiteReg()
        Start()
        ' With TextBox215 of the main form emptied, RegLicense stops with the missing SiteReg
        ' message.
        Form.TextBox215.Text = ""
        License.TextBox111.Text = "12345S"
        RunOn(License, "RegLicense")
        Assert.StartsWith("Die SiteReg Ihrer David Lizenz fehlt", License.ToolStripStatusLabel1.Text)
    End Sub
End Class
