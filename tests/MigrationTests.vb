''' <summary>The migration: the job from the scanned archives, the .eml files, status.fld and the log.</summary>
Public Class MigrationTests
    Inherits ProgramTest

    ''' <summary>
    ''' A users.cfg with one list item, a user name and a domain; the domain matches
    ''' KerioCfg("beispiel.de"), so the read of the store's users finds exactly one user there. The
    ''' user folder that Eml reads below Mail is built from these two values.
    ''' </summary>
    Private Const Users As String = "<config>" & vbLf & "<list name=""User"">" & vbLf & "  <listitem>" & vbLf &
        "    <variable name=""Name"">max.muster</variable>" & vbLf & "    <variable name=""Domain"">beispiel.de</variable>" & vbLf &
        "  </listitem>" & vbLf & "</list>" & vbLf & "</config>" & vbLf

    ''' <summary>
    ''' Root of the mail store in the test's own Kerio folder. Paths go domain/user/folder, and each
    ''' message sits in that folder's "#msgs" subfolder. The trailing slash lets callers append
    ''' "beispiel.de/..." directly.
    ''' </summary>
    Private ReadOnly Mail As String = Kerio & "/store/mail/"

    ''' <summary>Start, Kerio's users, the user list and the scan: what precedes Button404.</summary>
    Private Sub PrepareMigration(ByVal ParamArray ini As String())
        ' The store is installed before Start, and the domain folder is created before it too, as
        ' in StartFindsKerioThroughTheRegistry, so the start finds both.
        InstallKerio(KerioCfg("beispiel.de"), Users)
        Directory.CreateDirectory(Mail & "beispiel.de")
        ' Start writes dv2kerio.ini only when lines are given; an empty ini array leaves the
        ' working folder without one.
        Start(ini)
        Run("ReadKerioUser")
        ' CheckBox242 is ticked before ShowUserFolder runs, and TabPage3 is added by hand because
        ' the tab control does not hold it at the start (ClickNRunStopsAtTheLicenceCheck sees two
        ' pages).
        Form.CheckBox242.Checked = True
        Run("ShowUserFolder")
        Form.TabControl1.TabPages.Add(Form.TabPage3)
        ' Button304_Click starts the background scan. WaitForScan must follow, or the data tables
        ' that CreateMigrationJob and Button404 use would still be empty or half filled.
        Run("Button304_Click", Nothing, EventArgs.Empty)
        WaitForScan()
    End Sub

    ''' <summary>MigrationJob for the given archives and target folders, after the start.</summary>
    Private Function Migrate(ByVal ParamArray jobs As String()) As String
        ' Reset drops the rows and columns of any job the program built, so the table holds only
        ' the rows given here. Arguments come in pairs of archive and target folder. For example,
        ' ("user\00000001\in", "beispiel.de\max.muster\INBOX") gives one row with Count 1. An odd
        ' count fails on jobs(i + 1).
        Dim job = CType(Member("dtMigrate"), DataTable)
        job.Reset()
        job.Columns.Add("DvArchive")
        job.Columns.Add("MailStore")
        job.Columns.Add("Count", GetType(Integer))
        For i As Integer = 0 To jobs.Length - 1 Step 2
            job.Rows.Add(jobs(i), jobs(i + 1), 1)
        Next
        Form.GesamtObj = 100
        Run("MigrationJob")
        ' The log is read as Windows-1252 so that umlauts such as in "übersprungen" match the
        ' asserted text.
        Return File.ReadAllText(Work & "/log/dv2kerio.log", Ansi)
    End Function

    ''' <summary>A message of the store, read in UTF-8 or in the given encoding.</summary>
    Private Function Eml(ByVal folder As String, ByVal number As Integer, Optional ByVal encoding As Text.Encoding = Nothing) As String
        ' The file name is the number as eight lower-case hex digits, so 1 gives "00000001.eml"
        ' and 10 gives "0000000a.eml". Without an encoding the file is read as UTF-8.
        Return File.ReadAllText(Mail & folder & "/#msgs/" & number.ToString("x8") & ".eml", If(encoding, Text.Encoding.UTF8))
    End Function

    ''' <summary>A file of the David site in base64, to be found in a message's joined lines.</summary>
    Private Function Base64(ByVal siteFile As String) As String
        ' Encodes the raw bytes of a site file. Callers remove vbCrLf from the message first,
        ' because the message body is split into lines and only the joined text holds the whole
        ' base64 run.
        Return Convert.ToBase64String(File.ReadAllBytes(Site & "/" & siteFile))
    End Function

    <Fact>
    Public Sub MigrationWritesTheArchivesIntoTheKerioStore()
        ' Adds a second contact whose Attachments line names a photo file the site does not have.
        ' The id is appended to archive.dat so that the migration lists and moves it.
        File.WriteAllText(Site & "/archive/user/00000001/address/00000002", "Type: 1" & vbLf & "StatusTime: 02.07.2020 12:00:00" & vbLf & "LastName: Ohnefoto" & vbLf & "Attachments: fehlt.png" & vbLf)
        File.AppendAllText(Site & "/archive/user/00000001/address/archive.dat", "00000002" & vbLf)
        PrepareMigration()
        ' Button404_Click runs the migration over the job that the scan built for every archive.
        Run("Button404_Click", Nothing, EventArgs.Empty)
        Dim box As String = "beispiel.de/max.muster/"
        Assert.Contains("Subject: Angebot Büromaterial", Eml(box & "INBOX", 1))
        Assert.Contains("filename=""angebot.txt""", Eml(box & "INBOX", 1))
        Assert.Contains(Base64("archive/user/00000001/in/00000001.$00"), Eml(box & "INBOX", 1).Replace(vbCrLf, ""))
        Assert.Contains("Content-Type: image/tiff", Eml(box & "INBOX", 2))
        Assert.Contains("Content-Type: audio/wav", Eml(box & "INBOX", 3))
        Assert.Contains("Subject: Bestellung Büromaterial", Eml(box & "Sent Items", 1))
        Assert.Contains("FN:Dr. Erika M. Mustermann", Eml(box & "Contacts", 1))
        Assert.Contains("CATEGORIES:Kunde;Privat;VIP", Eml(box & "Contacts", 1))
        Assert.Contains("Content-Type: image/png; name=""foto.png""", Eml(box & "Contacts", 1))
        ' A contact whose photo file is missing gets an empty photo, not the one before.
        Assert.Contains("FN:Ohnefoto", Eml(box & "Contacts", 2))
        Assert.DoesNotContain(Base64("archive/user/00000001/address/00000001.$00"), Eml(box & "Contacts", 2).Replace(vbCrLf, ""))
        Assert.Contains("SUMMARY:Teambesprechung", Eml(box & "Calendar", 1))
        Assert.Contains("STATUS:IN-PROCESS", Eml(box & "Tasks", 1))
        Assert.Contains("Subject: Entwurf Rundschreiben", Eml(box & "Drafts", 1))
        Assert.Contains("Subject: Urlaubsplanung", Eml(box & "Privat", 1))
        Assert.Contains("Subject: Willkommen", Eml("beispiel.de/#public/Benutzer/Erika Eins/INBOX", 1))
        ' The packed archives: the contact in Windows-1252, as it declares, and the side files.
        Dim contact As String = Eml("beispiel.de/#public/Benutzer/Erika Eins/Contacts", 1, Ansi)
        Assert.Contains("charset=""iso-8859-1""", contact)
        Assert.Contains("FN:Petra Säger", contact)
        Assert.Contains(Base64("packed/user/00000002/address/00000001.$00"), contact.Replace(vbCrLf, ""))
        Assert.Contains("Subject: Anfrage Lieferzeit", Eml("beispiel.de/#public/Service", 1))
        Assert.Contains(Base64("packed/service/00000001.$00"), Eml("beispiel.de/#public/Service", 1).Replace(vbCrLf, ""))
        Assert.Contains(Base64("packed/service/00000002.001"), Eml("beispiel.de/#public/Service", 2))
        ' The contacts folder's status.fld starts with the "T" line and ends with the folder class
        ' line and a CRLF, the same line order that StatusFldIsPatchedInAStoreInUse writes by
        ' hand.
        Assert.StartsWith("T1", File.ReadAllText(Mail & box & "Contacts/status.fld"))
        Assert.EndsWith("WIPF.Contact" & vbCrLf, File.ReadAllText(Mail & box & "Contacts/status.fld"))
        Dim logText As String = File.ReadAllText(Work & "/log/dv2kerio.log", Ansi)
        ' An error-log entry of the in archive is not moved but counted as filtered, with the
        ' archive id and its text in the log line.
        Assert.Contains("Filter: David Errorlog Eintrag übersprungen, user\00000001\in,Zustellung fehlgeschlagen", logText)
        Assert.Contains("Migration abgeschlossen", logText)
        ' Log is the main form's RichTextBox text; the run ends it with "Abgeschlossen" and two
        ' LF.
        Assert.EndsWith("Abgeschlossen" & vbLf & vbLf, Log)
        Assert.True(Form.Button501.Enabled)
    End Sub

    <Fact>
    Public Sub MigrationJobChoosesTheTargetFolders()
        ' A subfolder whose archive.inf gives "DisplayName: Intern" gets a target folder of that
        ' display name (checked below).
        Directory.CreateDirectory(Site & "/archive/user/00000001/intern")
        File.WriteAllText(Site & "/archive/user/00000001/intern/archive.inf", "DisplayName: Intern" & vbLf)
        PrepareMigration()
        Run("CreateMigrationJob")
        ' Rows are grouped by archive id and the first target of each group is kept. A duplicated
        ' archive therefore maps to its first row instead of making ToDictionary throw.
        Dim job = CType(Member("dtMigrate"), DataTable).Rows.Cast(Of DataRow).GroupBy(Function(r) CStr(r(0))).ToDictionary(Function(g) g.Key, Function(g) CStr(g.First()(1)))
        Dim box As String = "beispiel.de\max.muster\"
        Assert.Equal(box & "INBOX", job("user\00000001\in"))
        Assert.Equal(box & "Sent Items", job("user\00000001\out"))
        Assert.Equal(box & "Contacts", job("user\00000001\address"))
        Assert.Equal(box & "Calendar", job("user\00000001\cal"))
        Assert.Equal(box & "Tasks", job("user\00000001\todo"))
        Assert.Equal(box & "Drafts", job("user\00000001\system\drafts"))
        Assert.Equal(box & "Privat", job("user\00000001\privat"))
        Assert.Equal(box & "Intern", job("user\00000001\intern"))
        ' The second user of the site has no store user of its own, so its archives go under
        ' #public\Benutzer\ with the user's display name.
        Assert.Equal("beispiel.de\#public\Benutzer\Erika Eins\INBOX", job("user\00000002\in"))
        Assert.Equal("beispiel.de\#public\Service", job("service"))

        ' One public folder for all domains; a user without addresses matches no Kerio user.
        Form.CheckBox231.Checked = True
        CType(Member("dtUser"), DataTable).Rows(1)(3) = ""
        ' The user change and the option take effect only through a new scan, so the scan runs and
        ' is awaited again before the job is rebuilt.
        Run("Button304_Click", Nothing, EventArgs.Empty)
        WaitForScan()
        Run("CreateMigrationJob")
        ' With one public folder for all domains, the public targets lose the domain prefix:
        ' "#public\Service" rather than "beispiel.de\#public\Service".
        Assert.Contains(CType(Member("dtMigrate"), DataTable).Rows.Cast(Of DataRow), Function(r) r(0) = "service" AndAlso r(1) = "#public\Service")
        Assert.Contains(CType(Member("dtMigrate"), DataTable).Rows.Cast(Of DataRow), Function(r) r(0) = "user\00000002\in" AndAlso r(1) = "#public\Benutzer\Erika Eins\INBOX")
    End Sub

    <Fact>
    Public Sub StatusFldIsPatchedInAStoreInUse()
        Dim inbox As String = Mail & "beispiel.de/max.muster/INBOX"
        Directory.CreateDirectory(inbox & "/#msgs")
        ' A folder already in use: a status.fld with six lines and an index.fld. Only the "U" and
        ' "M" lines are expected to change.
        File.WriteAllLines(inbox & "/status.fld", {"T0", "guid", "V5f000000", "U0000000a", "M5", "WIPF.Note"})
        File.WriteAllText(inbox & "/index.fld", "index")
        InstallKerio(KerioCfg("beispiel.de"), Users)
        Start()
        ' CheckBox232 follows the ini's EmptyMailstore option (see StartTests). Unticked, the
        ' store's existing content stays in place.
        Form.CheckBox232.Checked = False
        Migrate("user\00000001\in", "beispiel.de\max.muster\INBOX")
        ' Three messages are added, so "M5" becomes "M8". "U" rises from hex a to hex e, and the
        ' first new message takes the old "U" value, 0x0a = 10, as the next assert shows. The
        ' other lines stay unchanged.
        Assert.Equal({"T0", "guid", "V5f000000", "U0000000e", "M8", "WIPF.Note"}, File.ReadAllLines(inbox & "/status.fld"))
        Assert.Contains("Subject: Angebot Büromaterial", Eml("beispiel.de/max.muster/INBOX", 10))
        ' The index file is moved aside as index.bad rather than kept beside the changed
        ' status.fld.
        Assert.True(File.Exists(inbox & "/index.bad"))
        Assert.False(File.Exists(inbox & "/index.fld"))
    End Sub

    <Fact>
    Public Sub FilterSkipsEntriesFromOtherArchives()
        ' Lists entries that belong to the cal and service archives in the in archive's
        ' archive.dat. The filter skips each one and logs it with the entry's subject.
        File.AppendAllText(Site & "/archive/user/00000001/in/archive.dat", "user\00000001\cal\00000001" & vbLf & "service\00000001" & vbLf)
        InstallKerio(KerioCfg("beispiel.de"), Users)
        Start()
        Dim logText As String = Migrate("user\00000001\in", "beispiel.de\max.muster\INBOX")
        Assert.Contains("Filter: David Wiedervorlage Eintrag übersprungen, user\00000001\in,Teambesprechung", logText)
        Assert.Contains("Filter: David Verknüpfung übersprungen, user\00000001\in,Anfrage Lieferzeit", logText)
        ' Three filtered: the two added entries plus the in archive's error-log entry seen in the
        ' first test.
        Assert.Contains("3 Filter, 0 Fehler", logText)

        ' The Filter field is set directly on the form. Migrate resets the job table, so the
        ' second run covers the same archive with the added entries now migrated.
        SetMember("Filter", False)
        logText = Migrate("user\00000001\in", "beispiel.de\max.muster\INBOX")
        Assert.Contains("0 Filter, 0 Fehler", logText)
        Assert.Contains("SUMMARY:Teambesprechung", Eml("beispiel.de/max.muster/INBOX", 5))
    End Sub

    <Fact>
    Public Sub FolderTooDeepIsAnError()
        InstallKerio(KerioCfg("beispiel.de"), Users)
        Start()
        ' The store path gets 220 extra characters, so the target folder path runs too deep. The
        ' run logs the depth error and counts it instead of writing the message.
        SetMember("KerioMail", Kerio & "/" & New String("x"c, 220))
        Dim logText As String = Migrate("user\00000001\in", "beispiel.de\max.muster\INBOX")
        Assert.Contains("Fehler Verzeichnistiefe", logText)
        Assert.Contains("1 Fehler", logText)
    End Sub

    <Theory>
    <InlineData("RecurrenceType: 4|RecurrenceSubType: 1|Instance: 1|DayOfWeek: 2|MonthOfYear: 2", "FREQ=YEARLY;UNTIL=20201231T000000;BYSETPOS=2;BYDAY=TU;BYMONTH=3;WKST=MO")>
    <InlineData("RecurrenceType: 4|RecurrenceSubType: 0|MonthOfYear: 2|DayOfMonth: 15", "FREQ=YEARLY;UNTIL=20201231T000000;BYMONTH=3;BYMONTHDAY=15")>
    <InlineData("RecurrenceType: 3|RecurrenceSubType: 1|Interval: 2|DayOfWeek: 5|Instance: 0", "FREQ=MONTHLY;UNTIL=20201231T000000;INTERVAL=2;BYDAY=FR;BYSETPOS=1")>
    <InlineData("RecurrenceType: 3|RecurrenceSubType: 0|Interval: 1|DayOfMonth: 1", "FREQ=MONTHLY;UNTIL=20201231T000000;INTERVAL=1;BYMONTHDAY=1")>
    <InlineData("RecurrenceType: 2|RecurrenceSubType: 0|Interval: 1|DayOfWeekMask: 42", "FREQ=WEEKLY;UNTIL=20201231T000000;INTERVAL=1;BYDAY=MO,WE,FR;WKST=MO")>
    <InlineData("RecurrenceType: 1|RecurrenceSubType: 1|DayOfWeekMask: 62", "FREQ=DAILY;UNTIL=20201231T000000;BYDAY=MO,TU,WE,TH,FR;WKST=MO")>
    <InlineData("RecurrenceType: 1|RecurrenceSubType: 0|Interval: 3|EndDate: -", "FREQ=DAILY;INTERVAL=3")>
    <InlineData("RecurrenceType: 9|RecurrenceSubType: 9", Nothing)>
    Public Sub CalendarRecurrenceBecomesAnRRule(ByVal pattern As String, ByVal rule As String)
        ' The header already has "EndDate: 31.12.2020"; the "|"-separated pattern becomes extra LF
        ' lines after it. A pattern line "EndDate: -" therefore comes later and gives a rule
        ' without UNTIL, as the daily case with INTERVAL=3 expects.
        File.WriteAllText(Site & "/archive/user/00000001/cal/00000001",
                          "Type: 7" & vbLf & "Subject: Termin" & vbLf & "StatusTime: 01.07.2020 08:00:00" & vbLf & "SendTime: 06.07.2020 09:00:00" & vbLf & "IsRecurring: 1" & vbLf &
                          "EndDate: 31.12.2020" & vbLf & pattern.Replace("|", vbLf) & vbLf)
        InstallKerio(KerioCfg("beispiel.de"), Users)
        Start()
        Dim logText As String = Migrate("user\00000001\cal", "beispiel.de\max.muster\Calendar")
        ' Keeps only the RRULE lines of the CRLF-separated event. A known pattern yields exactly
        ' one; RecurrenceType 9 yields none and an error line in the log.
        Dim rules = Eml("beispiel.de/max.muster/Calendar", 1).Split({vbCrLf}, StringSplitOptions.None).Where(Function(l) l.StartsWith("RRULE:")).ToArray()
        If rule Is Nothing Then
            Assert.Empty(rules)
            Assert.Contains("Fehler Calendar (unbekannter RecurringType), 99", logText)
        Else
            Assert.Equal({"RRULE:" & rule}, rules)
        End If
    End Sub

    <Fact>
    Public Sub CalendarFromDavidWithICal()
        InstallKerio(KerioCfg("beispiel.de"), Users)
        ' "iCal=tobit" is lower case here and "TOBIT" in OptionsComeFromTheIni; both turn the
        ' option on. The entry is then written as a VCALENDAR.
        Start("[Common]", "iCal=tobit")
        Migrate("user\00000001\cal", "beispiel.de\max.muster\Calendar")
        Dim calendar As String = Eml("beispiel.de/max.muster/Calendar", 1)
        Assert.StartsWith("BEGIN:VCALENDAR", calendar)
        Assert.Contains("DTSTART:20200706T090000", calendar)
        Assert.Contains("SUMMARY:Teambesprechung", calendar)
    End Sub

    <Fact>
    Public Sub FaxesOfAPackedArchiveGetTheirImagesThroughTheTempArchive()
        ' A third fax copies the header of the second and gets its own packed .001 and .0tn files.
        ' Its id is appended to archive.dat so that the run lists it.
        File.Copy(Site & "/archive/service/00000002", Site & "/archive/service/00000003")
        File.WriteAllBytes(Site & "/packed/service/00000003.001", {73, 73, 42, 0, 3})
        File.WriteAllBytes(Site & "/packed/service/00000003.0tn", {0})
        File.AppendAllText(Site & "/archive/service/archive.dat", "00000003" & vbLf)
        InstallKerio(KerioCfg("beispiel.de"), Users)
        Start()
        Dim logText As String = Migrate("service", "beispiel.de\#public\Service")
        Assert.Contains(Base64("packed/service/00000002.001"), Eml("beispiel.de/#public/Service", 2))
        Assert.Contains(Base64("packed/service/00000003.001"), Eml("beispiel.de/#public/Service", 3))
        Assert.Contains("0 Fehler", logText)
        ' The temporary "$dv2kerio$" archive below archive is gone after the run.
        Assert.False(Directory.Exists(Site & "/archive/$dv2kerio$"))
    End Sub

    <Fact>
    Public Sub FaxAttachedAsPdfWithTiff2Pdf()
        ' The links are made in the current directory, which the base class set to the working
        ' folder, and they go with Root when the test is disposed.
        System.Diagnostics.Process.Start("ln", "-s " & Stubs & "/tiff2pdf.exe tiff2pdf.exe").WaitForExit()
        ' Where Windows runs tiff2pdf.exe for ".\tiff2pdf", Mono checks for that very name, then runs ./tiff2pdf.
        System.Diagnostics.Process.Start("ln", "-s tiff2pdf.exe "".\tiff2pdf""").WaitForExit()
        System.Diagnostics.Process.Start("ln", "-s tiff2pdf.exe tiff2pdf").WaitForExit()
        InstallKerio(KerioCfg("beispiel.de"), Users)
        Start()
        Migrate("user\00000001\in", "beispiel.de\max.muster\INBOX")
        Dim fax As String = Eml("beispiel.de/max.muster/INBOX", 2)
        Assert.Contains("Content-Type: application/pdf", fax)
        Assert.Contains("Filename = telefax.pdf;", fax)
        Assert.Contains("JVBERi0", fax)
        ' The PDF made in the working folder's tmp folder is removed once it is attached.
        Assert.False(File.Exists(Work & "/tmp/telefax.pdf"))
    End Sub
End Class
