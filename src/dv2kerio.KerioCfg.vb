' Rewrites the mail server configuration file line by line to insert the built-in admin account,
' POP3 accounts, domains, a scheduler entry and an SMTP relay from the form's tables. CfgFilePlace
' first decides whether to edit the file in place or a copy under the application's cfg folder.
' BackupFile then renames that file to a numbered backup. SaveKerioCfg reads the backup as file
' number 1 and writes the new file under the original name as file number 2. Progress and errors
' are appended to RichTextBox501.
Imports System.IO

Partial Public Class dv2kerio
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Works as a line-driven state machine over the backup: opening tags of known sections switch
    ''' a flag on, the matching closing tag switches it off, and the flags decide whether an input
    ''' line is replaced, copied or dropped.
    ''' </summary>
    Private Sub SaveKerioCfg()
        'Diese Sub schreibt Administratorkonto, POP3 Konten, Domänen, Scheduler und Relay in die Konfigurationsdatei von Kerio

        Dim strFileName As String
        Dim InString As String
        Dim RowCount As Integer = 1
        ' Each In* flag is True only between a section's opening tag and its closing tag, and the
        ' branches below test them in a fixed order.
        Dim InTable As Boolean = False
        Dim InList As Boolean = False
        Dim InDomains As Boolean = False
        Dim InScheduler As Boolean = False
        Dim InRelay As Boolean = False
        Dim InWeb As Boolean = False
        Dim row As Object
        Dim frow As Object
        Dim RowStr As String
        Try
            ' Must run before FileOpen(2), because CfgFilePlace itself opens and closes file
            ' number 2 while it checks write access.
            strFileName = CfgFilePlace("\mailserver.cfg")


            ' The original is renamed to the backup and read from there, so the output can be
            ' written under the original name. If no file exists, BackupFile returns an empty
            ' name, this open throws, and the Catch below reports the error.
            FileOpen(1, BackupFile(strFileName), OpenMode.Input)
            FileOpen(2, strFileName, OpenMode.Output)

            RichTextBox501.Text = RichTextBox501.Text & "Bearbeite Kerio's MAILSERVER.CFG" & vbLf

            Do While Not EOF(1)
                InString = LineInput(1)
                'Adminkonto 
                If InStr(LCase(InString), "<table name=""administration"">") <> 0 Then
                    InTable = True
                    RichTextBox501.Text = RichTextBox501.Text & "Aktiviere internes Administratorkonto, Passwort=""""" & vbLf
                    PrintLine(2, "<table name=""Administration"">")
                ElseIf InStr(InString, "<variable name=""BuiltInAdminEnabled"">") And InTable Then
                    PrintLine(2, "  <variable name=""BuiltInAdminEnabled"">1</variable>")
                ElseIf InStr(InString, "<variable name=""BuiltInAdminUsername"">") And InTable Then
                    PrintLine(2, "  <variable name=""BuiltInAdminUsername"">Admin</variable>")
                ElseIf InStr(InString, "<variable name=""BuiltInAdminPassword"">") And InTable Then
                    PrintLine(2, "  <variable name=""BuiltInAdminPassword""></variable>")
                ElseIf InStr(InString, "<variable name=""ConfigWizardDone"">") And InTable Then
                    PrintLine(2, "  <variable name=""ConfigWizardDone"">1</variable>")
                ElseIf InStr(InString, "</table>") And InTable Then
                    InTable = False
                    PrintLine(2, "</table>")
                ElseIf InStr(LCase(InString), "<list name=""pop3"">") <> 0 Then
                    InList = True
                    ' If the box is checked but dtGrab is empty, only the list header is written,
                    ' and the original items are dropped, because no later branch copies lines
                    ' while InList is set and the box is checked.
                    If CheckBox233.Checked And dtGrab.Rows.Count > 0 Then
                        RichTextBox501.Text = RichTextBox501.Text & "Lege POP3 Provider Konten an" & vbLf
                        PrintLine(2, "<list name=""Pop3"">")
                        RowCount = 1
                        For Each row In dtGrab.Rows
                            PrintLine(2, "  <listitem>")

                            ' The account name is escaped as the footer below.
                            RowStr = Replace(Replace(Replace(row(4), "&", "&amp;"), "<", "&lt;"), ">", "&gt;")
                            PrintLine(2, "    <variable name=""User"">" & RowStr & "</variable>")
                            PrintLine(2, "    <variable name=""Server"">" & row(0) & "</variable>")
                            PrintLine(2, "    <variable name=""Port"">" & row(1) & "</variable>")
                            PrintLine(2, "    <variable name=""SslMode"">0</variable>")
                            PrintLine(2, "    <variable name=""Mbox"">" & RowStr & "</variable>")
                            PrintLine(2, "    <variable name=""Auth_type"">0</variable>")
                            PrintLine(2, "    <variable name=""Password""></variable>")
                            PrintLine(2, "    <variable name=""Max_msgcount"">0</variable>")
                            PrintLine(2, "    <variable name=""Max_msgsize"">0</variable>")
                            PrintLine(2, "    <variable name=""DropDuplicates"">0</variable>")
                            PrintLine(2, "    <variable name=""Description"">" & RowStr & "</variable>")
                            PrintLine(2, "    <variable name=""Enabled"">1</variable>") 'Kerio2 422x hat unsere Abholung deaktiviert ausgeliefert
                            ' A new GUID is generated on every run, so each save gives the
                            ' accounts fresh identifiers.
                            PrintLine(2, "    <variable name=""Guid"">" & System.Guid.NewGuid.ToString & "</variable>")
                            PrintLine(2, "    <variable name=""LeaveOnServerEnabled"">0</variable>")
                            PrintLine(2, "    <variable name=""RemoveAfterPeriodEnabled"">0</variable>")
                            PrintLine(2, "    <variable name=""RemoveAfterPeriodValue"">10</variable>")


                            PrintLine(2, "  </listitem>")
                            RowCount = RowCount + 1
                            ' RowCount starts at 1 and becomes 2 after the first account, so with
                            ' Tester set exactly one POP3 account is written.
                            If Tester And RowCount >= 2 Then Exit For
                        Next
                    Else
                        PrintLine(2, "<list name=""Pop3"">")
                    End If
                ElseIf InStr(InString, "</list>") And InList Then
                    InList = False
                    PrintLine(2, "</list>")
                ElseIf InList = True And CheckBox233.Checked = False Then
                    PrintLine(2, InString)
                ElseIf InStr(LCase(InString), "<list name=""domain"">") <> 0 Then
                    InDomains = True
                    If CheckBox233.Checked Then
                        RichTextBox501.Text = RichTextBox501.Text & "Lege Domäne(n) an" & vbLf

                        RowCount = 1
                        PrintLine(2, "<list name=""Domain"">")

                        For Each row In dtDomain.Rows

                            PrintLine(2, "  <listitem>")

                            PrintLine(2, "    <variable name=""Domain"">" & row(0) & "</variable>")
                            ' The domain equal to ComboBox221.Text gets Type 0; every other domain
                            ' gets Type 1. With domains "a.de" and "b.de" and "b.de" selected,
                            ' "a.de" is written with 1 and "b.de" with 0.
                            If row(0) = ComboBox221.Text Then
                                PrintLine(2, "    <variable name=""Type"">0</variable>")
                            Else
                                PrintLine(2, "    <variable name=""Type"">1</variable>")
                            End If
                            PrintLine(2, "    <variable name=""Alias""></variable>")
                            PrintLine(2, "    <variable name=""Guid"">" & System.Guid.NewGuid.ToString & "</variable>")
                            PrintLine(2, "    <variable name=""StoreType"">0</variable>")
                            PrintLine(2, "    <variable name=""BindIp"">0.0.0.0</variable>")
                            PrintLine(2, "    <variable name=""FwMode"">0</variable>")
                            PrintLine(2, "    <variable name=""FwHost""></variable>")
                            PrintLine(2, "    <variable name=""FwPort"">0</variable>")
                            PrintLine(2, "    <variable name=""FwOffline"">0</variable>")
                            PrintLine(2, "    <variable name=""FwAliasMode"">0</variable>")
                            PrintLine(2, "    <variable name=""NtAuthDomain""></variable>")
                            PrintLine(2, "    <variable name=""PamService""></variable>")
                            PrintLine(2, "    <variable name=""KerberosRealm""></variable>")
                            PrintLine(2, "    <variable name=""MaxOutgoingMessageSize"">0</variable>")
                            PrintLine(2, "    <variable name=""TestSpoofedSenders"">1</variable>")

                            ' Reset for every domain, so a domain without a matching footer row
                            ' still reaches the empty-footer line below.
                            RowStr = ""

                            If dtFooter.Rows.Count > 0 Then
                                For Each frow In dtFooter.Rows
                                    ' Footer rows are matched by domain name in column 0; the
                                    ' value "keine" in column 1 counts as no footer. Only the
                                    ' first match is used because of the Exit For.
                                    If row(0) = frow(0) And frow(1) <> "keine" Then
                                        RowStr = UTF8toAnsi(frow(1))
                                        ' "&" must be escaped first, or the "&" in "&lt;" and
                                        ' "&gt;" would be escaped again. Example: "a<b & c"
                                        ' becomes "a&lt;b &amp; c".
                                        RowStr = Replace(RowStr, "&", "&amp;")
                                        RowStr = Replace(RowStr, "<", "&lt;")
                                        RowStr = Replace(RowStr, ">", "&gt;")
                                        ' Column 2 marks an HTML footer, which is written with the
                                        ' "html:" prefix in front of the escaped text.
                                        If frow(2) = True Then
                                            PrintLine(2, "    <variable name=""Footer"">html:" & RowStr & "</variable>")
                                        Else
                                            PrintLine(2, "    <variable name=""Footer"">" & RowStr & "</variable>")
                                        End If
                                        Exit For
                                    End If
                                Next
                            End If

                            If RowStr = "" Then
                                PrintLine(2, "    <variable name=""Footer""></variable>")
                            End If
                            PrintLine(2, "    <variable name=""FooterEnabled"">1</variable>")
                            PrintLine(2, "    <variable name=""localDomainInsertFooter"">1</variable>")
                            PrintLine(2, "    <variable name=""PutLineAboveHtmlFooter"">0</variable>")
                            PrintLine(2, "    <variable name=""Description""></variable>")
                            PrintLine(2, "    <variable name=""DeletedMsgExpiration"">0</variable>")
                            PrintLine(2, "    <variable name=""MaxUserCount"">0</variable>")
                            PrintLine(2, "    <variable name=""AutoDeleteDeletedItemsEnabled"">0</variable>")
                            PrintLine(2, "    <variable name=""AutoDeleteDeletedItemsDays"">30</variable>")
                            PrintLine(2, "    <variable name=""AutoDeleteJunkEmailEnabled"">0</variable>")
                            PrintLine(2, "    <variable name=""AutoDeleteJunkEmailDays"">30</variable>")
                            PrintLine(2, "    <variable name=""AutoDeleteSentItemsEnabled"">0</variable>")
                            PrintLine(2, "    <variable name=""AutoDeleteSentItemsDays"">30</variable>")
                            PrintLine(2, "    <variable name=""AutoDeleteGlobalEnabled"">0</variable>")
                            PrintLine(2, "    <variable name=""AutoDeleteGlobalDays"">1095</variable>")
                            PrintLine(2, "    <variable name=""AliasType"">0</variable>")
                            PrintLine(2, "    <variable name=""NewName""></variable>")
                            PrintLine(2, "    <variable name=""UserPasswordExpirationEnabled"">0</variable>")
                            PrintLine(2, "    <variable name=""UserPasswordExpirationDays"">180</variable>")
                            PrintLine(2, "    <variable name=""UserPasswordExpirationHistoryCount"">6</variable>")
                            PrintLine(2, "    <variable name=""UserPasswordComplexityEnabled"">1</variable>")
                            PrintLine(2, "    <variable name=""UserPasswordComplexityMinimumLength"">8</variable>")
                            PrintLine(2, "    <variable name=""DkimEnabled"">0</variable>")
                            PrintLine(2, "  </listitem>")

                            RowCount = RowCount + 1
                        Next
                    Else
                        PrintLine(2, "<list name=""Domain"">")
                    End If
                ElseIf InStr(InString, "</list>") And InDomains = True Then
                    InDomains = False
                    PrintLine(2, "</list>")
                ElseIf InDomains = True And CheckBox233.Checked = False Then
                    PrintLine(2, InString)
                ElseIf InStr(LCase(InString), "<list name=""scheduler"">") <> 0 Then
                    InScheduler = True
                    If CheckBox233.Checked Then
                        PrintLine(2, "<list name=""Scheduler"">")
                        ' One disabled scheduler entry is written no matter how many POP3 rows
                        ' exist; with zero rows the list is written empty.
                        If dtGrab.Rows.Count >= 1 Then
                            RichTextBox501.Text = RichTextBox501.Text & "Lege POP3 Abholung im Taskplaner an (deaktiviert)" & vbLf

                            PrintLine(2, "  <listitem>")
                            PrintLine(2, "    <variable name=""TimeType"">0</variable>")
                            PrintLine(2, "    <variable name=""Time"">2</variable>")
                            PrintLine(2, "    <variable name=""TimeInt""></variable>")
                            PrintLine(2, "    <variable name=""AllowDial"">0</variable>")
                            PrintLine(2, "    <variable name=""Action"">2</variable>")
                            PrintLine(2, "    <variable name=""Desc"">POP3 Abholung</variable>")
                            PrintLine(2, "    <variable name=""Enabled"">0</variable>") 'Kerio2 422x hat unsere Abholung deaktiviert ausgeliefert
                            PrintLine(2, "    <variable name=""Guid"">" & System.Guid.NewGuid.ToString & "</variable>")
                            PrintLine(2, "  </listitem>")
                        End If
                    Else
                        PrintLine(2, "<list name=""Scheduler"">")
                    End If
                ElseIf InStr(InString, "</list>") And InScheduler Then
                    InScheduler = False
                    PrintLine(2, "</list>")
                ElseIf InScheduler = True And CheckBox233.Checked = False Then
                    PrintLine(2, InString)
                ElseIf InStr(LCase(InString), "<table name=""relay"">") <> 0 Then
                    InRelay = True
                    ' Only the first relay row with a non-empty server name is used; later rows
                    ' are ignored. Without such a row the table is written empty.
                    If CheckBox236.Checked And dtSMTPRelay.Rows.Count > 0 Then
                        PrintLine(2, "<table name=""Relay"">")
                        For Each row In dtSMTPRelay.Rows
                            ' The DBNull test comes first, and AndAlso skips the string comparison
                            ' for null cells.
                            If Not IsDBNull(row(0)) AndAlso row(0) <> "" Then
                                RichTextBox501.Text = RichTextBox501.Text & "Lege SMTP Relay Server an (deaktiviert)" & vbLf

                                PrintLine(2, "  <variable name=""ServerName"">" & row(0) & "</variable>")
                                PrintLine(2, "  <variable name=""ServerPort"">" & row(1) & "</variable>")
                                PrintLine(2, "  <variable name=""AuthEnabled"">1</variable>")
                                PrintLine(2, "  <variable name=""AuthType"">1</variable>")
                                PrintLine(2, "  <variable name=""AuthUser"">" & row(2) & "</variable>")
                                PrintLine(2, "  <variable name=""AuthPass""></variable>")
                                PrintLine(2, "  <variable name=""MaxReconnect"">3</variable>")
                                Exit For
                            End If
                        Next
                    Else
                        ' Unchecking the box here makes the "InRelay And not checked" branch below
                        ' copy the existing relay lines, so an empty relay table in the form keeps
                        ' the file's relay settings.
                        CheckBox236.Checked = False
                        PrintLine(2, "<table name=""Relay"">")
                    End If
                ElseIf InStr(InString, "</table>") And InRelay Then
                    InRelay = False
                    PrintLine(2, "</table>")
                ElseIf InRelay = True And CheckBox236.Checked = False Then
                    PrintLine(2, InString)
                ElseIf InList = False And InDomains = False And InScheduler = False And InRelay = False And InWeb = False Then
                    PrintLine(2, InString)
                End If
            Loop
            ' Both handles are closed only after the whole backup has been read, so the output is
            ' complete when no exception occurs.
            FileClose(1)

            FileClose(2)

        Catch ex As Exception
            ' Closes whichever of the two handles is open. The renamed backup stays on disk beside
            ' whatever was written so far.
            FileClose(1, 2)
            RichTextBox501.Text = RichTextBox501.Text & "Fehler beim Speichern der Kerio Konfiguration. Zugriffsrechte?" & vbLf
            Return
        End Try
    End Sub
    ''' <summary>
    ''' Returns the path to edit. Returns the configured path when it can be written, otherwise a
    ''' copy under Application.StartupPath\cfg, and sets CfgInStore when falling back to that copy.
    ''' </summary>
    Private Function CfgFilePlace(Filename As String) As String
        'Prüfen und Kopieren der CFG-Dateien mit Rückgabe des Pfades falls Ändern in Kerio auf gesperrt steht.
        'Backup der Datei wegen Recht

        Dim TestFile As String = ""
        Dim CfgFile As String


        ' The test name is the full path with its last character replaced by "!". For example,
        ' "...\mailserver.cfg" becomes "...\mailserver.cf!".
        TestFile = Mid(KerioPrg & Filename, 1, Len(KerioPrg & Filename) - 1) & "!"
        If (KerioPrg <> "" And File.Exists(KerioPrg & Filename)) Then
            Try
                ' Copying into the folder tests whether files can be created there. The following
                ' append tests whether the file itself can be written.
                File.Copy(KerioPrg & Filename, TestFile, True) ' Test schreibrechte

                ' Uses file number 2, which SaveKerioCfg only opens after this function has
                ' returned.
                FileOpen(2, KerioPrg & Filename, OpenMode.Append)

                PrintLine(2, "")
                FileClose(2)
                ' Copying the test file back restores the content from before the appended empty
                ' line, so the check leaves the file as it was.
                File.Copy(TestFile, KerioPrg & Filename, True)
                If File.Exists(TestFile) Then
                    Kill(TestFile)
                End If

                CfgFile = KerioPrg & Filename
            Catch ex As Exception
                ' Any failure in the write test lands here. The test file is removed so it is not
                ' left next to the configuration.
                If File.Exists(TestFile) Then
                    Kill(TestFile)
                End If
                ' The copy is made only once; an existing copy in the cfg folder is kept and
                ' edited again on later runs.
                If Not File.Exists(Application.StartupPath & "\cfg" & Filename) Then
                    If Not Directory.Exists(Application.StartupPath & "\cfg") Then
                        System.IO.Directory.CreateDirectory(Application.StartupPath & "\cfg")
                    End If
                    File.Copy(KerioPrg & Filename, Application.StartupPath & "\cfg" & Filename)
                End If
                CfgInStore = True

                CfgFile = Application.StartupPath & "\cfg" & Filename
            End Try
        Else
            ' Also used when KerioPrg is empty or the file is missing. The cfg folder is created,
            ' but no copy is made here, so the returned path may not exist yet.
            If File.Exists(TestFile) Then
                Kill(TestFile)
            End If
            If Not Directory.Exists(Application.StartupPath & "\cfg") Then
                System.IO.Directory.CreateDirectory(Application.StartupPath & "\cfg")
            End If
            CfgFile = Application.StartupPath & "\cfg" & Filename
        End If
        Return CfgFile

    End Function
    ''' <summary>
    ''' Renames an existing file to the first free numbered name and returns that name. If the file
    ''' does not exist, nothing happens and an empty string is returned.
    ''' </summary>
    Private Function BackupFile(Filename As String) As String
        'Erstellen einer Datei_vn.cfg sichert auch die ersterstellte dv2kerio Konfig
        Dim BkFile As String = ""
        Dim FileCount As Integer = 1

        If File.Exists(Filename) Then
            ' Mid drops the last four characters, assumed to be ".cfg". If "mailserver_v1.cfg" and
            ' "mailserver_v2.cfg" exist, the loop stops at 3 and the file becomes
            ' "mailserver_v3.cfg".
            Do While File.Exists(Mid(Filename, 1, Len(Filename) - 4) & "_v" & Trim(Str(FileCount)) & ".cfg")
                FileCount = FileCount + 1
            Loop
            BkFile = Mid(Filename, 1, Len(Filename) - 4) & "_v" & Trim(Str(FileCount)) & ".cfg"
            ' Rename moves the file rather than copying it, so the caller must write a new file
            ' under the original name.
            Rename(Filename, BkFile)
        End If
        Return BkFile
    End Function



End Class
