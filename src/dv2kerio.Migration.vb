Imports System.IO

Partial Public Class dv2kerio
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Copies each archive listed in dtMigrate into a Kerio folder below KerioMail, writing one
    ''' numbered .eml file per item and then the folder's status.fld. VB file number 1 stays open as
    ''' the run log from start to end. Number 2, and number 3 while status.fld is patched, is opened
    ''' and closed around each single file, so every path back into the item loop has to leave
    ''' number 2 closed before the next FileOpen on it. Problems with single items are counted in
    ''' Fehler or FilterT and collected in FehlerInfo or FilterInfo for the closing summary.
    ''' </summary>
    Private Sub MigrationJob()
        ' With no selected rows, nothing is done and no log is written.
        If dtMigrate.Rows.Count > 0 Then
            ' The API object is created late-bound from its ProgID. This call and the Logon below
            ' sit outside any Try, so a failure here leaves the method before the log file is
            ' opened.
            Dim dvApp As DvApi32.IApplication = CreateObject("DVOBJAPILib.DvISEAPI")
            ' dvAuthStr, dvUsername and dvPassword come from the load step. With ClientAuth on
            ' they are "AUTH" and two empty strings, and otherwise "NOAUTH" with the ini
            ' credentials. The returned account is the one object used below to open archives by
            ' path.
            Dim dvAcc As DvApi32.Account = dvApp.Logon(TextBox211.Text, dvUsername, dvPassword, "", "", dvAuthStr)
            Dim DvArchive As DvApi32.Archive
            Dim DvMessageItems As DvApi32.MessageItems
            Dim DvMessageItem As DvApi32.MessageItem2
            ' Set for each fax to the ".001" file or to .\tmp\telefax.tif, and left empty when
            ' neither source is found.
            Dim DvTelefaxFileName As String
            Dim DvFields As DvApi32.Fields
            Dim emlPathFileName As String
            Dim emlLine As String
            Dim DvText As String
            ' StatusTime of the current item or contact. It feeds the Date header and, after the
            ' item, the timestamp given to the written file.
            Dim emlDate As Date
            ' Folder kind for the T and WIPF lines of status.fld. The values 4, 6 and 10 select
            ' contact, appointment and task, and any other value writes a note folder.
            Dim DvDisplayType As Integer
            Dim DvDisplayName As String
            ' True only between the type check of an address entry and the end of that contact's
            ' export.
            Dim WriteAdr As Boolean
            ' First file number of the current archive, either read as hex from the U line of
            ' status.fld or set to 1.
            Dim emlUID As Integer
            ' Message count carried into the M line. It starts from the old M value or 0 and is
            ' lowered once for every index that produced no message.
            Dim emlMID As Integer
            Dim FolderTime As Integer
            ' Zero-based item index, used for DvMessageItems, for the AddressBook and for the
            ' progress value.
            Dim Counter As Integer
            ' Offset added to emlUID for the file name. It equals Counter except in test mode, and
            ' it is -1 after an empty archive.
            Dim CounterVar As Integer
            ' Marks a filtered item, so the file date step at the end of the loop is left out for
            ' it.
            Dim Skipped As Boolean
            Dim CalItem As DvApi32.CalendarItem
            Dim UnknownType As Boolean
            Dim DvLine As String
            Dim DvLineVar As String
            Dim DvLineSub As String
            Dim KerioFolder As String
            Dim DvArchiveID As String
            Dim AddressBook As DvApi32.AddressBook
            Dim AddressItem As DvApi32.AddressItem
            ' These local counters start at 0 on each call, while FehlerInfo and FilterInfo are
            ' form fields that get their heading line at load and are only appended to here.
            Dim Fehler As Integer
            Dim FehlerText As String
            Dim FilterText As String
            ' Number of skipped items: foreign archive entries and empty contact files.
            Dim FilterT As Integer
            Dim CounterPictVar As Integer
            Dim AnhangName As String
            Dim AnhangBoundary As String
            ' If the setup fails before the first assignment, this stays Nothing. The packed-fax
            ' branch then fails into its own error handler, and the final Delete fails into an
            ' empty Catch.
            Dim DvArchiveTemp As DvApi32.Archive = Nothing
            Dim DvTempFileName As String
            Dim MailItemFileName As String
            ' User count, printed only in the summary line.
            Dim DvGesamt As Integer
            ' Progress value handed to ShowStatus. It keeps rising across archives instead of
            ' restarting for each archive.
            Dim DvGesamtObj As Integer
            Dim DvVCardID As String
            ' Shared byte buffer for fax images, voice files and contact photos. Each use assigns
            ' it before encoding.
            Dim buffer As Byte() = Nothing

            ' DvGesamt is the user count for the summary line; deleted users are added only when
            ' CheckBox242 is checked.
            DvGesamt = GesamtUser
            If CheckBox242.Checked = True Then
                DvGesamt = DvGesamt + GesamtUserDel
            End If

            ' All VB file numbers are closed first so that 1 (log), 2 and 3 (item and status
            ' files) are free.
            FileClose()
            ' The load step creates the log directory only in debug mode, so it is made here when
            ' missing, because file 1 is opened inside it.
            If Not Directory.Exists(Application.StartupPath & "\log") Then
                Directory.CreateDirectory(Application.StartupPath & "\log")
            End If

            ' File 1 stays open as the log for the whole run, and Output mode replaces the log of
            ' any previous run.
            FileOpen(1, ".\log\dv2kerio.log", OpenMode.Output)
            ' The header records the product name of the account's server and the start time, and
            ' the end of the method prints a matching finish line and time.
            PrintLine(1, "Start der Migration von " & Trim(dvAcc.ProductName))
            PrintLine(1, Now)
            PrintLine(1, "")
            ' From here on, lines for single items use WriteLine, which writes comma-separated
            ' fields with strings in quotes. Header and summary lines use PrintLine and stay
            ' unquoted.
            PrintLine(1, "Beginn der Einzelaufstellung der migrierten Objekte")

            ' One Try covers both creating and opening the scratch archive, so either failure
            ' leads to the same log line and the run goes on.
            Try

                ' $dv2kerio$ is a scratch archive for packed faxes. If it cannot be created, this
                ' is only logged, and packed faxes fail one by one later.
                If Not Directory.Exists(DvRoot & "\archive\" & "$dv2kerio$") Then
                    ' CreateArchive is called on the parent archive object, so the parent is
                    ' opened first by its path.
                    DvArchiveTemp = dvAcc.ArchiveFromID(DvRoot & "\archive")
                    DvArchiveTemp.CreateArchive("$dv2kerio${$dv2kerio$}")
                End If
                ' The archive is opened by path whether it was just created or was left over from
                ' an earlier run.
                DvArchiveTemp = dvAcc.ArchiveFromID(DvRoot & "\archive\$dv2kerio$")

            Catch ex As Exception

                ' If CreateArchive fails after the parent was opened, DvArchiveTemp still holds
                ' the parent archive. The packed-fax branch copies only when FullPath equals
                ' "$dv2kerio$".
                PrintLine(1, "Fehler bei Anlegen des temporären Archives $dv2kerio$ im David Server")

            End Try

            ' Each row is handled on its own: its folder, numbering and status.fld are processed
            ' in turn. Only DvGesamtObj, the error and filter counters and the scratch archive
            ' carry over to the next row.
            For Each Dvrow As Object In dtMigrate.Rows

                ' Column 0 is the archive id below "\archive", column 1 is the target folder below
                ' "\mail".
                DvArchiveID = Dvrow(0)
                KerioFolder = Dvrow(1)

                ' 13 is the length of "\mail\" (6) plus "\#msgs\" (7). A folder that fails this
                ' check gets only a depth error, and none of its items are exported.
                If Len(KerioMail) + Len(KerioFolder) + 13 <= 248 Then ' + "\mail\" + "\#msgs\" + lfdNummer + ".eml"

                    'Rückverfolgen und Verzeichnisse anlegen falls erforderlich
                    If Directory.Exists(KerioMail & "\mail\" & KerioFolder) = False Then
                        ' A new target folder gets its "#assoc" and "#msgs" subfolders. Its own
                        ' status.fld is written after the items.
                        Directory.CreateDirectory(KerioMail & "\mail\" & KerioFolder)
                        Directory.CreateDirectory(KerioMail & "\mail\" & KerioFolder & "\#assoc")
                        ' #msgs receives the numbered .eml files written below.
                        Directory.CreateDirectory(KerioMail & "\mail\" & KerioFolder & "\#msgs")

                        ' Public user folders also need their two parent levels set up as folders
                        ' with a status.fld.
                        If InStr(LCase(KerioFolder), "#public\benutzer\") <> 0 Then
                            ' "#public\benutzer\" is 17 characters, so taking InStr + 15
                            ' characters keeps the prefix up to "#public\benutzer" without the
                            ' trailing backslash. For example, "#public\Benutzer\Team\Inbox" gives
                            ' "#public\Benutzer". Only the search is lowercased; the slice keeps
                            ' the original case.
                            DvLineVar = Mid(KerioFolder, 1, InStr(LCase(KerioFolder), "#public\benutzer\") + 15)
                            ' The test is on #msgs, not on the folder itself, so a parent folder
                            ' that exists without #msgs still gets both subfolders and a new
                            ' status.fld.
                            If Directory.Exists(KerioMail & "\mail\" & DvLineVar & "\#msgs") = False Then
                                Directory.CreateDirectory(KerioMail & "\mail\" & DvLineVar & "\#assoc")
                                Directory.CreateDirectory(KerioMail & "\mail\" & DvLineVar & "\#msgs")

                                ' Output mode creates or replaces the file. The lines are, in
                                ' order, the folder kind T, a new GUID, the V time, the next
                                ' number U, the message count M and the WIPF class, the same order
                                ' the end of each archive writes.
                                FileOpen(2, KerioMail & "\mail\" & DvLineVar & "\status.fld", OpenMode.Output)
                                ' T0 with WIPF.Note is the same pair the end of each archive
                                ' writes for plain mail folders.
                                PrintLine(2, "T0")
                                ' A fresh GUID per file, so each parent folder created here gets
                                ' its own id.
                                PrintLine(2, Guid.NewGuid.ToString)
                                ' V is the folder's creation time in UTC seconds since 1970, as 8
                                ' hex digits. For example, 1500000000 seconds is written as
                                ' "V59682f00". A new parent folder starts with U00000001 and M0.
                                FolderTime = CInt((Directory.GetCreationTime(KerioMail & "\" & "mail" & "\" & DvLineVar).ToUniversalTime - New DateTime(1970, 1, 1, 0, 0, 0)).TotalSeconds())
                                PrintLine(2, "V" & Strings.Right("00000000" & Convert.ToString(FolderTime, 16), 8))
                                ' U00000001 matches the emlUID of 1 used when a folder has no
                                ' status.fld, and M0 means the parent holds no messages yet.
                                PrintLine(2, "U" & "00000001")
                                PrintLine(2, "M0")
                                PrintLine(2, "WIPF.Note")
                                ' Number 2 must be free again before the next FileOpen on it.
                                FileClose(2)
                            End If

                            ' Skipping Len(DvLineVar) + 1 characters passes the backslash, and the
                            ' cut at the next backslash keeps one folder level. For example,
                            ' "#public\Benutzer\Team\Inbox" becomes "#public\Benutzer\Team". Both
                            ' parent levels get their own status.fld if they have none yet.
                            DvLineSub = Mid(KerioFolder, Len(DvLineVar) + 2)
                            ' A folder one level below the prefix has no further backslash.
                            ' "#public\Benutzer\Team" leaves "Team", so DvLineSub equals
                            ' KerioFolder, whose #msgs was just created. No status.fld is written
                            ' here for it; the end of the archive writes that one.
                            If InStr(DvLineSub, "\") <> 0 Then
                                DvLineSub = Mid(DvLineSub, 1, InStr(DvLineSub, "\") - 1)
                            End If
                            ' DvLineSub becomes a full path below the mail folder again: the
                            ' prefix plus one level.
                            DvLineSub = DvLineVar & "\" & DvLineSub

                            If Directory.Exists(KerioMail & "\mail\" & DvLineSub & "\#msgs") = False Then
                                Directory.CreateDirectory(KerioMail & "\mail\" & DvLineSub & "\#assoc")
                                Directory.CreateDirectory(KerioMail & "\mail\" & DvLineSub & "\#msgs")

                                FileOpen(2, KerioMail & "\mail\" & DvLineSub & "\status.fld", OpenMode.Output)
                                PrintLine(2, "T0")
                                PrintLine(2, Guid.NewGuid.ToString)
                                ' This uses the same V, U and M layout as the parent folder's
                                ' status.fld above.
                                FolderTime = CInt((Directory.GetCreationTime(KerioMail & "\" & "mail" & "\" & DvLineSub).ToUniversalTime - New DateTime(1970, 1, 1, 0, 0, 0)).TotalSeconds())
                                PrintLine(2, "V" & Strings.Right("00000000" & Convert.ToString(FolderTime, 16), 8))
                                PrintLine(2, "U" & "00000001")
                                PrintLine(2, "M0")
                                PrintLine(2, "WIPF.Note")
                                FileClose(2)
                            End If

                        End If

                    End If

                    'status.fld aus dem Kerio-Mailverzeichnis auslesen
                    If CheckBox232.Checked = False And File.Exists(KerioMail & "\mail\" & KerioFolder & "\status.fld") Then
                        ' CheckBox232 is checked at load, so by default numbering restarts.
                        ' Unchecking it makes the run continue after the messages already in an
                        ' existing folder.
                        FileOpen(2, KerioMail & "\mail\" & KerioFolder & "\status.fld", OpenMode.Input)
                        ' Lines other than U and M are ignored. If one of them is missing, that
                        ' variable keeps its value from the previous row, or 0 on the first row.
                        While Not EOF(2)
                            DvText = LineInput(2)
                            If Mid(DvText, 1, 1) = "U" Then
                                ' The U value is stored as hex and converted through the "&H"
                                ' prefix, while M is read as a decimal number. For example,
                                ' "U0000001a" gives 26.
                                emlUID = "&H" & Mid(DvText, 2)
                            ElseIf Mid(DvText, 1, 1) = "M" Then
                                emlMID = Mid(DvText, 2)
                            End If
                        End While
                        ' Closed before the items are written, since each .eml opens number 2.
                        FileClose(2)
                    Else
                        ' When CheckBox232 is checked or no status.fld exists, numbering restarts
                        ' at 1. Existing .eml files with the same numbers are then overwritten,
                        ' because file 2 is opened in Output mode.
                        emlUID = 1
                        emlMID = 0
                    End If

                    ' The archive path is DvRoot\archive followed by the row's archive id, the
                    ' same prefix the filter below compares item file names against.
                    DvArchive = dvAcc.ArchiveFromID(DvRoot & "\archive\" & DvArchiveID)

                    ' DisplayName is used only for the status display.
                    DvDisplayName = DvArchive.DisplayName

                    DvDisplayType = DvArchive.DisplayType
                    ' Mid from character 14 only matches when exactly 8 characters follow "user\".
                    ' For example, "user\abcdefgh\cal" gives "\cal". The override applies only
                    ' while DisplayType is 0.
                    If DvDisplayType = 0 And Mid(LCase(DvArchiveID), 1, 5) = "user\" Then
                        If Mid(LCase(DvArchiveID), 14) = "\address" Then
                            DvDisplayType = 4
                        ElseIf Mid(LCase(DvArchiveID), 14) = "\cal" Then
                            DvDisplayType = 6
                        ElseIf Mid(LCase(DvArchiveID), 14) = "\todo" Then
                            DvDisplayType = 10
                        End If
                    End If

                    ' Items are read from this collection by Counter, while the same index also
                    ' addresses AddressBook for contacts.
                    DvMessageItems = DvArchive.AllItems
                    AddressBook = DvArchive.AddressBook

                    ' Called once per archive with its id and name. The per-item calls below pass
                    ' two empty strings and only update the value.
                    ShowStatus(DvGesamtObj, DvArchiveID, DvDisplayName)

                    ' An archive with no items skips the loop. The Else branch sets CounterVar, so
                    ' status.fld is still written with unchanged U and M.
                    If DvArchive.AllItems.Count > 0 Then

                        Dim StartProgress As Integer
                        ' The progress reached before this archive is the base that each item adds
                        ' its share to.
                        StartProgress = DvGesamtObj

                        ' Every index gets its own file number, so filtered or failed items leave
                        ' gaps in the numbering instead of shifting later files.
                        For Counter = 0 To DvArchive.AllItems.Count - 1

                            ' Progress continues from the value reached by earlier archives. For
                            ' example, a start of 10, counter 500 and GesamtObj 2000 give 35.
                            DvGesamtObj = Int(StartProgress + (Counter / GesamtObj) * 100)

                            ' Called once per item, so the display follows the running total and
                            ' not a count per archive.
                            ShowStatus(DvGesamtObj, "", "")

                            ' In test mode, every item from the sixth on uses file number emlUID +
                            ' 4, so each one replaces the previous file.
                            If Tester And Counter > 4 Then
                                ' Because CounterVar stops at 4, the U and M lines written after
                                ' the loop count at most five files for the archive in test mode,
                                ' and U ends at emlUID + 5.
                                CounterVar = 4
                            Else
                                CounterVar = Counter
                            End If

                            ' The file name is emlUID + CounterVar as 8 lowercase hex digits. For
                            ' example, emlUID &H1A and CounterVar 3 give "0000001d.eml". The U
                            ' line written after the loop continues from this numbering.
                            emlPathFileName = KerioMail & "\mail\" & KerioFolder & "\#msgs\" & Strings.Right("00000000" & Convert.ToString(emlUID + CounterVar, 16), 8) & ".eml"

                            ' The inner Try blocks catch failures of the writers themselves. This
                            ' outer one mainly sees failures in reading the item, its Fields, the
                            ' filter test or the log line.
                            Try
                                ' Type 1 entries are handled through AddressBook.Item(Counter),
                                ' which relies on AddressBook and AllItems sharing the same index
                                ' order.
                                If DvMessageItems.Item(Counter).Type <> 1 Then

                                    ' The full entry is fetched by ID so that its Fields can be
                                    ' read.
                                    DvMessageItem = DvArchive.GetArchiveEntryByID(DvMessageItems.Item(Counter)._ID)
                                    ' Fields are read by name, such as "FileName", "StatusTime"
                                    ' and "Subject", for the rest of this item.
                                    DvFields = DvMessageItem.Fields

                                    ' Reset for each item, so only a filtered item below sets it.
                                    Skipped = False

                                    ' Items whose file lies outside this user's archive folder are
                                    ' skipped as errlog, follow-up or link entries, unless Filter
                                    ' is off.
                                    If LCase(DvFields.Item("FileName").Value).StartsWith(LCase(DvRoot & "\archive\" & DvArchiveID)) Or Not Filter Then
                                        ' The field value is converted to Date here. A value that
                                        ' cannot be converted fails into the outer Catch and the
                                        ' address book fallback.
                                        emlDate = DvFields.Item("StatusTime").Value
                                        DvText = DvMessageItem.Type.ToString + "," + Mid(DvFields.Item("FileName").Value, Len(DvRoot) + 10) + "," + DvFields.Item("StatusTime").Value + "," + DvFields.Item("SRFrom").Value + "," + DvFields.Item("RoutingID").Value + "," + Str(DvMessageItem.Type) + "," + DvFields.Item("Subject").Value

                                        ' Types 2, 4 and 6 are converted by DVEmlFromMailItem.
                                        ' Faxes (3), voice (5), appointments (7) and tasks (12)
                                        ' are written by hand below.
                                        If DvMessageItem.Type = 2 Or DvMessageItem.Type = 4 Or DvMessageItem.Type = 6 Then

                                            ' Failures in the placeholder files or in
                                            ' DVEmlFromMailItem land in the "MI/SI/TI" handler,
                                            ' and no .eml is written for the item.
                                            Try

                                                ' Placeholder part files are created only for
                                                ' unpacked archives with attachments.
                                                If DvMessageItems.Item(Counter).Attachments.Count > 0 And Not DvArchive.Packed Then

                                                    ' The loop runs from 0 to Count inclusive. It
                                                    ' creates Count + 1 names, ".$00" up to ".$" plus
                                                    ' Count in two hex digits, for example ".$0B" for
                                                    ' 11. Existing part files are not touched.
                                                    For CounterPictVar = 0 To DvMessageItems.Item(Counter).Attachments.Count
                                                        If Not File.Exists(DvFields.Item("FileName").Value + ".$" + Strings.Right("00" & Hex(CounterPictVar), 2)) Then
                                                            FileOpen(2, DvFields.Item("FileName").Value + ".$" + Strings.Right("00" & Hex(CounterPictVar), 2), OpenMode.Output)
                                                            PrintLine(2, "")
                                                            ' Closed at once, so the next placeholder or a later
                                                            ' .eml can reuse number 2.
                                                            FileClose(2)
                                                        End If
                                                    Next

                                                End If

                                                ' DVEmlFromMailItem writes the temp file path into
                                                ' this 260-character buffer. The path is cut after
                                                ' its last ".tmp". A zero return writes no .eml for
                                                ' this item.
                                                MailItemFileName = Space(260)

                                                If DVEmlFromMailItem(DvMessageItems.Item(Counter), MailItemFileName) <> 0 Then
                                                    ' If ".tmp" is not found, LastIndexOf gives -1 and
                                                    ' only the first three characters remain, so the
                                                    ' copy below fails into the catch.
                                                    MailItemFileName = MailItemFileName.Substring(0, MailItemFileName.LastIndexOf(".tmp") + 4)
                                                    ' FileCopy replaces an existing file with the same
                                                    ' number. The temp file is deleted only after a
                                                    ' successful copy.
                                                    FileCopy(MailItemFileName, emlPathFileName)
                                                    Kill(MailItemFileName)
                                                End If

                                            Catch ex As Exception
                                                ' Every error block follows this pattern: the text
                                                ' goes to the log through WriteLine, it is added to
                                                ' FehlerInfo for the closing list, and Fehler is
                                                ' counted once.
                                                FehlerText = "Fehler MI/SI/TI, " & Fehlermeldung(ex.ToString) & "," & DvText
                                                WriteLine(1, FehlerText)
                                                FehlerInfo = FehlerInfo & FehlerText & vbLf
                                                Fehler = Fehler + 1
                                            End Try

                                        Else

                                            ' The Catch of this Try reports "FileOpen". The
                                            ' writers below have their own Try blocks, so it
                                            ' mostly sees failures of FileOpen or of building the
                                            ' Date text.
                                            Try
                                                ' Output mode replaces any existing file with the
                                                ' same number.
                                                FileOpen(2, emlPathFileName, OpenMode.Output)
                                                ' emlLine holds the Date header text for this item.
                                                ' The calendar branch reuses it as scratch for the
                                                ' RRULE, so the header lines must stay before that
                                                ' point.
                                                emlLine = NewDate(CStr(emlDate))

                                                ' Faxes are written as a two-part multipart message:
                                                ' a short text part, then the fax image, either as
                                                ' TIFF or, when tiff2pdf.exe is present, as PDF.
                                                If DvMessageItem.Type = 3 Then
                                                    Try
                                                        Try
                                                            ' Spaces are removed from the fax sender. If the
                                                            ' field cannot be written, the unchanged value is
                                                            ' used.
                                                            DvFields.Item("SRFrom").Value = Replace(DvFields.Item("SRFrom").Value, " ", "")
                                                        Catch ex As Exception
                                                        End Try
                                                        PrintLine(2, "From: " + DvFields.Item("SRFrom").Value)
                                                        PrintLine(2, "Subject: " + DvFields.Item("Subject").Value)
                                                        ' Only Status "1" or "257" uses SRTo as recipient;
                                                        ' all other faxes use RoutingID.
                                                        If DvFields.Item("Status").Value.ToString = "1" Or DvFields.Item("Status").Value.ToString = "257" Then
                                                            PrintLine(2, "To: " + DvFields.Item("SRTo").Value)
                                                        Else
                                                            PrintLine(2, "To: " + DvFields.Item("RoutingID").Value)
                                                        End If
                                                        PrintLine(2, "Date: " & emlLine)
                                                        ' Fax and voice messages both declare MIME 1.0 with
                                                        ' a multipart/mixed body.
                                                        PrintLine(2, "MIME-Version: 1.0")
                                                        PrintLine(2, "Content-Type: multipart/mixed;")
                                                        ' Each delimiter line below is this boundary with
                                                        ' two leading dashes, and the closing line adds two
                                                        ' trailing dashes. Keep all of them in step if the
                                                        ' boundary changes.
                                                        PrintLine(2, "  boundary = -----------part00001")
                                                        ' The blank line ends the headers. The preamble
                                                        ' after it is shown only by readers that do not
                                                        ' handle MIME.
                                                        PrintLine(2, "")
                                                        PrintLine(2, "This message is in MIME format. Since your mail reader does not understand")
                                                        PrintLine(2, "this format, some or all of this message may not be legible.")
                                                        PrintLine(2, "")
                                                        PrintLine(2, "-------------part00001")
                                                        PrintLine(2, "Content-Type: text/plain;")
                                                        PrintLine(2, "  charset=iso-8859-1")
                                                        PrintLine(2, "Content-Transfer-Encoding: 7Bit")
                                                        PrintLine(2, "")
                                                        PrintLine(2, "Die Telefax Nachricht befindet sich im Dateianhang.")
                                                        PrintLine(2, "")
                                                        PrintLine(2, "-------------part00001")

                                                        ' Cleared for each fax, so an image path found for
                                                        ' the previous fax is never reused.
                                                        DvTelefaxFileName = ""
                                                        ' A leftover telefax.tif from an earlier fax is
                                                        ' removed so it cannot be attached to this one.
                                                        If File.Exists(".\tmp\telefax.tif") Then Kill(".\tmp\telefax.tif")

                                                        ' Unpacked archives keep the fax image next to the
                                                        ' item as ".001". For packed archives, the item is
                                                        ' copied into $dv2kerio$ and the image is taken from
                                                        ' there.
                                                        If File.Exists(DvFields.Item("FileName").Value + ".001") Then
                                                            DvTelefaxFileName = DvFields.Item("FileName").Value + ".001"
                                                        ElseIf DvArchive.Packed Then
                                                            Try

                                                                ' This only runs when the temp archive was opened at
                                                                ' start. If that setup failed, DvArchiveTemp is
                                                                ' Nothing and this fax goes to the "Fax(Pck)" error
                                                                ' below.
                                                                If DvArchiveTemp.FullPath = "$dv2kerio$" And Directory.Exists(DvRoot & "\archive\" & DvArchiveTemp.FullPath) Then
                                                                    ' The fax is copied as a FaxItem into the scratch
                                                                    ' archive, and the code then looks for a ".001" file
                                                                    ' next to the copy's FileName.
                                                                    CType(DvMessageItems.Item(Counter), DvApi32.FaxItem).Copy(DvArchiveTemp)
                                                                    ' Item(0) is read as this copy, which relies on the
                                                                    ' cleanup done after each fax.
                                                                    DvTempFileName = DvArchiveTemp.GetArchiveEntryByID(DvArchiveTemp.AllItems.Item(0)._ID).Fields.Item("FileName").Value

                                                                    If File.Exists(DvTempFileName & ".001") Then
                                                                        ' The .\tmp paths here resolve against the current
                                                                        ' directory, while the load step creates tmp below
                                                                        ' Application.StartupPath. Both are the same folder
                                                                        ' only when the program runs from its own directory.
                                                                        FileCopy(DvTempFileName & ".001", ".\tmp\telefax.tif")
                                                                        DvTelefaxFileName = ".\tmp\telefax.tif"
                                                                    End If

                                                                    ' The copied entry's files and the temp archive.dat
                                                                    ' are removed after each fax, and the next packed
                                                                    ' fax again reads AllItems.Item(0).
                                                                    Kill(DvTempFileName & ".001")
                                                                    Kill(DvTempFileName & ".0tn")
                                                                    Kill(DvRoot & "\archive\$dv2kerio$\archive.dat")

                                                                End If

                                                            Catch ex As Exception
                                                                ' Processing goes on after this error with
                                                                ' DvTelefaxFileName still empty. The attachment step
                                                                ' below then fails as well, and the same fax is also
                                                                ' counted as a "Fax" error.
                                                                FehlerText = "Fehler Fax(Pck), " & Fehlermeldung(ex.ToString) & "," & DvText
                                                                WriteLine(1, FehlerText)
                                                                FehlerInfo = FehlerInfo & FehlerText & vbLf
                                                                Fehler = Fehler + 1
                                                            End Try
                                                        End If

                                                        ' Without tiff2pdf.exe, the TIFF is embedded as is.
                                                        ' With it, the image is converted in .\tmp and the
                                                        ' resulting telefax.pdf is attached and then
                                                        ' deleted.
                                                        If Not File.Exists(".\tiff2pdf.exe") Then

                                                            ' The TIFF part keeps the name telefax.tif and takes
                                                            ' the item's Date text as its modification-date.
                                                            PrintLine(2, "Content-Type: image/tiff" + ";")
                                                            PrintLine(2, "Content-Transfer-Encoding: base64")
                                                            PrintLine(2, "Content-Disposition: attachment" + ";")
                                                            PrintLine(2, "  Filename = telefax.tif;")
                                                            PrintLine(2, "  modification-date=" & emlLine)
                                                            PrintLine(2, "")

                                                            ' If no image source was found, DvTelefaxFileName is
                                                            ' empty and this read fails into the fax error
                                                            ' handler, after the headers have already been
                                                            ' written.
                                                            buffer = File.ReadAllBytes(DvTelefaxFileName)
                                                            PrintLine(2, ToBase64(buffer))

                                                        Else
                                                            ' tiff2pdf is always run on .\tmp\telefax.tif, so an
                                                            ' image taken from a ".001" file is copied there
                                                            ' first. An image from a packed archive is already
                                                            ' in place.
                                                            If DvTelefaxFileName <> ".\tmp\telefax.tif" Then
                                                                FileCopy(DvTelefaxFileName, ".\tmp\telefax.tif")
                                                            End If

                                                            ' Shell waits for tiff2pdf to exit, because the PDF
                                                            ' is read right after.
                                                            Shell(".\tiff2pdf .\tmp\telefax.tif", AppWinStyle.MinimizedFocus, True)

                                                            PrintLine(2, "Content-Type: application/pdf")
                                                            PrintLine(2, "Content-Transfer-Encoding: base64")
                                                            PrintLine(2, "Content-Disposition: attachment" + ";")
                                                            PrintLine(2, "  Filename = telefax.pdf;")
                                                            PrintLine(2, "  modification-date=" & emlLine)
                                                            PrintLine(2, "")

                                                            ' The PDF is read from the fixed name
                                                            ' .\tmp\telefax.pdf. If none was produced, the read
                                                            ' fails into the fax error handler.
                                                            buffer = File.ReadAllBytes(".\tmp\telefax.pdf")
                                                            PrintLine(2, ToBase64(buffer))
                                                            ' Only the PDF is removed here. telefax.tif stays
                                                            ' until the next fax or the end of the run removes
                                                            ' it.
                                                            Kill(".\tmp\telefax.pdf")

                                                        End If

                                                        PrintLine(2, "")
                                                        PrintLine(2, "-------------part00001--")
                                                    Catch ex As Exception
                                                        ' After this the file is still closed. Because
                                                        ' UnknownType stays False, an Export line is logged
                                                        ' too, so the item shows both an error and an
                                                        ' export.
                                                        FehlerText = "Fehler Fax, " & Fehlermeldung(ex.ToString) & "," & DvText
                                                        WriteLine(1, FehlerText)
                                                        FehlerInfo = FehlerInfo & FehlerText & vbLf
                                                        Fehler = Fehler + 1
                                                    End Try
                                                ElseIf DvMessageItem.Type = 5 Then
                                                    ' Voice messages use the same two-part layout as
                                                    ' faxes, with RoutingID always as the recipient and
                                                    ' the ".001" file as audio/wav.
                                                    Try
                                                        PrintLine(2, "From: " + DvFields.Item("SRFrom").Value)
                                                        PrintLine(2, "Subject: " + DvFields.Item("Subject").Value)
                                                        PrintLine(2, "To: " + DvFields.Item("RoutingID").Value)
                                                        PrintLine(2, "Date: " & emlLine)
                                                        PrintLine(2, "MIME-Version: 1.0")
                                                        PrintLine(2, "Content-Type: multipart/mixed;")
                                                        PrintLine(2, "  boundary = -----------part00001")
                                                        PrintLine(2, "")
                                                        PrintLine(2, "This message is in MIME format. Since your mail reader does not understand")
                                                        PrintLine(2, "this format, some or all of this message may not be legible.")
                                                        PrintLine(2, "")
                                                        PrintLine(2, "-------------part00001")
                                                        PrintLine(2, "Content-Type: text/plain;")
                                                        PrintLine(2, "  charset=iso-8859-1")
                                                        PrintLine(2, "Content-Transfer-Encoding: 7Bit")
                                                        PrintLine(2, "")
                                                        PrintLine(2, "Die Mitteilung befindet sich im Dateianhang.")
                                                        PrintLine(2, "")
                                                        PrintLine(2, "-------------part00001")

                                                        ' Voice data is read from ".001" next to the item.
                                                        ' In a packed archive it cannot be read, so the
                                                        ' message is written with its text part only and an
                                                        ' error is counted.
                                                        If File.Exists(DvFields.Item("FileName").Value + ".001") Then

                                                            PrintLine(2, "Content-Type: audio/wav")
                                                            PrintLine(2, "Content-Transfer-Encoding: base64")
                                                            PrintLine(2, "Content-Disposition: attachment" + ";")
                                                            PrintLine(2, "  Filename = voice.wav;")
                                                            PrintLine(2, "  modification-date=" & emlLine)
                                                            PrintLine(2, "")

                                                            buffer = File.ReadAllBytes(DvFields.Item("FileName").Value + ".001")
                                                            PrintLine(2, ToBase64(buffer))
                                                        ElseIf DvArchive.Packed Then
                                                            ' When the ".001" file is missing in an unpacked
                                                            ' archive, neither an audio part nor an error is
                                                            ' written.
                                                            FehlerText = "Fehler Voice(Pck), Voicedatei aus komprimierten Archive nicht zu lesen," & DvText
                                                            WriteLine(1, FehlerText)
                                                            FehlerInfo = FehlerInfo & FehlerText & vbLf
                                                            Fehler = Fehler + 1
                                                        End If

                                                        PrintLine(2, "")
                                                        PrintLine(2, "-------------part00001--")
                                                    Catch ex As Exception
                                                        FehlerText = "Fehler Voice, " & Fehlermeldung(ex.ToString) & "," & DvText
                                                        WriteLine(1, FehlerText)
                                                        FehlerInfo = FehlerInfo & FehlerText & vbLf
                                                        Fehler = Fehler + 1
                                                    End Try

                                                ElseIf DvMessageItem.Type = 7 Then
                                                    Try
                                                        ' CalItem is the list entry itself, not the entry
                                                        ' fetched by ID. Recurrence, label and reminder come
                                                        ' from it, while the text fields come from DvFields.
                                                        CalItem = DvMessageItems.Item(Counter)

                                                        ' With iCal set, file 2 is closed first and
                                                        ' DVVCalendarFromCalendarItem writes the whole file
                                                        ' at emlPathFileName itself.
                                                        If iCal = False Then
                                                            ' Without iCal, the .eml is written by hand: a few
                                                            ' headers with no From or To, then one VEVENT.
                                                            PrintLine(2, "Subject: " + DvFields.Item("Subject").Value)
                                                            PrintLine(2, "Date: " & emlLine)
                                                            PrintLine(2, "Content-Type: text/calendar; charset=" + Chr(34) + "iso-8859-1" + Chr(34))
                                                            PrintLine(2, "Content-Transfer-Encoding: 8bit")
                                                            PrintLine(2, "")
                                                            ' The calendar body follows directly after the blank
                                                            ' line, as a single VCALENDAR holding one VEVENT.
                                                            PrintLine(2, "BEGIN:VCALENDAR")
                                                            PrintLine(2, "BEGIN:VEVENT")
                                                            PrintLine(2, "SEQUENCE:0")
                                                            ' DTSTART is read from SendTime and DTEND from
                                                            ' StopTime, so these two fields carry the
                                                            ' appointment's start and end.
                                                            PrintLine(2, "DTSTART:" & emlDateTime(DvFields.Item("SendTime").Value))
                                                            PrintLine(2, "DTEND:" & emlDateTime(DvFields.Item("StopTime").Value))
                                                            PrintLine(2, "DTSTAMP:" & emlDateTime(DvFields.Item("StatusTime").Value))
                                                            PrintLine(2, "SUMMARY:" + DvFields.Item("Subject").Value)
                                                            PrintLine(2, "LOCATION:" + DvFields.Item("Location").Value)
                                                            ' A new GUID is made on each export, so the same
                                                            ' appointment exported twice gets two different
                                                            ' UIDs.
                                                            PrintLine(2, "UID:" & Guid.NewGuid.ToString)
                                                            '11-02-2017 4975 start
                                                            If CalItem.IsRecurring Then
                                                                If CalItem.RecurrencePattern.NoEndDate = False Then
                                                                    ' When the end date comes back date-only, "T000000"
                                                                    ' is appended. For example, ";UNTIL=" plus 8 digits
                                                                    ' is 15 characters and becomes
                                                                    ' ";UNTIL=20180131T000000".
                                                                    emlLine = ";UNTIL=" & emlDateTime(CalItem.RecurrencePattern.EndDate)
                                                                    If Len(emlLine) < 16 Then emlLine = emlLine + "T000000"
                                                                Else
                                                                    ' NoEndDate leaves emlLine empty, so the rule has no
                                                                    ' UNTIL part and repeats without end.
                                                                    emlLine = ""
                                                                End If

                                                                ' The key is RecurrenceType followed by
                                                                ' RecurrenceSubType. For example, type 4 with
                                                                ' subtype 1 gives "41". emlLine still holds the
                                                                ' UNTIL part here, so it follows FREQ directly.
                                                                Select Case Trim(Str(CalItem.RecurrencePattern.RecurrenceType)) + Trim(Str(CalItem.RecurrencePattern.RecurrenceSubType))

                                                                    ' In the cases that use CalDay, a DayOfWeek outside
                                                                    ' 0 to 6 gives an empty BYDAY value, because CalDay
                                                                    ' returns "" for it.
                                                                    Case "41"
                                                                        ' MonthOfYear and Instance get +1 for RRULE's
                                                                        ' one-based values. For example, MonthOfYear 2 gives
                                                                        ' BYMONTH=3, and Instance 0 gives BYSETPOS=1.
                                                                        emlLine = "FREQ=YEARLY" &
                                                                            emlLine &
                                                                            ";BYSETPOS=" & Trim(Str(CalItem.RecurrencePattern.Instance + 1)) &
                                                                            ";BYDAY=" & CalDay(CalItem.RecurrencePattern.DayOfWeek) &
                                                                            ";BYMONTH=" & Trim(Str(CalItem.RecurrencePattern.MonthOfYear + 1)) &
                                                                            ";WKST=MO"
                                                                    ' Key "40" is a yearly date. MonthOfYear 11 and
                                                                    ' DayOfMonth 24 give
                                                                    ' FREQ=YEARLY;BYMONTH=12;BYMONTHDAY=24, with any
                                                                    ' UNTIL part between FREQ and BYMONTH.
                                                                    Case "40"
                                                                        emlLine = "FREQ=YEARLY" &
                                                                            emlLine &
                                                                            ";BYMONTH=" & Trim(Str(CalItem.RecurrencePattern.MonthOfYear + 1)) &
                                                                            ";BYMONTHDAY=" & Trim(Str(CalItem.RecurrencePattern.DayOfMonth))
                                                                    ' Key "31" is the n-th weekday of every Interval
                                                                    ' months. Interval 2, DayOfWeek 1 and Instance 2
                                                                    ' give ";INTERVAL=2;BYDAY=MO;BYSETPOS=3".
                                                                    Case "31"
                                                                        emlLine = "FREQ=MONTHLY" & emlLine &
                                                                            ";INTERVAL=" & Trim(Str(CalItem.RecurrencePattern.Interval)) &
                                                                            ";BYDAY=" & CalDay(CalItem.RecurrencePattern.DayOfWeek) &
                                                                            ";BYSETPOS=" & Trim(Str(CalItem.RecurrencePattern.Instance + 1))
                                                                    ' Key "30" is a fixed day of every Interval months.
                                                                    ' Interval 1 and DayOfMonth 15 give
                                                                    ' ";INTERVAL=1;BYMONTHDAY=15".
                                                                    Case "30"
                                                                        emlLine = "FREQ=MONTHLY" & emlLine &
                                                                            ";INTERVAL=" & Trim(Str(CalItem.RecurrencePattern.Interval)) &
                                                                            ";BYMONTHDAY=" & Trim(Str(CalItem.RecurrencePattern.DayOfMonth))
                                                                    ' Key "20" turns the day mask into a list through
                                                                    ' CalWeekMask. Mask 10 (binary 1010, bits 1 and 3)
                                                                    ' gives ";BYDAY=MO,WE".
                                                                    Case "20"
                                                                        emlLine = "FREQ=WEEKLY" & emlLine &
                                                                            ";INTERVAL=" & Trim(Str(CalItem.RecurrencePattern.Interval)) &
                                                                            ";BYDAY=" & CalWeekMask(CalItem.RecurrencePattern.DayOfWeekMask) &
                                                                            ";WKST=MO"
                                                                    ' Key "11" writes no INTERVAL. Mask 62 (bits 1 to 5)
                                                                    ' gives ";BYDAY=MO,TU,WE,TH,FR", a rule for every
                                                                    ' working day.
                                                                    Case "11"
                                                                        emlLine = "FREQ=DAILY" & emlLine &
                                                                            ";BYDAY=" & CalWeekMask(CalItem.RecurrencePattern.DayOfWeekMask) &
                                                                            ";WKST=MO"
                                                                    ' Key "10" repeats every Interval days, for example
                                                                    ' ";INTERVAL=3".
                                                                    Case "10"
                                                                        emlLine = "FREQ=DAILY" & emlLine &
                                                                            ";INTERVAL=" & Trim(Str(CalItem.RecurrencePattern.Interval))
                                                                    ' An unknown combination is logged as an error and
                                                                    ' no RRULE is written, so the event is still
                                                                    ' exported as a single occurrence.
                                                                    Case Else
                                                                        FehlerText = "Fehler Calendar (unbekannter RecurringType), " & Trim(Str(CalItem.RecurrencePattern.RecurrenceType)) & Trim(Str(CalItem.RecurrencePattern.RecurrenceSubType)) & "," & DvText
                                                                        WriteLine(1, FehlerText)
                                                                        FehlerInfo = FehlerInfo & FehlerText & vbLf
                                                                        Fehler = Fehler + 1
                                                                        emlLine = ""
                                                                End Select
                                                                ' Every known key yields a non-empty rule, so only
                                                                ' the Case Else path leaves out the RRULE line.
                                                                If emlLine <> "" Then
                                                                    PrintLine(2, "RRULE:" & emlLine)
                                                                End If

                                                                emlLine = ""
                                                            End If
                                                            '11-02-2017 4975 end
                                                            '03-01-2018 start
                                                            If DvFields.Item("Content").Value <> "" Then
                                                                ' DvLine collects the escaped text, and DvLineVar
                                                                ' holds what is still left to scan.
                                                                DvLine = ""
                                                                DvLineVar = ""
                                                                DvLineVar = DvFields.Item("Content").Value
                                                                ' Each CRLF in Content becomes the two characters
                                                                ' "\n", so the description stays on one iCalendar
                                                                ' line. For example, "a" CRLF "b" becomes "a\nb".
                                                                Do While InStr(DvLineVar, vbNewLine) <> 0
                                                                    emlLine = Mid(DvLineVar, 1, InStr(DvLineVar, vbNewLine) - 1)
                                                                    DvLineVar = Mid(DvLineVar, InStr(DvLineVar, vbNewLine) + 2)
                                                                    ' Leading empty lines vanish because DvLine is still
                                                                    ' empty, while later empty lines stay. For example,
                                                                    ' "a" CRLF CRLF "b" gives "a\n\nb".
                                                                    If DvLine = "" Then
                                                                        DvLine = emlLine
                                                                    Else
                                                                        DvLine = DvLine & "\n" & emlLine
                                                                    End If
                                                                Loop
                                                                ' A trailing CRLF leaves DvLineVar empty, so neither
                                                                ' branch runs and the final break is dropped. A lone
                                                                ' CR or LF inside multi-line text is left as it is.
                                                                If DvLine <> "" And DvLineVar <> "" Then
                                                                    DvLine = DvLine + "\n" & DvLineVar
                                                                ElseIf DvLine = "" And DvLineVar <> "" Then
                                                                    ' Text without any CRLF can still hold a lone CR or
                                                                    ' LF; these are turned into spaces.
                                                                    If InStr(DvLineVar, vbCr) <> 0 Then
                                                                        DvLineVar = Replace(DvLineVar, vbCr, " ")
                                                                    End If

                                                                    If InStr(DvLineVar, vbLf) <> 0 Then
                                                                        DvLineVar = Replace(DvLineVar, vbLf, " ")
                                                                    End If
                                                                    DvLine = DvLineVar
                                                                End If
                                                                PrintLine(2, "DESCRIPTION:" & DvLine)
                                                            Else
                                                                ' An empty Content still writes a DESCRIPTION line
                                                                ' with no value.
                                                                PrintLine(2, "DESCRIPTION:")
                                                            End If
                                                            '03-01-2018 end
                                                            emlLine = DvFields.Item("HTML").Value
                                                            DvLine = ""
                                                            ' Each CRLF in the HTML becomes CRLF plus a space, a
                                                            ' folded continuation line, so X-ALT-DESC remains
                                                            ' one property. Lines are trimmed, but a single-line
                                                            ' value is written untrimmed.
                                                            Do While InStr(emlLine, vbNewLine) <> 0
                                                                If DvLine = "" Then
                                                                    DvLine = Trim(Mid(emlLine, 1, InStr(emlLine, vbNewLine) - 1))
                                                                Else
                                                                    DvLine = DvLine + vbNewLine + " " + Trim(Mid(emlLine, 1, InStr(emlLine, vbNewLine) - 1))
                                                                End If
                                                                emlLine = Mid(emlLine, InStr(emlLine, vbNewLine) + 2)
                                                            Loop
                                                            ' HTML that ends in CRLF leaves emlLine empty, so
                                                            ' nothing follows the last folded line. An empty
                                                            ' HTML writes the property with no value.
                                                            If DvLine = "" And emlLine <> "" Then
                                                                DvLine = emlLine
                                                            ElseIf DvLine <> "" And emlLine <> "" Then
                                                                DvLine = DvLine + vbNewLine + " " + Trim(emlLine)
                                                            End If
                                                            PrintLine(2, "X-ALT-DESC;FMTTYPE=text/html:" & DvLine)
                                                            ' BUSY is written for every appointment, whatever
                                                            ' its state in the source.
                                                            PrintLine(2, "X-MICROSOFT-CDO-BUSYSTATUS:BUSY")
                                                            ' A label index of 0 writes no X-LABEL line.
                                                            If CalItem.LabelIndex.ToString <> "0" Then
                                                                PrintLine(2, "X-LABEL:" & CalItem.LabelIndex.ToString)
                                                            End If
                                                            '05-09-2008 start
                                                            If CalItem.Reminder > 0 Then

                                                                ' CalAlarm turns the reminder minutes into D, H and
                                                                ' M parts. For example, 15 gives -PT15M and 90 gives
                                                                ' -PT1H30M.
                                                                PrintLine(2, "BEGIN:VALARM")
                                                                PrintLine(2, "ACTION:DISPLAY")
                                                                PrintLine(2, "DESCRIPTION:" + DvFields.Item("Subject").Value)
                                                                PrintLine(2, "TRIGGER;RELATED=START:-PT" & CalAlarm(CalItem.Reminder))
                                                                PrintLine(2, "END:VALARM")
                                                            End If
                                                            PrintLine(2, "END:VEVENT")
                                                            PrintLine(2, "END:VCALENDAR")
                                                        Else
                                                            ' Opening in Output mode has already created or
                                                            ' emptied the file. Closing it here lets
                                                            ' DVVCalendarFromCalendarItem write to the same
                                                            ' path.
                                                            FileClose(2)
                                                            DVVCalendarFromCalendarItem(CalItem, emlPathFileName)
                                                        End If
                                                        '05-09-2008 end
                                                    Catch ex As Exception
                                                        FehlerText = "Fehler Calendar, " & Fehlermeldung(ex.ToString) & "," & DvText
                                                        WriteLine(1, FehlerText)
                                                        FehlerInfo = FehlerInfo & FehlerText & vbLf
                                                        Fehler = Fehler + 1
                                                    End Try
                                                ElseIf DvMessageItem.Type = 12 Then
                                                    ' Tasks are written as one VTODO in a text/calendar
                                                    ' message, with the same header layout as
                                                    ' appointments and no From or To.
                                                    Try
                                                        PrintLine(2, "Subject: " + DvFields.Item("Subject").Value)
                                                        PrintLine(2, "Date: " & emlLine)
                                                        ' component="vtodo" in the Content-Type marks the
                                                        ' calendar body as a task.
                                                        PrintLine(2, "Content-Type: text/calendar; component=" + Chr(34) + "vtodo" + Chr(34) + "; charset=" + Chr(34) + "iso-8859-1" + Chr(34))
                                                        PrintLine(2, "Content-Transfer-Encoding: 8bit")
                                                        PrintLine(2, "")
                                                        PrintLine(2, "BEGIN:VCALENDAR")
                                                        PrintLine(2, "BEGIN:VTODO")
                                                        PrintLine(2, "SEQUENCE:0")
                                                        PrintLine(2, "SUMMARY:" + DvFields.Item("Subject").Value)
                                                        ' DTDUE and DUE both come from StopTime.
                                                        PrintLine(2, "DTSTART:" & emlDateTime(DvFields.Item("TaskStartTime").Value))
                                                        PrintLine(2, "DTDUE:" & emlDateTime(DvFields.Item("StopTime").Value))
                                                        PrintLine(2, "DUE:" & emlDateTime(DvFields.Item("StopTime").Value))
                                                        ' Str adds a leading space to positive numbers,
                                                        ' which Trim removes. For example, 50 gives
                                                        ' "PERCENT-COMPLETE:50".
                                                        PrintLine(2, "PERCENT-COMPLETE:" & Trim(Str(DvFields.Item("TaskPercentage").Value)))

                                                        ' TaskStatus 1 to 4 map to iCalendar states; any
                                                        ' other value writes no STATUS line.
                                                        Select Case Trim(Str(DvFields.Item("TaskStatus").Value))

                                                            Case "1"
                                                                PrintLine(2, "STATUS:IN-PROCESS")
                                                            Case "2"
                                                                PrintLine(2, "STATUS:COMPLETED")
                                                            Case "3"
                                                                PrintLine(2, "STATUS:NEEDS-ACTION")
                                                            Case "4"
                                                                PrintLine(2, "STATUS:CANCELLED")
                                                        End Select

                                                        '03-01-2018 start
                                                        If DvFields.Item("Content").Value <> "" Then
                                                            ' The description handling repeats the appointment
                                                            ' branch step for step, so both produce the same
                                                            ' escaping and the same treatment of empty lines. A
                                                            ' change to one belongs in the other too.
                                                            DvLine = ""
                                                            DvLineVar = ""
                                                            DvLineVar = DvFields.Item("Content").Value
                                                            Do While InStr(DvLineVar, vbNewLine) <> 0
                                                                emlLine = Mid(DvLineVar, 1, InStr(DvLineVar, vbNewLine) - 1)
                                                                DvLineVar = Mid(DvLineVar, InStr(DvLineVar, vbNewLine) + 2)
                                                                If DvLine = "" Then
                                                                    DvLine = emlLine
                                                                Else
                                                                    DvLine = DvLine & "\n" & emlLine
                                                                End If
                                                            Loop
                                                            If DvLine <> "" And DvLineVar <> "" Then
                                                                DvLine = DvLine + "\n" & DvLineVar
                                                            ElseIf DvLine = "" And DvLineVar <> "" Then
                                                                If InStr(DvLineVar, vbCr) <> 0 Then
                                                                    DvLineVar = Replace(DvLineVar, vbCr, " ")
                                                                End If

                                                                If InStr(DvLineVar, vbLf) <> 0 Then
                                                                    DvLineVar = Replace(DvLineVar, vbLf, " ")
                                                                End If
                                                                DvLine = DvLineVar
                                                            End If
                                                            PrintLine(2, "DESCRIPTION:" & DvLine)
                                                        Else
                                                            PrintLine(2, "DESCRIPTION:")
                                                        End If
                                                        '03-01-2018 end
                                                        emlLine = DvFields.Item("HTML").Value
                                                        DvLine = ""
                                                        ' The HTML is folded exactly as for appointments.
                                                        Do While InStr(emlLine, vbNewLine) <> 0
                                                            If DvLine = "" Then
                                                                DvLine = Trim(Mid(emlLine, 1, InStr(emlLine, vbNewLine) - 1))
                                                            Else
                                                                DvLine = DvLine + vbNewLine + " " + Trim(Mid(emlLine, 1, InStr(emlLine, vbNewLine) - 1))
                                                            End If
                                                            emlLine = Mid(emlLine, InStr(emlLine, vbNewLine) + 2)
                                                        Loop
                                                        If DvLine = "" And emlLine <> "" Then
                                                            DvLine = emlLine
                                                        ElseIf DvLine <> "" And emlLine <> "" Then
                                                            DvLine = DvLine + vbNewLine + " " + Trim(emlLine)
                                                        End If
                                                        PrintLine(2, "X-ALT-DESC;FMTTYPE=text/html:" & DvLine)
                                                        PrintLine(2, "X-MICROSOFT-CDO-BUSYSTATUS:BUSY")
                                                        ' SenderID is read here as the alarm time in seconds
                                                        ' after 1970-01-01. For example, 86400 gives
                                                        ' 1970-01-02 00:00. A value of 0 or less writes no
                                                        ' alarm.
                                                        If DvFields.Item("SenderID").Value > 0 Then
                                                            PrintLine(2, "BEGIN:VALARM")
                                                            PrintLine(2, "ACTION:DISPLAY")
                                                            PrintLine(2, "DESCRIPTION:" + DvFields.Item("Subject").Value)
                                                            ' Val reads the field as a number of seconds. Unlike
                                                            ' the V value in status.fld, no UTC conversion is
                                                            ' applied.
                                                            PrintLine(2, "TRIGGER;VALUE=DATE-TIME:" & emlDateTime(DateAdd(DateInterval.Second, Val(DvFields.Item("SenderID").Value), #1/1/1970#)))
                                                            PrintLine(2, "END:VALARM")
                                                        End If
                                                        PrintLine(2, "END:VTODO")
                                                        PrintLine(2, "END:VCALENDAR")
                                                    Catch ex As Exception
                                                        FehlerText = "Fehler Task, " & Fehlermeldung(ex.ToString) & "," & DvText
                                                        WriteLine(1, FehlerText)
                                                        FehlerInfo = FehlerInfo & FehlerText & vbLf
                                                        Fehler = Fehler + 1
                                                    End Try
                                                Else
                                                    ' Any other type is reported as an unknown object
                                                    ' once the file has been closed.
                                                    UnknownType = True
                                                End If       'Content Type

                                                ' Every hand-written type reaches this close. For an
                                                ' unknown type nothing was written, so an empty .eml
                                                ' stays under its number and still gets its date set
                                                ' at the end of the item.
                                                Try
                                                    FileClose(2)
                                                Catch ex As Exception
                                                    FehlerText = "Fehler FileClose, " & Fehlermeldung(ex.ToString) & "," & DvText
                                                    WriteLine(1, FehlerText)
                                                    FehlerInfo = FehlerInfo & FehlerText & vbLf
                                                    Fehler = Fehler + 1
                                                End Try

                                            Catch ex As Exception
                                                FehlerText = "Fehler FileOpen, " & Fehlermeldung(ex.ToString) & "," & DvText
                                                WriteLine(1, FehlerText)
                                                FehlerInfo = FehlerInfo & FehlerText & vbLf
                                                Fehler = Fehler + 1
                                            End Try

                                        End If

                                        ' The flag is reset so the next item is not reported as
                                        ' unknown too.
                                        If UnknownType Then
                                            ' Unknown types are reported only here, after their
                                            ' file has been closed, with DvText identifying the
                                            ' item.
                                            FehlerText = "Fehler, unbekanntes Objekt, " + DvText
                                            WriteLine(1, FehlerText)
                                            FehlerInfo = FehlerInfo & FehlerText & vbLf
                                            Fehler = Fehler + 1
                                            UnknownType = False
                                        Else
                                            ' Target paths are logged relative to the mail folder.
                                            ' The Mid skips KerioMail plus the 6 characters of
                                            ' "\mail\", so with KerioMail "D:\kerio" it starts at
                                            ' character 15. This line is also written when
                                            ' DVEmlFromMailItem returned 0 and no file exists.
                                            WriteLine(1, "Export " + DvMessageItem.Type.ToString, Mid(DvFields.Item("FileName").Value, Len(DvRoot) + 10), Mid(emlPathFileName, Len(KerioMail) + 7), DvFields.Item("StatusTime").Value, DvFields.Item("Subject").Value)
                                        End If

                                    Else
                                        ' Skipped keeps the file date step at the end of the
                                        ' loop from running for a skipped item.
                                        Skipped = True
                                        ' Counted once per skipped item, whichever branch below
                                        ' names the reason.
                                        FilterT += 1
                                        ' Any error from this close is ignored.
                                        Try
                                            FileClose(2)
                                        Catch ex As Exception
                                        End Try
                                        ' The errlog test is a case-sensitive InStr on the full
                                        ' path. The three branches differ only in the reason text,
                                        ' and each lowers emlMID once.
                                        If InStr(DvFields.Item("FileName").Value, "\errlog") <> 0 Then
                                            FilterText = "Filter: David Errorlog Eintrag übersprungen, " + DvArchiveID + "," + DvFields.Item("Subject").Value
                                            WriteLine(1, FilterText)
                                            FilterInfo = FilterInfo & FilterText & vbLf
                                            ' Each skip lowers emlMID by one. The number for this
                                            ' index is left unused, and the M count in status.fld
                                            ' matches only the items actually processed.
                                            emlMID = emlMID - 1
                                        ElseIf DvMessageItem.Type = 7 Or DvMessageItem.Type = 12 Then
                                            ' Types 7 and 12 get their own reason text, and every
                                            ' other foreign entry falls to the last branch.
                                            FilterText = "Filter: David Wiedervorlage Eintrag übersprungen, " + DvArchiveID + "," + DvFields.Item("Subject").Value
                                            WriteLine(1, FilterText)
                                            FilterInfo = FilterInfo & FilterText & vbLf
                                            emlMID = emlMID - 1
                                        Else
                                            FilterText = "Filter: David Verknüpfung übersprungen, " + DvArchiveID + "," + DvFields.Item("Subject").Value
                                            WriteLine(1, FilterText)
                                            FilterInfo = FilterInfo & FilterText & vbLf
                                            emlMID = emlMID - 1
                                        End If
                                    End If

                                Else

                                    ' WriteAdr is set only for address items of type 1. It is
                                    ' reset after each export or skip, so a non-contact leaves it
                                    ' False.
                                    Try
                                        ' An address entry of another type gets no file and no log
                                        ' line, and unlike a failed lookup it does not lower
                                        ' emlMID.
                                        If AddressBook.Item(Counter).AddressItem.Type = 1 Then
                                            WriteAdr = True
                                        End If

                                    Catch ex As Exception
                                        FileClose(2)
                                        ' The unused number is taken out of the M count, as for
                                        ' filtered items.
                                        emlMID = emlMID - 1

                                        ' This message uses ex.Message instead of the full
                                        ' exception text and names the item by archive id and
                                        ' index, for example ",#5".
                                        FehlerText = "Fehler: Keine Typenzuweisung möglich," & Fehlermeldung(ex.Message) & "," & DvArchiveID & ",#" & Counter
                                        WriteLine(1, FehlerText)
                                        FehlerInfo = FehlerInfo & FehlerText & vbLf
                                        Fehler = Fehler + 1

                                        WriteAdr = False

                                    End Try
                                End If
                            Catch ex As Exception
                                ' Any failure in the message path falls back to an address book
                                ' lookup at the same index. Only if that also fails is the item
                                ' counted as an error, with emlMID lowered by one.
                                Try
                                    If AddressBook.Item(Counter).AddressItem.Type = 1 Then
                                        WriteAdr = True
                                    End If

                                Catch ex2 As Exception

                                    FileClose(2)
                                    emlMID = emlMID - 1

                                    FehlerText = "Fehler: Keine Typenzuweisung möglich," & Fehlermeldung(ex2.Message) & "," & DvArchiveID & ",#" & Counter
                                    WriteLine(1, FehlerText)
                                    FehlerInfo = FehlerInfo & FehlerText & vbLf
                                    Fehler = Fehler + 1
                                    WriteAdr = False
                                End Try
                            End Try

                            If WriteAdr Then
                                ' A contact whose ".001" file exists but is empty is skipped and
                                ' counted as filtered, not as an error. A missing ".001" does not
                                ' skip the contact.
                                DvText = AddressBook.Item(Counter).AddressItem.GetField("FileName").ToString & ".001"

                                ' --- test if empty file 29-04-2010 start
                                '21-01-2018 start
                                If File.Exists(DvText) Then
                                    ' The length is checked only when the file exists, so
                                    ' GetFileInfo is never asked about a missing path.
                                    If My.Computer.FileSystem.GetFileInfo(DvText).Length = 0 Then
                                        FileClose(2)

                                        emlMID = emlMID - 1

                                        ' The log path is shortened to start at the user's archive
                                        ' id.
                                        If InStr(LCase(DvText), LCase(DvArchiveID)) <> 0 Then
                                            DvText = Mid(LCase(DvText), InStr(LCase(DvText), LCase(DvArchiveID)))
                                        End If
                                        FilterText = "Filter: Datei ohne Inhalt, " + DvText
                                        WriteLine(1, FilterText)
                                        FilterInfo = FilterInfo & FilterText & vbLf
                                        ' The empty contact is counted as filtered, not as an
                                        ' error, and Skipped stays False.
                                        FilterT += 1
                                        WriteAdr = False
                                    End If
                                End If
                                ' DvText is cleared so this path does not appear in later log
                                ' lines.
                                DvText = ""
                                '21-01-2018 end
                                ' --- test if empty file 29-04-2010 end
                            End If

                            ' Checked again because the empty-file test above may have cleared
                            ' WriteAdr.
                            If WriteAdr Then
                                Try
                                    ' The type is read again from the address book before the
                                    ' export.
                                    If AddressBook.Item(Counter).AddressItem.Type = 1 Then

                                        ' AddressItem holds this contact for every field written
                                        ' below.
                                        AddressItem = AddressBook.Item(Counter).AddressItem
                                        ' DvText identifies the contact in the error lines below.
                                        DvText = DvArchiveID + "," + Mid(emlPathFileName, Len(KerioMail) + 7) + "," + AddressItem.LastName + "," + AddressItem.FirstName + "," + AddressItem.MiddleInitial
                                        ' The contact's StatusTime becomes the Date header and, at
                                        ' the end of the item, the file date.
                                        emlDate = AddressItem.StatusTime

                                        Try
                                            ' Output mode replaces any older file with this
                                            ' number.
                                            FileOpen(2, emlPathFileName, OpenMode.Output)

                                            ' The display name is built as Title First Middle
                                            ' Last, with a space added only after non-empty parts.
                                            ' Empty parts leave no double spaces.
                                            emlLine = ""
                                            If AddressItem.Title <> "" Then
                                                emlLine = emlLine + AddressItem.Title + " "
                                            End If
                                            If AddressItem.FirstName <> "" Then
                                                emlLine = emlLine + AddressItem.FirstName + " "
                                            End If
                                            If AddressItem.MiddleInitial <> "" Then
                                                emlLine = emlLine + AddressItem.MiddleInitial + " "
                                            End If
                                            ' LastName adds no trailing space, so Title "Dr.",
                                            ' FirstName "Anna" and LastName "Muster" give "Dr.
                                            ' Anna Muster", while an empty LastName leaves "Dr.
                                            ' Anna " with its space.
                                            If AddressItem.LastName <> "" Then
                                                emlLine = emlLine + AddressItem.LastName
                                            End If

                                            ' An empty boundary marks a contact without a photo.
                                            ' The photo part further down runs only when an
                                            ' attachment exists.
                                            AnhangBoundary = ""
                                            ' With an attachment, the vCard is wrapped in
                                            ' multipart/related so the photo part can be
                                            ' referenced. The boundary is "=-" plus the current
                                            ' ticks in hex.
                                            If AddressItem.Attachments.Count > 0 Then
                                                ' The boundary is computed once per contact and
                                                ' reused for every delimiter in this file, including
                                                ' the closing one.
                                                AnhangBoundary = "=-" + DateTime.Now.Ticks.ToString("x")
                                                ' With a photo, Subject appears both in the outer
                                                ' headers and in the headers of the vCard part.
                                                PrintLine(2, "Subject: " + emlLine)
                                                PrintLine(2, "MIME-Version: 1.0")
                                                PrintLine(2, "Content-Type: multipart/related; boundary=" + Chr(34) + AnhangBoundary + Chr(34))
                                                PrintLine(2, "")
                                                PrintLine(2, "This is a multi-part message in MIME format.")
                                                PrintLine(2, "")
                                                PrintLine(2, "--" + AnhangBoundary)
                                            End If
                                            ' Without a photo these are the message's own headers.
                                            ' With one, they become the headers of the first part.
                                            PrintLine(2, "Subject: " & emlLine)
                                            PrintLine(2, "Date: " & NewDate(CStr(emlDate)))
                                            PrintLine(2, "Content-Type: text/vcard; charset=" + Chr(34) + "iso-8859-1" + Chr(34))
                                            PrintLine(2, "Content-Transfer-Encoding: 8bit")
                                            PrintLine(2, "")
                                            PrintLine(2, "BEGIN:VCARD")

                                            ' The vCard N order is family;given;additional;prefix,
                                            ' so Title goes into the prefix slot.
                                            PrintLine(2, "N:" + AddressItem.LastName + ";" + AddressItem.FirstName + ";" + AddressItem.MiddleInitial + ";" + AddressItem.Title + ";")
                                            ' FN repeats the display name built above, the same
                                            ' text as Subject.
                                            PrintLine(2, "FN:" & emlLine)

                                            ' From MajorVersion 10 on, the extended fields are
                                            ' read through GetField. Older versions get only the
                                            ' basic property set in the Else branch.
                                            If dvApp.MajorVersion >= 10 Then

                                                ' ORG holds company and department, separated by
                                                ' ";", the vCard unit separator.
                                                PrintLine(2, "ORG:" + AddressItem.Company + ";" + AddressItem.GetField("Department"))

                                                emlLine = AddressItem.LastName + ", " + AddressItem.FirstName
                                                If AddressItem.MiddleInitial <> "" Then
                                                    emlLine = emlLine + " " + AddressItem.MiddleInitial
                                                End If
                                                If AddressItem.Company <> "" Then
                                                    ' "\n" is the vCard escape for a line break, so
                                                    ' X-FILE-AS becomes "Last, First Middle" with the
                                                    ' company on a second line.
                                                    emlLine = emlLine + "\n" + AddressItem.Company
                                                End If

                                                PrintLine(2, "X-FILE-AS:" + emlLine)

                                                ' From here on, the work address, the office and
                                                ' private phones, both fax numbers, mobile, both
                                                ' e-mails, URL and birthday are always written, even
                                                ' when empty. The other fields are written only when
                                                ' non-empty.
                                                If AddressItem.GetField("JobTitle") <> "" Then PrintLine(2, "TITLE:" + AddressItem.GetField("JobTitle"))
                                                ' The two leading empty slots are the post office
                                                ' box and the extended address of the vCard ADR
                                                ' value, followed by street, city, state, zip code
                                                ' and country.
                                                PrintLine(2, "ADR;TYPE=WORK,PREF:;;" + AddressItem.Street + ";" + AddressItem.City + ";" + AddressItem.State + ";" + AddressItem.ZipCode + ";" + AddressItem.Country)
                                                ' The concatenation is empty only when all five home
                                                ' address fields are empty, and only then is the
                                                ' line left out.
                                                If AddressItem.GetField("HomeStreet") & AddressItem.GetField("HomeCity") & AddressItem.GetField("HomeState") & AddressItem.GetField("HomeZip") & AddressItem.GetField("HomeCountry") <> "" Then
                                                    PrintLine(2, "ADR;TYPE=HOME:;;" + AddressItem.GetField("HomeStreet") + ";" + AddressItem.GetField("HomeCity") + ";" + AddressItem.GetField("HomeState") + ";" + AddressItem.GetField("HomeZip") + ";" + AddressItem.GetField("HomeCountry"))
                                                End If
                                                ' The second home address is written with
                                                ' TYPE=OTHER, under the same all-empty rule.
                                                If AddressItem.GetField("Home2Street") & AddressItem.GetField("Home2City") & AddressItem.GetField("Home2State") & AddressItem.GetField("Home2Zip") & AddressItem.GetField("Home2Country") <> "" Then
                                                    PrintLine(2, "ADR;TYPE=OTHER:;;" + AddressItem.GetField("Home2Street") + ";" + AddressItem.GetField("Home2City") + ";" + AddressItem.GetField("Home2State") + ";" + AddressItem.GetField("Home2Zip") + ";" + AddressItem.GetField("Home2Country"))
                                                End If

                                                PrintLine(2, "TEL;TYPE=VOICE,WORK:" + AddressItem.PhoneOffice)
                                                PrintLine(2, "TEL;TYPE=VOICE,HOME:" + AddressItem.PhonePrivate)
                                                If AddressItem.GetField("PhoneOther") <> "" Then PrintLine(2, "TEL;TYPE=VOICE:" + AddressItem.GetField("PhoneOther"))

                                                PrintLine(2, "TEL;TYPE=FAX,WORK:" + AddressItem.FaxNumber)
                                                ' AltFaxNumber is written as the home fax.
                                                PrintLine(2, "TEL;TYPE=FAX,HOME:" + AddressItem.AltFaxNumber)
                                                If AddressItem.GetField("FaxOther") <> "" Then PrintLine(2, "TEL;TYPE=FAX:" + AddressItem.GetField("FaxOther"))

                                                PrintLine(2, "TEL;TYPE=CELL:" + AddressItem.PhoneMobile)

                                                ' Each extra phone number gets a line only when it
                                                ' has a value. X-COMPANY, X-ASSISTENT, X-CALLBACK
                                                ' and X-RADIO are non-standard types and are written
                                                ' as they stand.
                                                If AddressItem.GetField("PhoneCompany") <> "" Then PrintLine(2, "TEL;TYPE=X-COMPANY:" + AddressItem.GetField("PhoneCompany"))
                                                If AddressItem.GetField("PhoneAssistant") <> "" Then PrintLine(2, "TEL;TYPE=X-ASSISTENT:" + AddressItem.GetField("PhoneAssistant"))
                                                If AddressItem.GetField("PhoneCallback") <> "" Then PrintLine(2, "TEL;TYPE=X-CALLBACK:" + AddressItem.GetField("PhoneCallback"))
                                                If AddressItem.GetField("PhoneISDN") <> "" Then PrintLine(2, "TEL;TYPE=ISDN:" + AddressItem.GetField("PhoneISDN"))
                                                If AddressItem.GetField("PhoneCar") <> "" Then PrintLine(2, "TEL;TYPE=CAR:" + AddressItem.GetField("PhoneCar"))
                                                If AddressItem.GetField("PhonePager") <> "" Then PrintLine(2, "TEL;TYPE=PAGER:" + AddressItem.GetField("PhonePager"))
                                                If AddressItem.GetField("PhonePrimary") <> "" Then PrintLine(2, "TEL;TYPE=PREF:" + AddressItem.GetField("PhonePrimary"))
                                                If AddressItem.GetField("PhoneRadio") <> "" Then PrintLine(2, "TEL;TYPE=X-RADIO:" + AddressItem.GetField("PhoneRadio"))
                                                If AddressItem.GetField("Telex") <> "" Then PrintLine(2, "TEL;TYPE=X-TELEX:" + AddressItem.GetField("Telex"))

                                                ' EMail is the preferred work address, AltEMail the
                                                ' home address, and eMail3 an untyped third one.
                                                PrintLine(2, "EMAIL;TYPE=PREF,WORK:" + AddressItem.EMail)
                                                PrintLine(2, "EMAIL;TYPE=HOME:" + AddressItem.AltEMail)
                                                If AddressItem.GetField("eMail3") <> "" Then PrintLine(2, "EMAIL:" + AddressItem.GetField("eMail3"))

                                                PrintLine(2, "URL;TYPE=WORK:" + AddressItem.WebSite)

                                                ' All messenger IDs are joined into one ICQ line,
                                                ' separated by ", ". Each one has its service prefix
                                                ' except IMA-Other.
                                                emlLine = ""
                                                ' For example, IMA-Aol "a1" and IMA-Skype "s2" give
                                                ' "AOL:a1, Skype:s2".
                                                If AddressItem.GetField("IMA-Aol") <> "" Then emlLine = emlLine + "AOL:" + AddressItem.GetField("IMA-Aol")
                                                If AddressItem.GetField("IMA-ICQ") <> "" Then
                                                    If emlLine <> "" Then emlLine = emlLine + ", "
                                                    emlLine = emlLine + "ICQ:" + AddressItem.GetField("IMA-ICQ")
                                                End If
                                                If AddressItem.GetField("IMA-Msn") <> "" Then
                                                    If emlLine <> "" Then emlLine = emlLine + ", "
                                                    emlLine = emlLine + "MSN:" + AddressItem.GetField("IMA-Msn")
                                                End If
                                                If AddressItem.GetField("IMA-Other") <> "" Then
                                                    If emlLine <> "" Then emlLine = emlLine + ", "
                                                    emlLine = emlLine + AddressItem.GetField("IMA-Other")
                                                End If
                                                If AddressItem.GetField("IMA-Skype") <> "" Then
                                                    If emlLine <> "" Then emlLine = emlLine + ", "
                                                    emlLine = emlLine + "Skype:" + AddressItem.GetField("IMA-Skype")
                                                End If
                                                ' The ICQ line is written even when all messenger
                                                ' fields are empty, as "ICQ:" with no value.
                                                PrintLine(2, "ICQ:" + emlLine)

                                                PrintLine(2, "BDAY;VALUE=DATE:" & emlDateTime(AddressItem.Birthday))

                                                ' The anniversary goes through emlDateTime only when
                                                ' the field is non-empty.
                                                If AddressItem.GetField("AnniversaryDate") <> "" Then
                                                    PrintLine(2, "X-ANNIVERSARY;VALUE=DATE:" & emlDateTime(AddressItem.GetField("AnniversaryDate")))
                                                End If
                                                If AddressItem.GetField("Manager") <> "" Then PrintLine(2, "X-MANAGER:" + AddressItem.GetField("Manager"))
                                                If AddressItem.GetField("Assistant") <> "" Then PrintLine(2, "X-ASSISTANT:" + AddressItem.GetField("Assistant"))
                                                If AddressItem.GetField("Nickname") <> "" Then PrintLine(2, "NICKNAME:" + AddressItem.GetField("Nickname"))
                                            Else
                                                ' Versions below 10 get ORG without a department and
                                                ' none of the optional fields that are read through
                                                ' GetField.
                                                PrintLine(2, "ORG:" + AddressItem.Company)

                                                emlLine = AddressItem.LastName + ", " + AddressItem.FirstName
                                                If AddressItem.MiddleInitial <> "" Then
                                                    emlLine = emlLine + " " + AddressItem.MiddleInitial
                                                End If
                                                If AddressItem.Company <> "" Then
                                                    emlLine = emlLine + "\n" + AddressItem.Company
                                                End If

                                                PrintLine(2, "X-FILE-AS:" + emlLine)

                                                PrintLine(2, "ADR;TYPE=WORK,PREF:;;" + AddressItem.Street + ";" + AddressItem.City + ";" + AddressItem.State + ";" + AddressItem.ZipCode + ";" + AddressItem.Country)
                                                PrintLine(2, "TEL;TYPE=VOICE,WORK:" + AddressItem.PhoneOffice)
                                                PrintLine(2, "TEL;TYPE=VOICE,HOME:" + AddressItem.PhonePrivate)
                                                PrintLine(2, "TEL;TYPE=FAX,WORK:" + AddressItem.FaxNumber)
                                                PrintLine(2, "TEL;TYPE=FAX,HOME:" + AddressItem.AltFaxNumber)
                                                PrintLine(2, "TEL;TYPE=CELL:" + AddressItem.PhoneMobile)
                                                PrintLine(2, "EMAIL;TYPE=PREF,WORK:" + AddressItem.EMail)
                                                PrintLine(2, "EMAIL;TYPE=HOME:" + AddressItem.AltEMail)
                                                PrintLine(2, "URL;TYPE=WORK:" + AddressItem.WebSite)
                                                PrintLine(2, "BDAY;VALUE=DATE:" & emlDateTime(AddressItem.Birthday))
                                            End If

                                            emlLine = ""
                                            ' Numeric categories are resolved by ReadDvCategories,
                                            ' and PDACategory is appended after a ";". If both are
                                            ' empty, no CATEGORIES line is written.
                                            If AddressItem.Category <> 0 Then emlLine = ReadDvCategories(AddressItem.Category)
                                            If AddressItem.PDACategory <> "" Then
                                                If emlLine <> "" Then emlLine = emlLine + ";"
                                                emlLine = emlLine + AddressItem.PDACategory
                                            End If
                                            If emlLine <> "" Then PrintLine(2, "CATEGORIES:" + emlLine)

                                            If AddressItem.Notes <> "" Then
                                                ' Note line breaks become the vCard escape "\n".
                                                If InStr(AddressItem.Notes, vbNewLine) <> 0 Then
                                                    DvLine = Replace(AddressItem.Notes, vbNewLine, "\n")
                                                Else
                                                    DvLine = AddressItem.Notes
                                                End If
                                                PrintLine(2, "NOTE:" + DvLine)
                                            End If

                                            ' The same ID serves as the vCard UID, the PHOTO cid
                                            ' reference and the photo part's Content-Id. These
                                            ' three must stay equal for the photo to resolve.
                                            DvVCardID = Guid.NewGuid.ToString
                                            ' PHOTO is written only when there is an attachment,
                                            ' and it refers to the part that follows END:VCARD.
                                            If AddressItem.Attachments.Count > 0 Then PrintLine(2, "PHOTO;VALUE=URI:cid:" & DvVCardID & "@" & KerioDomain)
                                            PrintLine(2, "UID:" & DvVCardID)
                                            PrintLine(2, "END:VCARD")

                                            ' --- Fügt das nachfolgende Attachment als Foto ein ---
                                            If AddressItem.Attachments.Count > 0 Then
                                                ' Only the first attachment is exported, as the
                                                ' contact photo.
                                                AnhangName = AddressItem.Attachments.Item(0).FileName

                                                ' A photo file that is missing gives an empty part,
                                                ' not the photo of the contact before.
                                                buffer = New Byte() {}
                                                ' A readable _Path is used directly, as in an
                                                ' unpacked archive.
                                                If File.Exists(AddressItem.Attachments.Item(0)._Path) Then
                                                    buffer = File.ReadAllBytes(AddressItem.Attachments.Item(0)._Path)
                                                ElseIf DvArchive.Packed Then
                                                    ' In a packed archive, the attachment is copied out
                                                    ' to .\tmp, read and then deleted.
                                                    AddressItem.Attachments.Item(0).CopyOut(".\tmp", AddressItem.Attachments.Item(0).FileName)
                                                    ' CopyOut writes the attachment under its own name
                                                    ' into .\tmp, where it is read and then removed.
                                                    buffer = File.ReadAllBytes(".\tmp\" & AddressItem.Attachments.Item(0).FileName)
                                                    Kill(".\tmp\" & AddressItem.Attachments.Item(0).FileName)
                                                End If

                                                emlLine = ToBase64(buffer)

                                                PrintLine(2, "")
                                                ' The photo part is delimited by the same boundary
                                                ' as the vCard part.
                                                PrintLine(2, "--" + AnhangBoundary)
                                                ' The MIME type comes from the text after the last
                                                ' dot, and unknown extensions are sent as
                                                ' image/jpeg. A name without a dot gets no
                                                ' Content-Type line.
                                                For CounterPictVar = Len(AnhangName) To 1 Step -1
                                                    ' The scan runs backwards, so only the last
                                                    ' extension counts. For example, "bild.tar.PNG"
                                                    ' gives "png" and image/png.
                                                    If Mid(AnhangName, CounterPictVar, 1) = "." Then
                                                        Select Case LCase(Mid(AnhangName, CounterPictVar + 1))
                                                            Case "bmp"
                                                                PrintLine(2, "Content-Type: image/bmp; name=" + Chr(34) + AnhangName + Chr(34))
                                                            Case "gif"
                                                                PrintLine(2, "Content-Type: image/gif; name=" + Chr(34) + AnhangName + Chr(34))
                                                            Case "jpg", "jpeg", "jpe"
                                                                PrintLine(2, "Content-Type: image/jpeg; name=" + Chr(34) + AnhangName + Chr(34))
                                                            Case "png"
                                                                PrintLine(2, "Content-Type: image/png; name=" + Chr(34) + AnhangName + Chr(34))
                                                            Case "tif", "tiff"
                                                                PrintLine(2, "Content-Type: image/tiff; name=" + Chr(34) + AnhangName + Chr(34))
                                                            Case Else
                                                                PrintLine(2, "Content-Type: image/jpeg; name=" + Chr(34) + AnhangName + Chr(34))
                                                        End Select
                                                        Exit For
                                                    End If
                                                Next

                                                ' The file name is given both as name in
                                                ' Content-Type and in Content-Disposition.
                                                PrintLine(2, "Content-Disposition: attachment; filename=" + Chr(34) + AnhangName + Chr(34))
                                                PrintLine(2, "Content-Transfer-Encoding: base64")
                                                ' Content-Id wraps the same GUID@KerioDomain text
                                                ' that the PHOTO line names after "cid:".
                                                PrintLine(2, "Content-Id: <" + DvVCardID + "@" + KerioDomain + ">")
                                                PrintLine(2, "")

                                                ' Base64 output is wrapped at 76 characters per
                                                ' line, the MIME line limit.
                                                Do While Len(emlLine) > 76
                                                    ' For example, 200 encoded characters are written as
                                                    ' lines of 76, 76 and 48.
                                                    PrintLine(2, Mid(emlLine, 1, 76))
                                                    emlLine = Mid(emlLine, 77)
                                                Loop
                                                PrintLine(2, emlLine)

                                                ' The boundary with two trailing dashes closes the
                                                ' multipart message.
                                                PrintLine(2, "--" + AnhangBoundary + "--")
                                            End If

                                            ' The export is logged before the file is closed, so a
                                            ' close error appears after the export line.
                                            WriteLine(1, "Export DvAddressItem", DvArchiveID, Mid(emlPathFileName, Len(KerioMail) + 7), AddressItem.LastName, AddressItem.FirstName, AddressItem.MiddleInitial)
                                            Try
                                                FileClose(2)
                                            Catch ex As Exception
                                                FehlerText = "Fehler AdrFileClose, " & Fehlermeldung(ex.ToString) & "," & DvText
                                                WriteLine(1, FehlerText)
                                                FehlerInfo = FehlerInfo & FehlerText & vbLf
                                                Fehler = Fehler + 1
                                            End Try
                                        Catch ex As Exception

                                            ' The close is tried on its own, so a failure there is
                                            ' logged as a second error and the open error is still
                                            ' recorded after it.
                                            Try
                                                FileClose(2)
                                            Catch ex2 As Exception
                                                FehlerText = "Fehler AdrFileOpenClose, " & Fehlermeldung(ex2.ToString) & "," & DvText
                                                WriteLine(1, FehlerText)
                                                FehlerInfo = FehlerInfo & FehlerText & vbLf
                                                Fehler = Fehler + 1
                                            End Try

                                            FehlerText = "Fehler AdrFileOpen, " & Fehlermeldung(ex.ToString) & "," & DvText
                                            WriteLine(1, FehlerText)
                                            FehlerInfo = FehlerInfo & FehlerText & vbLf
                                            Fehler = Fehler + 1
                                        End Try
                                    End If
                                Catch ex As Exception
                                    ' DvText was cleared above, so this line names the item by
                                    ' archive id, index and target path instead.
                                    FehlerText = "Fehler, keine Zuweisung möglich, " & Fehlermeldung(ex.ToString) & "," & DvArchiveID & "," & Counter & "," & Mid(emlPathFileName, Len(KerioMail) + 7)
                                    WriteLine(1, FehlerText)
                                    FehlerInfo = FehlerInfo & FehlerText & vbLf
                                    Fehler = Fehler + 1
                                End Try
                                WriteAdr = False
                            End If

                            ' The file's date is set to emlDate, the item's StatusTime. Skipped
                            ' items and files that were never written are left alone.
                            If Not Skipped Then
                                If File.Exists(emlPathFileName) Then ChangeFileDateTime(emlPathFileName, emlDate)
                            Else
                                ' Reset here, so only the filtered item itself is left without a
                                ' date.
                                Skipped = False
                            End If

                        Next

                    Else
                        ' -1 makes the "+ CounterVar + 1" terms in the status lines add nothing
                        ' when the archive has no items.
                        CounterVar = -1
                    End If ' --- Ende eines Archives

                    ' The Catch of this Try logs a status.fld failure. The row's .eml files stay
                    ' written either way.
                    Try
                        ' A full rewrite happens only when CheckBox232 is checked or the file is
                        ' missing. In every other case, the existing file is patched in place
                        ' below.
                        If CheckBox232.Checked Or Not File.Exists(KerioMail & "\mail\" & KerioFolder & "\status.fld") Then

                            FileOpen(2, KerioMail & "\mail\" & KerioFolder & "\status.fld", OpenMode.Output)

                            ' DvDisplayType 4, 6 and 10 come from DisplayType or from the path suffix
                            ' check above. Each selects a matching pair of T line and WIPF class,
                            ' and everything else is written as T0 / WIPF.Note.
                            If DvDisplayType = 4 Then
                                PrintLine(2, "T1")
                            ElseIf DvDisplayType = 6 Then
                                PrintLine(2, "T2")
                            ElseIf DvDisplayType = 10 Then
                                PrintLine(2, "T3")
                            Else
                                PrintLine(2, "T0")
                            End If

                            ' A full rewrite gives the folder a new GUID each time, so with
                            ' CheckBox232 checked every run replaces an existing folder id.
                            PrintLine(2, Guid.NewGuid.ToString)
                            ' This is the same V encoding as for new parent folders: UTC creation
                            ' seconds since 1970 in 8 hex digits.
                            FolderTime = CInt((Directory.GetCreationTime(KerioMail & "\" & "mail" & "\" & KerioFolder).ToUniversalTime - New DateTime(1970, 1, 1, 0, 0, 0)).TotalSeconds())
                            PrintLine(2, "V" & Strings.Right("00000000" & Convert.ToString(FolderTime, 16), 8))
                            ' U becomes the next free number after the last index used, and M
                            ' becomes the old count plus this archive's indices minus each skip
                            ' counted down in emlMID. For an empty archive, CounterVar is -1, so
                            ' both stay unchanged.
                            PrintLine(2, "U" & Strings.Right("00000000" & Convert.ToString(emlUID + CounterVar + 1, 16), 8))
                            ' For example, a new folder (emlUID 1, emlMID 0) with 10 items, 2 of
                            ' them filtered, ends with CounterVar 9 and emlMID -2. That gives U =
                            ' 1 + 9 + 1 = 11, written "U0000000b", and M = -2 + 9 + 1 = 8.
                            PrintLine(2, "M" & Trim(emlMID + CounterVar + 1))

                            ' FLDStatus applied to these class lines gives back the T value
                            ' written above. From the sixth character, "WIPF.Task" reads "Task",
                            ' which maps to T3.
                            If DvDisplayType = 4 Then
                                PrintLine(2, "WIPF.Contact")
                            ElseIf DvDisplayType = 6 Then
                                PrintLine(2, "WIPF.Appointment")
                            ElseIf DvDisplayType = 10 Then
                                PrintLine(2, "WIPF.Task")
                            Else
                                PrintLine(2, "WIPF.Note")
                            End If

                            FileClose(2)
                        Else

                            ' Rename fails if status.bak already exists, so an old backup is
                            ' removed first. The old file is then copied line by line, only U and
                            ' M are replaced, and all other lines are kept.
                            If File.Exists(KerioMail & "\mail\" & KerioFolder & "\status.bak") Then Kill(KerioMail & "\mail\" & KerioFolder & "\status.bak")
                            ' The old file becomes status.bak and is read back as number 2, while
                            ' number 3 writes the new status.fld. This is why number 3 was freed
                            ' at the start.
                            Rename(KerioMail & "\mail\" & KerioFolder & "\status.fld", KerioMail & "\mail\" & KerioFolder & "\status.bak")
                            FileOpen(2, KerioMail & "\mail\" & KerioFolder & "\status.bak", OpenMode.Input)
                            FileOpen(3, KerioMail & "\mail\" & KerioFolder & "\status.fld", OpenMode.Output)

                            ' The T, GUID, V and class lines are copied unchanged, so only the
                            ' numbering moves forward.
                            While Not EOF(2)
                                DvText = LineInput(2)
                                If Mid(DvText, 1, 1) = "U" Then
                                    ' U and M get the same values a full rewrite would write.
                                    PrintLine(3, "U" & Strings.Right("00000000" & Convert.ToString(emlUID + CounterVar + 1, 16), 8))
                                ElseIf Mid(DvText, 1, 1) = "M" Then
                                    PrintLine(3, "M" & Trim(emlMID + CounterVar + 1))
                                Else
                                    PrintLine(3, DvText)
                                End If
                            End While

                            FileClose(2)
                            FileClose(3)

                            ' After new messages have been added, an existing index.fld is moved
                            ' aside as index.bad. An older index.bad is deleted first so the
                            ' rename can succeed.
                            If File.Exists(KerioMail & "\mail\" & KerioFolder & "\index.fld") Then
                                If File.Exists(KerioMail & "\mail\" & KerioFolder & "\index.bad") Then Kill(KerioMail & "\mail\" & KerioFolder & "\index.bad")
                                ' index.fld is moved aside only in this patch branch, not on a
                                ' full rewrite.
                                Rename(KerioMail & "\mail\" & KerioFolder & "\index.fld", KerioMail & "\mail\" & KerioFolder & "\index.bad")
                            End If

                        End If
                        Counter = 0
                    Catch ex As Exception
                        ' Unlike the other errors, this one is not added to FehlerInfo, so it
                        ' shows in the log body and in the count but not in the closing error
                        ' list.
                        WriteLine(1, "Fehler mit Status.fld", Fehlermeldung(ex.ToString), KerioMail & "\mail\" & KerioFolder & "\status.fld")
                        Fehler = Fehler + 1
                    End Try

                Else
                    'End of If Len
                    FehlerText = "Fehler Verzeichnistiefe: Der Ordner '" & KerioMail & "\mail\" & KerioFolder & "' konnte nicht angelegt werden."
                    ' The folder is skipped as a whole and counted once, not once per item.
                    WriteLine(1, FehlerText)
                    FehlerInfo = FehlerInfo & FehlerText & vbLf
                    Fehler = Fehler + 1
                End If

            Next

            ' The last fax image in .\tmp is removed once all folders are done.
            If File.Exists(".\tmp\telefax.tif") Then Kill(".\tmp\telefax.tif")

            Try
                ' Errors are ignored here, including the case where the temp archive was never
                ' opened.
                DvArchiveTemp.Delete(True)
            Catch ex As Exception
            End Try

            ' The summary always lists users, objects, filtered items and errors. The detailed
            ' filter and error lists follow only when their counts are above zero.
            PrintLine(1, "Ende der Einzelaufstellung (" & DvGesamt & " Benutzer, " & GesamtObj & " Objekte, " & FilterT & " Filter, " & Fehler & " Fehler)")
            PrintLine(1, "")
            ' FilterInfo begins with the heading line set at load, followed by one line per
            ' filtered item.
            If FilterT > 0 Then
                PrintLine(1, FilterInfo)
                PrintLine(1, "Anzahl Filter = " & FilterT)
                PrintLine(1, "")
            End If
            ' FehlerInfo is built the same way, with the heading from load and one line per error.
            If Fehler > 0 Then
                PrintLine(1, FehlerInfo)
                PrintLine(1, "Anzahl Fehler = " & Fehler)
                PrintLine(1, "")
            End If
            PrintLine(1, "Migration abgeschlossen")
            PrintLine(1, Now)
            ' Closing number 1 flushes the log and ends it for this run.
            FileClose(1)

        End If

    End Sub

End Class
