''' <summary>What the start reads of David's own files (ReadDvCfg), the user rules and the conversions.</summary>
Public Class DavidTests
    Inherits ProgramTest

    ''' <summary>A david.usr record: status byte, the id at bytes 6 to 9, the fields from byte 130.</summary>
    Private Shared Function UserRecord(ByVal deleted As Boolean, ByVal id As Integer, ByVal ParamArray fields As String()) As Byte()
        ' Builds the bytes in this order: the status (Chr(1) when deleted, Chr(0) otherwise), five
        ' NULs, the id as one character, then 124 NULs before the fields. The fields are joined
        ' with NUL separators, and 2048 goes to Record as the record's length. Each field starts
        ' with its tag character, for example Chr(1) & "nurlogin".
        Return Record(2048, If(deleted, Chr(1), Chr(0)), New String(Chr(0), 5), Chr(id), New String(Chr(0), 124), String.Join(Chr(0), fields))
    End Function

    ''' <summary>A record of tagged fields (tag character, value) after a header of the given length.</summary>
    Private Shared Function Tagged(ByVal size As Integer, ByVal header As String, ByVal ParamArray fields As String()) As Byte()
        Return Record(size, header, Chr(0), String.Join(Chr(0), fields))
    End Function

    ''' <summary>
    ''' Turns every row of the named DataTable member into one string with its cells joined by "|",
    ''' so a whole table can be compared in one Assert. Empty and DBNull cells give empty segments,
    ''' which is why the expected rows contain runs of "|".
    ''' </summary>
    Private Function Rows(ByVal table As String) As String()
        Return CType(Member(table), DataTable).Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray.Select(Function(v) v.ToString()))).ToArray()
    End Function

    <Fact>
    Public Sub ReadDvCfgReadsTheUsersAndDomains()
        Start()
        ' The last column tells the row kinds apart: U for the active user, D for the deleted one
        ' and S for the system user with id 00000000, which comes last. Several addresses of one
        ' user share a cell, joined by ";".
        Assert.Equal({"00000001|Max Muster|mmuster|max.muster@beispiel.de;mm@beispiel.de|Max Muster|MM|Buchhalter|+49 30 1234-99|+49 30 1234-10|+49 170 1234567|||||U",
                      "00000002|Erika Eins|eeins|erika.eins@beispiel.com|||||||||||D",
                      "00000000|David System|||||||||||||S"}, Rows("dtUser"))
        ' The system row counts in neither total.
        Assert.Equal(1, Form.GesamtUser)
        Assert.Equal(1, Form.GesamtUserDel)
        Assert.Equal({"beispiel.de", "beispiel.com"}, Form.ComboBox221.Items.Cast(Of String).ToArray())

        ' A file that can't be read is named in the log.
        Directory.Delete(Work & "/tmp")
        ' Directory.Delete without the recursive flag throws on a folder that isn't empty, so tmp
        ' must be empty after the first start.
        Restart()
        Assert.Contains("Fehler beim Lesen von DAVID.USR", Log)
    End Sub

    <Fact>
    Public Sub ReadDvCfgNamesUsersAndSkipsTemplatesAndUsersWithoutFolder()
        ' Only ids 3 to 5 get a folder under archive/user; id 6 has a record but no folder, which
        ' is the case the last assertion checks.
        For Each id In {"00000003", "00000004", "00000005"}
            Directory.CreateDirectory(Site & "/archive/user/" & id)
        Next
        File.WriteAllBytes(Site & "/code/david.usr", UserRecord(False, 3, Chr(1) & "nurlogin").
                           Concat(UserRecord(False, 4)).
                           Concat(UserRecord(False, 5, Chr(21) & "(User Template)")).
                           Concat(UserRecord(False, 6, Chr(21) & "Ohne Ordner")).ToArray())
        Start()
        ' A record with only a tag 1 field shows that value both as the name and in the next
        ' column.
        Assert.Contains("00000003|nurlogin|nurlogin||||||||||||U", Rows("dtUser"))
        ' A record without fields gets its id as the name.
        Assert.Contains("00000004|00000004|||||||||||||U", Rows("dtUser"))
        ' The tag 21 value "(User Template)" leaves the row in the table, with no name and marked
        ' D.
        Assert.Contains("00000005||||||||||||||D", Rows("dtUser"))
        Assert.DoesNotContain(Rows("dtUser"), Function(r) r.StartsWith("00000006"))
    End Sub

    <Fact>
    Public Sub ReadDvCfgReadsCollectionAccountsRelayAndSenders()
        ' A second collection account file, also listed in archive.dat. The expected dtGrab holds
        ' only the pop.provider.de account, so this one, with alt.provider.de, must not be taken
        ' over.
        File.WriteAllText(Site & "/archive/system/david/dvgrab/00000002", "Type: 2" & vbLf & vbLf & "[Account], STARTUP=1" & vbLf & "ServerName=alt.provider.de" & vbLf)
        File.AppendAllText(Site & "/archive/system/david/dvgrab/archive.dat", "00000002" & vbLf)
        Start()
        Assert.Equal({"pop.provider.de|110|info@beispiel.de|0|info|00000000|0"}, Rows("dtGrab"))
        Assert.Equal({"Grabbingserver|info@beispiel.de|service@beispiel.de"}, Rows("dtAlias"))
        Assert.Equal({"mail.provider.de|587|relay@beispiel.de"}, Rows("dtSMTPRelay"))
        Assert.Equal({"10.0.0.25"}, Rows("dtSMTPSender"))
    End Sub

    <Fact>
    Public Sub AliasesFromTheDistributionRulesBecomeKerioAliases()
        ' Targets are Windows paths below DvRoot. The last david.rdf record points to another
        ' server's archive instead and is expected to be dropped.
        Dim service As String = DvRoot & "\archive\service"
        ' A 25-character header. The second record swaps its first character for Chr(1), and that
        ' record is left out of the aliases.
        Dim header As String = New String("h"c, 25)
        ' Four distribution records: one kept, one marked by its header, one address without "@"
        ' and one with a foreign target. Only the first yields an alias.
        File.WriteAllBytes(Site & "/code/david.rdf", Tagged(900, header, Chr(1) & "vertrieb@beispiel.de", Chr(2) & "Vertrieb", Chr(3) & service).
                           Concat(Tagged(900, Chr(1) & header.Substring(1), Chr(1) & "geloescht@beispiel.de", Chr(3) & service)).
                           Concat(Tagged(900, header, Chr(1) & "ohne-at", Chr(3) & service)).
                           Concat(Tagged(900, header, Chr(1) & "fremd@beispiel.de", Chr(3) & "\\anderer\david\archive\service")).ToArray())
        Directory.CreateDirectory(Site & "/code/database")
        File.WriteAllBytes(Site & "/code/database/distrib.dat", Tagged(900, header, Chr(1) & "lager@beispiel.de", Chr(2) & "Lager", Chr(3) & service).
                           Concat(Tagged(900, header, Chr(1) & "alt@beispiel.de", Chr(2) & "Alt", Chr(3) & service)).ToArray())
        ' distrib.del marks the second list as deleted.
        File.WriteAllBytes(Site & "/code/database/distrib.del", {0, 1})
        Directory.CreateDirectory(Site & "/archive/common")
        ' A shared rule with kind byte 0, where the user rules below use 1. Here tag 2 holds the
        ' address and tag 1 the target, the reverse of the distribution records.
        File.WriteAllBytes(Site & "/archive/common/archive.urt", Tagged(725, Chr(0) & Chr(0) & "Anfragen" & New String(Chr(0), 128), Chr(2) & "anfrage@beispiel.de", Chr(1) & service))
        InstallKerio(KerioCfg("beispiel.de"))
        Start()
        ' Aliases come in source order: the collected address, then david.rdf, distrib.dat and the
        ' shared rules. The deleted entry, the one without "@", the one with a foreign target and
        ' the one marked in distrib.del are absent.
        Assert.Equal({"Grabbingserver|info@beispiel.de|service@beispiel.de",
                      "Vertrieb|vertrieb@beispiel.de|" & service,
                      "Lager|lager@beispiel.de|" & service,
                      "Anfragen|anfrage@beispiel.de|" & service}, Rows("dtAlias"))

        ' WaitForScan holds the test until the scan started by Button304 has ended, so
        ' CreateMigrationJob sees the scan's results.
        Run("ShowUserFolder")
        Run("Button304_Click", Nothing, EventArgs.Empty)
        WaitForScan()
        Run("CreateMigrationJob")
        Dim users As String = File.ReadAllText(Application.StartupPath & "/cfg/users.cfg")
        ' The left side keeps only the local part of the address. The service archive turns into
        ' the public folder Service of beispiel.de on the right, and the lines end in CRLF with a
        ' two-space indent.
        Assert.Contains("<variable name=""Lhs"">vertrieb</variable>" & vbCrLf & "  <variable name=""Rhs"">#public@beispiel.de/Service</variable>", users)
        Assert.Contains("<variable name=""Lhs"">anfrage</variable>", users)
    End Sub

    ''' <summary>A user rule of archive.urt: its kind (1), its name, then the tagged fields from character 139.</summary>
    Private Shared Function Rule(ByVal name As String, ByVal ParamArray fields As String()) As Byte()
        ' The header is Chr(0), the kind Chr(1), then the name padded with NULs to 136 characters,
        ' 138 in all. Tagged adds a NUL, so the fields begin at character 139. A name longer than
        ' 136 characters makes the padding count negative, and New String throws.
        Return Tagged(725, Chr(0) & Chr(1) & name & New String(Chr(0), 136 - name.Length), fields)
    End Function

    <Fact>
    Public Sub SieveRulesFromTheUsersInbox()
        Dim user As String = DvRoot & "\archive\user\00000001"
        ' The records in order are: a From address; a subject filed into a public folder; an
        ' all-zero 725-byte record; a From address plus a subject (tag 3); a subject by tag 4; a
        ' subject with quotes and a backslash; a rule into the trash; and one without a tag 1
        ' target.
        File.WriteAllBytes(Site & "/archive/user/00000001/in/archive.urt",
                           Rule("Lieferant", Chr(2) & "vertrieb@lieferant.de", Chr(1) & user & "\in\projekte").
                           Concat(Rule("Rechnungen", Chr(2) & "Rechnung", Chr(1) & DvRoot & "\archive\service")).
                           Concat(New Byte(724) {}).
                           Concat(Rule("Chef", Chr(2) & "chef@beispiel.de", Chr(3) & "Projekt", Chr(1) & user & "\in\projekte")).
                           Concat(Rule("Mahnung", Chr(4) & "Mahnung", Chr(1) & user & "\in\projekte")).
                           Concat(Rule("Zitat", Chr(2) & "Re: ""Angebot"" \ 2020", Chr(1) & user & "\in\projekte")).
                           Concat(Rule("Werbung", Chr(2) & "werbung@spam.de", Chr(1) & user & "\system\trash")).
                           Concat(Rule("Ohne Ziel", Chr(2) & "x@y.de")).ToArray())
        InstallKerio(KerioCfg("beispiel.de"))
        Start()
        Run("ShowUserFolder")
        Run("Button304_Click", Nothing, EventArgs.Empty)
        WaitForScan()
        Run("CreateMigrationJob")
        ' Here tag 2 values containing "@" become From tests and the others become Subject tests.
        ' user\in\projekte maps to INBOX/Eingang/Projekte, the service archive to Public
        ' Folders/Service and system\trash to Junk E-mail. The rule without a target leaves no
        ' block, and quotes and backslashes in values are escaped with a backslash.
        Assert.Equal({"#!1 Lieferant",
                      "if address :all :contains ""From"" ""vertrieb@lieferant.de"" {", "  fileinto ""INBOX/Eingang/Projekte"";", "  stop;", "}", "",
                      "#!1 Rechnungen",
                      "If header :contains ""Subject"" ""Rechnung"" {", "  fileinto ""Public Folders/Service"";", "  stop;", "}", "",
                      "#!1 Chef",
                      "if allof (address :all :contains ""From"" ""chef@beispiel.de"", header :contains ""Subject"" ""Projekt"") {", "  fileinto ""INBOX/Eingang/Projekte"";", "  stop;", "}", "",
                      "#!1 Mahnung",
                      "If header :contains ""Subject"" ""Mahnung"" {", "  fileinto ""INBOX/Eingang/Projekte"";", "  stop;", "}", "",
                      "#!1 Zitat",
                      "If header :contains ""Subject"" ""Re: \""Angebot\"" \\ 2020"" {", "  fileinto ""INBOX/Eingang/Projekte"";", "  stop;", "}", "",
                      "#!1 Werbung",
                      "if address :all :contains ""From"" ""werbung@spam.de"" {", "  fileinto ""Junk E-mail"";", "  stop;", "}", ""},
                     File.ReadAllLines(Kerio & "/store/mail/beispiel.de/max.muster/filter.siv"))
        ' The empty record is skipped with a notice, the rules after it stay.
        Assert.Contains("Fehler beim Lesen der Verteilregel 3 von User 00000001", Log)

        ' With one public folder for all domains the public target stays.
        Form.CheckBox231.Checked = True
        ' The scan and the job run again so the changed setting reaches the filter, which is then
        ' read anew.
        Run("Button304_Click", Nothing, EventArgs.Empty)
        WaitForScan()
        Run("CreateMigrationJob")
        Assert.Contains("  fileinto ""Public Folders/Service"";", File.ReadAllLines(Kerio & "/store/mail/beispiel.de/max.muster/filter.siv"))
    End Sub

    <Fact>
    Public Sub CalendarConversions()
        Start()
        ' 65 is 1 + 64: bit 1 gives SU and bit 64 gives SA, and no bit set gives an empty string.
        Assert.Equal("SU,SA", Run("CalWeekMask", 65))
        Assert.Equal("", Run("CalWeekMask", 0))
        ' 1530 minutes are 1440 (one day) plus 90, giving 1D1H30M. Parts that are zero are left
        ' out, so 120 gives 2H.
        Assert.Equal("1D1H30M", Run("CalAlarm", 1530.0))
        Assert.Equal("2H", Run("CalAlarm", 120.0))
        Assert.Equal("", Run("CalAlarm", 0.0))
        ' A German date with time becomes day, month name, year, time and offset. A date already
        ' in ISO form keeps that form and only gets the offset.
        Assert.Equal("03 Jul 2020 14:05:09 +0200", Run("NewDate", "03.07.2020 14:05:09"))
        Assert.Equal("2020-07-03 +0200", Run("NewDate", "2020-07-03"))
        ' A date alone yields yyyyMMdd, and with a time T and HHmmss are added. A day and month
        ' without leading zeros give an empty string.
        Assert.Equal("20200703", Run("emlDateTime", "03.07.2020"))
        Assert.Equal("20200703T140509", Run("emlDateTime", "03.07.2020 14:05:09"))
        Assert.Equal("", Run("emlDateTime", "3.7.2020"))
    End Sub

    <Fact>
    Public Sub NameConversions()
        Start()
        ' ü becomes &APw- in IMAP's modified UTF-7 and "&" becomes "&-". "/" is dropped, and
        ' U+263A becomes "_".
        Assert.Equal("Entw&APw-rfe &- Cox_", Run("ImapUTF7Encode", "Entwürfe & Co/x" & ChrW(&H263A)))
        ' Each UTF-8 byte of ü and ö shows as a Latin-1 character, and "&" turns into "&amp;".
        ' "<", "@" and ">" are dropped, and U+263A again becomes "_".
        Assert.Equal("MÃ¼ller &amp; SÃ¶hne xy_", Run("Text2UTF8", "Müller & Söhne <x@y>" & ChrW(&H263A)))
        ' A leading #number# prefix is cut off; a backslash inside the name and a trailing "#" are
        ' removed.
        Assert.Equal("Service", Run("TrimShowname", "#10#Service"))
        Assert.Equal("Inbox", Run("TrimShowname", "In\box#"))
    End Sub
End Class
