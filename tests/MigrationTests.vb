''' <summary>The migration: the job from the scanned archives, the .eml files, status.fld and the log.</summary>
Public Class MigrationTests
    Inherits ProgramTest

    Private Const Users As String = "<config>" & vbLf & "<list name=""User"">" & vbLf & "  <listitem>" & vbLf &
        "    <variable name=""Name"">max.muster</variable>" & vbLf & "    <variable name=""Domain"">beispiel.de</variable>" & vbLf &
        "  </listitem>" & vbLf & "</list>" & vbLf & "</config>" & vbLf

    ''' <summary>Start, Kerio settings and users, user list, scan: what precedes Button404.</summary>
    Private Sub PrepareMigration()
        InstallKerio(KerioCfg("beispiel.de"), Users)
        Directory.CreateDirectory(Kerio & "/store/mail/beispiel.de")
        Start()
        Run("ReadKerioUser")
        Run("ShowUserFolder")
        Form.TabControl1.TabPages.Add(Form.TabPage3)
        Run("Button304_Click", Nothing, EventArgs.Empty)
        WaitForScan()
    End Sub

    Private Function Eml(ByVal folder As String, ByVal number As Integer) As String
        Return File.ReadAllText(Kerio & "/store/mail/" & folder & "/#msgs/" & number.ToString("x8") & ".eml")
    End Function

    <Fact>
    Public Sub MigrationWritesTheArchivesIntoTheKerioStore()
        PrepareMigration()
        Run("Button404_Click", Nothing, EventArgs.Empty)
        Assert.Contains("Subject: Angebot Büromaterial", Eml("beispiel.de/max.muster/INBOX", 1))
        Dim logText As String = File.ReadAllText(Work & "/log/dv2kerio.log")
        Microsoft.VisualBasic.FileIO.FileSystem.CopyDirectory(Kerio, "/tmp/lastkerio", True)
        File.WriteAllText("/tmp/lastlog", logText & vbLf & Log & String.Join(vbLf, Directory.GetFiles(Kerio, "*", SearchOption.AllDirectories)))
        Assert.Contains("Migration abgeschlossen", logText)
        Assert.Contains("Abgeschlossen", Log)
    End Sub
End Class
