''' <summary>The start: options, David through the API, Kerio, and the first tab.</summary>
Public Class StartTests
    Inherits ProgramTest

    <Fact>
    Public Sub StartFillsTheFirstTabFromDavid()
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
        Directory.Delete(Site, True)
        Start()
        Assert.EndsWith("Abbruch, David nicht verfügbar!" & vbLf, Log)
        Assert.False(Form.TabPage1.Enabled)
        Assert.True(Form.Button502.Enabled)
    End Sub
End Class
