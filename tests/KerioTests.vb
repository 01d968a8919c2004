''' <summary>Kerio's configuration: read (Button201's steps), users.cfg and mailserver.cfg written.</summary>
Public Class KerioTests
    Inherits ProgramTest

    ''' <summary>
    ''' A users.cfg with one user holding two MailAddress entries, one group and one alias, with LF
    ''' line ends. The save tests compare against it byte for byte.
    ''' </summary>
    Private Const UsersCfg As String = "<config>" & vbLf &
        "<list name=""User"">" & vbLf & "  <listitem>" & vbLf &
        "    <variable name=""Name"">max.muster</variable>" & vbLf & "    <variable name=""Domain"">beispiel.de</variable>" & vbLf &
        "    <variable name=""Fullname"">Max Muster</variable>" & vbLf &
        "    <variable name=""MailAddress"">mm</variable>" & vbLf & "    <variable name=""MailAddress"">max</variable>" & vbLf &
        "  </listitem>" & vbLf & "</list>" & vbLf &
        "<list name=""Group"">" & vbLf & "  <listitem>Team</listitem>" & vbLf & "</list>" & vbLf &
        "<list name=""Alias"">" & vbLf & "  <listitem>old alias</listitem>" & vbLf & "</list>" & vbLf & "</config>" & vbLf

    Private Function KerioUsers() As DataTable
        Return Form.dtKerioUser
    End Function

    <Fact>
    Public Sub ReadKerioSettingsAndUsers()
        InstallKerio(KerioCfg("beispiel.de"), UsersCfg)
        Start()
        Assert.Equal("1", Run("ReadKerioCfg", "Misc", "PublicFoldersPerDomain"))
        Run("ReadKerioUser")
        Assert.Equal(1, KerioUsers.Rows.Count)
        ' Both MailAddress entries end up in one cell, joined by ";".
        Assert.Equal({"max.muster", "beispiel.de", "Max Muster", "mm;max"}, KerioUsers.Rows(0).ItemArray.Take(4).Select(Function(v) CStr(v)).ToArray())

        ' An export users.csv in the Kerio program folder: the addresses after the first one.
        File.WriteAllLines(Kerio & "/users.csv", {"Name;Fullname;3;4;5;6;7;8;Adressen;10",
                                                  "erika;Erika Eins;3;4;5;6;7;8;""erika@beispiel.de,ee@beispiel.de,eins@beispiel.de"";10",
                                                  "hans;Hans Zwei;3"})
        ' The export is ";"-separated, and its ninth field is a quoted, comma-separated address
        ' list. The first address is left out and the others are joined by ";". The export's rows
        ' replace those read from users.cfg, since row 0 is now the first export line.
        Run("ReadKerioUserExport")
        Assert.DoesNotContain("Fehler beim Lesen des Kerio Benutzerexports", Log)
        Assert.Equal({"erika", "beispiel.de", "Erika Eins", "ee@beispiel.de;eins@beispiel.de"}, KerioUsers.Rows(0).ItemArray.Take(4).Select(Function(v) CStr(v)).ToArray())
        ' A line with fewer fields has no addresses, not those of the line before.
        Assert.Equal({"hans", "beispiel.de", "Hans Zwei", ""}, KerioUsers.Rows(1).ItemArray.Take(4).Select(Function(v) CStr(v)).ToArray())

        ' A users.cfg line without its closing tag is an error, and the file is closed again.
        File.WriteAllText(Kerio & "/users.cfg", UsersCfg.Replace("Max Muster</variable>", "Max Muster"))
        Run("ReadKerioUser")
        Assert.Contains("Fehler beim Lesen der Kerio Benutzerdaten", Log)
        Assert.Equal("1", Run("ReadKerioCfg", "Misc", "PublicFoldersPerDomain"))
    End Sub

    <Fact>
    Public Sub ReadKerioCfgTakesTheKeyAfterItsSection()
        InstallKerio(KerioCfg("beispiel.de"))
        Start()
        ' StoreDir is returned as written in the file, here the store path below the Kerio folder.
        Assert.Equal(Kerio & "/store", Run("ReadKerioCfg", "Directories", "StoreDir"))
        ' The first line with the key after the section header counts, even in a later section.
        Assert.Equal("1", Run("ReadKerioCfg", "Domain", "PublicFoldersPerDomain"))
        ' A missing key and a missing mailserver.cfg both give an empty string rather than an
        ' error.
        Assert.Equal("", Run("ReadKerioCfg", "Misc", "Fehlt"))
        File.Delete(Kerio & "/mailserver.cfg")
        Assert.Equal("", Run("ReadKerioCfg", "Misc", "PublicFoldersPerDomain"))
    End Sub

    <Fact>
    Public Sub SaveKerioUserCfgReplacesOrKeepsTheLists()
        InstallKerio(KerioCfg("beispiel.de"), UsersCfg)
        Start()
        ' With CheckBox233 and CheckBox234 checked, the save replaces the user and alias lists,
        ' while the group list is kept.
        Form.CheckBox233.Checked = True
        Form.CheckBox234.Checked = True
        ' Renaming the first dtUser row shows that Fullname is taken from dtUser.
        CType(Member("dtUser"), DataTable).Rows(0)(1) = "Max Röth"
        Run("SaveKerioUserCfg")
        Dim written As String = File.ReadAllText(Kerio & "/users.cfg")
        Assert.Contains("<variable name=""Fullname"">Max Röth</variable>", written)
        Assert.Contains("<variable name=""Name"">max.muster</variable>", written)
        Assert.Contains("<variable name=""MailAddress"">mm</variable>", written)
        ' The description joins the Windows login and the David user id.
        Assert.Contains("<variable name=""Description"">Windows User: mmuster, David User: 00000001</variable>", written)
        ' The deleted user is not written.
        Assert.DoesNotContain("erika", written)
        Assert.Contains("<listitem>Team</listitem>", written)
        Assert.DoesNotContain("old alias", written)
        Assert.Contains("<list name=""Alias"">", written)
        ' The former file stays byte for byte as users_v1.cfg.
        Assert.Equal(UsersCfg, File.ReadAllText(Kerio & "/users_v1.cfg"))
        Assert.Contains("FN:Max Muster", File.ReadAllText(Kerio & "/store/mail/beispiel.de/max.muster/.personal"))

        Form.CheckBox233.Checked = False
        Form.CheckBox234.Checked = False
        File.WriteAllText(Kerio & "/users.cfg", UsersCfg)
        Run("SaveKerioUserCfg")
        ' Unchecked, the file keeps its content, only with CRLF in place of LF line ends.
        Assert.Equal(UsersCfg.Replace(vbLf, vbCrLf), File.ReadAllText(Kerio & "/users.cfg"))

        ' Without a users.cfg a new one, beside the program, holds the users and aliases.
        File.Delete(Kerio & "/users.cfg")
        Run("SaveKerioUserCfg")
        written = File.ReadAllText(Application.StartupPath & "/cfg/users.cfg")
        Assert.StartsWith("<config>", written)
        Assert.Contains("max.muster", written)
        Assert.Contains("<list name=""Alias"">", written)
    End Sub

    <Fact>
    Public Sub SaveKerioCfgWritesItsSectionsAndKeepsTheRest()
        InstallKerio(KerioCfg("beispiel.de"))
        Start()
        ' With CheckBox233 and CheckBox236 checked, the save replaces the lists and the relay. The
        ' domain chosen in ComboBox221 is written with Type 0 and the other with Type 1.
        Form.CheckBox233.Checked = True
        Form.CheckBox236.Checked = True
        Form.ComboBox221.SelectedItem = "beispiel.de"
        Run("SaveKerioCfg")
        Dim written As String = File.ReadAllText(Kerio & "/mailserver.cfg")
        Assert.Contains("<variable name=""BuiltInAdminEnabled"">1</variable>", written)
        Assert.Contains("<variable name=""AdminPort"">4040</variable>", written)
        ' Server and port match the dtGrab row, and ServerName and ServerPort match the
        ' dtSMTPRelay row read at the start.
        Assert.Contains("<variable name=""Server"">pop.provider.de</variable>" & vbCrLf & "    <variable name=""Port"">110</variable>", written)
        Assert.Contains("<variable name=""Domain"">beispiel.de</variable>" & vbCrLf & "    <variable name=""Type"">0</variable>", written)
        Assert.Contains("<variable name=""Domain"">beispiel.com</variable>" & vbCrLf & "    <variable name=""Type"">1</variable>", written)
        Assert.Contains("<variable name=""Desc"">POP3 Abholung</variable>", written)
        Assert.Contains("<variable name=""ServerName"">mail.provider.de</variable>" & vbCrLf & "  <variable name=""ServerPort"">587</variable>", written)
        Assert.Contains("<variable name=""AuthUser"">relay@beispiel.de</variable>", written)
        ' Kept belongs to the part of mailserver.cfg the save leaves alone.
        Assert.Contains("<variable name=""Kept"">1</variable>", written)
        For Each replaced In {"old pop3", "old domain", "old task", "old.relay"}
            Assert.DoesNotContain(replaced, written)
        Next
        Assert.True(File.Exists(Kerio & "/mailserver_v1.cfg"))

        ' Unchecked, the lists and the relay pass through unchanged.
        Form.CheckBox233.Checked = False
        Form.CheckBox236.Checked = False
        File.WriteAllText(Kerio & "/mailserver.cfg", KerioCfg("beispiel.de"))
        Run("SaveKerioCfg")
        written = File.ReadAllText(Kerio & "/mailserver.cfg")
        For Each kept In {"old pop3", "old domain", "old task", "old.relay"}
            Assert.Contains(kept, written)
        Next
        ' The second save backs up into mailserver_v2.cfg, so backups are numbered upward and none
        ' is overwritten.
        Assert.True(File.Exists(Kerio & "/mailserver_v2.cfg"))
    End Sub

    <Fact>
    Public Sub CfgFilePlaceAndBackupFile()
        InstallKerio(KerioCfg("beispiel.de"), UsersCfg)
        Start()
        ' CfgFilePlace joins the Kerio folder and the name, keeping the backslash. The file itself
        ' is left unchanged, and no users.cf! remains beside it.
        Assert.Equal(Kerio & "\users.cfg", Run("CfgFilePlace", "\users.cfg"))
        Assert.Equal(UsersCfg, File.ReadAllText(Kerio & "/users.cfg"))
        Assert.False(File.Exists(Kerio & "/users.cf!"))

        ' BackupFile moves the file to the next free _vN name and returns that path, or an empty
        ' string when there is no file.
        Assert.Equal(Kerio & "/users_v1.cfg", Run("BackupFile", Kerio & "/users.cfg"))
        File.WriteAllText(Kerio & "/users.cfg", UsersCfg)
        Assert.Equal(Kerio & "/users_v2.cfg", Run("BackupFile", Kerio & "/users.cfg"))
        Assert.False(File.Exists(Kerio & "/users.cfg"))
        Assert.Equal("", Run("BackupFile", Kerio & "/users.cfg"))

        ' Without a Kerio program folder the files go to the cfg folder beside the program.
        SetMember("KerioPrg", "")
        Assert.Equal(Application.StartupPath & "\cfg\users.cfg", Run("CfgFilePlace", "\users.cfg"))
        Assert.True(Directory.Exists(Application.StartupPath & "/cfg"))
    End Sub
End Class
