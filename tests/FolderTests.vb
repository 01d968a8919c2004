''' <summary>The user folder list, its selection, the user mail settings, the scan and the public folders.</summary>
Public Class FolderTests
    Inherits ProgramTest

    ''' <summary>
    ''' Reads the checkbox cells first to last of one row as a string of "1" and "0". CBool of an
    ''' unset cell (Nothing) is False, so it reads "0", and columns 3 to 9 give seven characters.
    ''' </summary>
    Private Function Cells(ByVal grid As DataGridView, ByVal row As Integer, ByVal first As Integer, ByVal last As Integer) As String
        Return String.Concat(Enumerable.Range(first, last - first + 1).Select(Function(c) If(CBool(grid.Rows(row).Cells(c).Value), "1", "0")))
    End Function

    <Fact>
    Public Sub UserFolderListShowsTheUsers()
        Start()
        Run("ShowUserFolder")
        ' By default only the active user is listed, with the name in column 1, the id in column 2
        ' and seven folder flags in columns 3 to 9, all set.
        Assert.Equal(1, Form.DataGridView301.RowCount)
        Assert.Equal("Max Muster", Form.DataGridView301.Rows(0).Cells(1).Value)
        Assert.Equal("00000001", Form.DataGridView301.Rows(0).Cells(2).Value)
        Assert.Equal("1111111", Cells(Form.DataGridView301, 0, 3, 9))

        ' The system user and deleted users only when asked for, in brackets.
        Form.CheckBox241.Checked = True
        Form.CheckBox242.Checked = True
        Run("ShowUserFolder")
        Assert.Equal({"Max Muster", "[Erika Eins]", "[David System]"}, Enumerable.Range(0, 3).Select(Function(r) CStr(Form.DataGridView301.Rows(r).Cells(1).Value)).ToArray())
        ' ComboBox301 starts with "Alle User" and has one numbered entry per listed row, so index
        ' n addresses grid row n - 1.
        Assert.Equal({"Alle User", "User 1", "User 2", "User 3"}, Form.ComboBox301.Items.Cast(Of String).ToArray())

        ' A trial licence lists two users at the most.
        Form.Tester = True
        ' The limit holds even with the system and deleted users shown.
        Run("ShowUserFolder")
        Assert.Equal(2, Form.DataGridView301.RowCount)
    End Sub

    <Fact>
    Public Sub FolderSelectionSetsClearsAndToggles()
        Start()
        ' With deleted users shown the grid has two rows. Button301 sets, Button302 clears and
        ' Button303 toggles. ComboBox302 index 0 means all folders and index k means column k + 2,
        ' so index 2 is column 4.
        Form.CheckBox242.Checked = True
        Run("ShowUserFolder")
        Dim grid As DataGridView = Form.DataGridView301
        ' All users, one folder: (Aus)gang is column 4.
        Form.ComboBox302.SelectedIndex = 2
        Run("Button302_Click", Nothing, EventArgs.Empty)
        Assert.Equal("1011111", Cells(grid, 0, 3, 9))
        Assert.Equal("1011111", Cells(grid, 1, 3, 9))
        ' One user, all folders.
        Form.ComboBox301.SelectedIndex = 2
        Form.ComboBox302.SelectedIndex = 0
        Run("Button302_Click", Nothing, EventArgs.Empty)
        Assert.Equal("0000000", Cells(grid, 1, 3, 9))
        Run("Button303_Click", Nothing, EventArgs.Empty)
        Assert.Equal("1111111", Cells(grid, 1, 3, 9))
        ' One user, one folder: (Eig)ene Ordner is column 9.
        Form.ComboBox302.SelectedIndex = 7
        Run("Button303_Click", Nothing, EventArgs.Empty)
        Assert.Equal("1111110", Cells(grid, 1, 3, 9))
        ' All users and folders toggled, then set.
        Form.ComboBox301.SelectedIndex = 0
        Form.ComboBox302.SelectedIndex = 0
        ' Toggling everything turns row 0 from 1011111 into 0100000 and row 1 from 1111110 into
        ' 0000001.
        Run("Button303_Click", Nothing, EventArgs.Empty)
        Assert.Equal("0100000", Cells(grid, 0, 3, 9))
        Assert.Equal("0000001", Cells(grid, 1, 3, 9))
        Form.ComboBox302.SelectedIndex = 1
        ' ComboBox302 index 1 is column 3, set here for every user.
        Run("Button301_Click", Nothing, EventArgs.Empty)
        Assert.Equal("1100000", Cells(grid, 0, 3, 9))
        Form.ComboBox302.SelectedIndex = 0
        Run("Button301_Click", Nothing, EventArgs.Empty)
        Assert.Equal("1111111", Cells(grid, 1, 3, 9))
    End Sub

    <Fact>
    Public Sub UserMailSettingsOpenForActiveUsers()
        Start("[Common]", "NextGen=True")
        Form.CheckBox242.Checked = True
        Run("ShowUserFolder")
        ' Column 10 of row 1, the deleted user, opens nothing.
        Run("DataGridView301_CellContentClick", Form.DataGridView301, New DataGridViewCellEventArgs(10, 1))
        Assert.False(Match.Visible)

        ' On the active user the dialog opens, and the main form stays disabled until Button302 of
        ' the dialog is pressed.
        Run("DataGridView301_CellContentClick", Form.DataGridView301, New DataGridViewCellEventArgs(10, 0))
        Assert.True(Match.Visible)
        Assert.False(Form.Enabled)
        Assert.Equal("Max Muster", Match.TextBox311.Text)
        Assert.Equal("Buchhalter", Match.TextBox313.Text)
        ' The user's ";"-joined addresses fill the list, and Label322 shows their count.
        Assert.Equal({"max.muster@beispiel.de", "mm@beispiel.de"}, Match.ComboBox321.Items.Cast(Of String).ToArray())
        Assert.Equal("(2)", Match.Label322.Text)
        RunOn(Match, "Button302_Click", Nothing, EventArgs.Empty)
        Assert.True(Form.Enabled)
    End Sub

    <Fact>
    Public Sub ScanListsTheFoldersAndThePublicArchives()
        Start()
        Run("ShowUserFolder")
        Dim shown As New List(Of String)
        ' The status text changes during the scan and only the last one stays, so every change is
        ' collected here.
        AddHandler Form.ToolStripStatusLabel2.TextChanged, Sub() shown.Add(Form.ToolStripStatusLabel2.Text)
        Run("Button304_Click", Nothing, EventArgs.Empty)
        WaitForScan()
        ' The first column of dtArchive holds archive paths in Windows form below DvRoot.
        Dim archives = CType(Member("dtArchive"), DataTable).Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToList()
        Assert.Contains(DvRoot & "\archive\user\00000001\in\projekte\2020", archives)
        Assert.Contains(DvRoot & "\archive\service", archives)
        ' "Eigene Ordner" adds the user's own archive, and no standard folder a second time.
        Assert.Contains(DvRoot & "\archive\user\00000001\privat", archives)
        ' Equal counts mean no path occurs twice.
        Assert.Equal(archives.Distinct().Count(), archives.Count)
        Assert.Contains("user\00000001\in\projekte", shown)
        ' Only the archives outside the users' folders are offered as public folders.
        Assert.Equal(1, Form.DataGridView401.RowCount)
        ' Column 0 holds the folder name as on disk and column 1 the name shown, here capitalised.
        Assert.Equal({"service", "Service"}, {Form.DataGridView401.Rows(0).Cells(0).Value, Form.DataGridView401.Rows(0).Cells(1).Value})
        Assert.Same(Form.TabPage4, Form.TabControl1.SelectedTab)
        Assert.True(Form.Button404.Enabled)
        Assert.Equal("Warte auf Start der Migration", Form.ToolStripStatusLabel1.Text)
    End Sub

    <Fact>
    Public Sub PublicFolderSelection()
        Start()
        Directory.CreateDirectory(Site & "/archive/ablage")
        Run("ShowUserFolder")
        Run("Button304_Click", Nothing, EventArgs.Empty)
        WaitForScan()
        Dim grid As DataGridView = Form.DataGridView401
        ' The new archive/ablage folder gives a second row. Button402 clears column 2 and
        ' Button403 toggles it, so a set row 0 and a cleared row 1 become 01; Button401 then sets
        ' both.
        Run("Button402_Click", Nothing, EventArgs.Empty)
        Assert.Equal("00", Cells(grid, 0, 2, 2) & Cells(grid, 1, 2, 2))
        grid.Rows(0).Cells(2).Value = True
        Run("Button403_Click", Nothing, EventArgs.Empty)
        Assert.Equal("01", Cells(grid, 0, 2, 2) & Cells(grid, 1, 2, 2))
        Run("Button401_Click", Nothing, EventArgs.Empty)
        Assert.Equal("11", Cells(grid, 0, 2, 2) & Cells(grid, 1, 2, 2))
    End Sub
End Class
