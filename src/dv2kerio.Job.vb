' Builds a migration job that maps every archive listed in dtArchive to a target folder path, then
' shows progress and the completion report on the form. CreateMigrationJob logs on through the
' DvApi32 COM object and resolves display names for each archive level. It places each archive
' under a matched Kerio user or under the public mailbox, fills dtMigrate with source ID, target
' path and item count, and adds the counts to GesamtObj. The transfer runs either synchronously
' through StartMigration or through the bgwMigrate BackgroundWorker, and both paths call
' MigrationJob and then MigrationEnd.
Partial Public Class dv2kerio
    Inherits System.Windows.Forms.Form


    Private Sub CreateMigrationJob()
        ' Logs on once with the server name from TextBox211 and the stored credentials; this one
        ' account serves every ArchiveFromID lookup below.
        Dim DvSession As DvApi32.IApplication = CreateObject("DVOBJAPILib.DvISEAPI")
        Dim DvAccount As DvApi32.Account = DvSession.Logon(TextBox211.Text, dvUsername, dvPassword, "", "", dvAuthStr)
        Dim row As DataRow
        Dim DvArchiveName As String
        Dim DvArchiveID As String
        Dim DvArchivePath As String
        Dim FolderName As String
        Dim DvUserArchiveRoot As String
        Dim i As Integer
        Dim l As Integer
        Dim ItemCount As Integer
        Dim p As Integer
        Dim KerioPath As String = ""
        Dim KerioMailbox As String
        Dim Path As String
        Dim UserShowname As String
        Dim MailAddress As String
        Dim ArchivePrefix As String
        Dim iPos As Integer
        Dim KerioMailAdr As String

        ToolStripStatusLabel1.Text = "Erstelle Job"
        ToolStripStatusLabel2.Text = ""
        RichTextBox501.Text = RichTextBox501.Text & "Erstelle Migrationsjob" & vbLf
        ' Target root for archives not mapped to a Kerio user: the bare public folder when
        ' GlobalPublic is set, otherwise the public folder under KerioDomain.
        If GlobalPublic = True Then
            KerioMailbox = "#public"
        Else
            KerioMailbox = KerioDomain & "\#public"
        End If
        ' Configuration is saved before mapping starts, and the user configuration only when
        ' CheckBox233 is set.
        If CheckBox233.Checked = True Or CheckBox235.Checked = True Or CheckBox236.Checked = True Then
            If CheckBox233.Checked = True Then
                SaveKerioUserCfg()
            End If
            SaveKerioCfg()
        End If

        ' Reset drops rows and columns alike, so the schema is rebuilt on every call.
        dtMigrate.Reset()
        dtMigrate.Columns.Add("DvArchive", Type.GetType("System.String"))
        dtMigrate.Columns.Add("MailStore", Type.GetType("System.String"))
        dtMigrate.Columns.Add("Count", Type.GetType("System.Int32"))
        For Each row In dtArchive.Rows
            DvArchiveName = LCase(Trim(row(0)))
            DvArchiveID = LCase(Mid(DvArchiveName, Len(DvRoot) + 10))
            DvArchivePath = ""
            ' For nested IDs each backslash ends a parent level; that parent's display name is
            ' appended to DvArchivePath, or the last segment of the ID prefix when the display
            ' name is empty, giving a readable path like "Parent\Child" instead of raw IDs.
            If InStr(DvArchiveID, "\") <> 0 Then
                For i = 1 To Len(DvArchiveID)
                    If Mid(DvArchiveID, i, 1) = "\" Then
                        FolderName = RebuildName(DvAccount.ArchiveFromID(DvRoot & "\ARCHIVE\" & Mid(DvArchiveID, 1, i - 1)).DisplayName)
                        If Len(FolderName) < 1 Then
                            ArchivePrefix = Mid(DvArchiveID, 1, i - 1)
                            If InStr(ArchivePrefix, "\") <> 0 Then
                                For l = Len(ArchivePrefix) To 1 Step -1
                                    If Mid(ArchivePrefix, l, 1) = "\" Then
                                        FolderName = Mid(ArchivePrefix, l + 1)
                                        Exit For
                                    End If
                                Next
                            Else
                                FolderName = ArchivePrefix
                            End If
                        End If
                        If DvArchivePath <> "" Then
                            DvArchivePath = DvArchivePath & "\"
                        End If
                        DvArchivePath = DvArchivePath & FolderName
                    End If
                Next
                ' The leaf level gets the same fallback to the last ID segment when its display
                ' name is empty.
                FolderName = RebuildName(DvAccount.ArchiveFromID(DvRoot & "\ARCHIVE\" & DvArchiveID).DisplayName)
                If Len(FolderName) < 1 Then
                    For l = Len(DvArchiveID) To 1 Step -1
                        If Mid(DvArchiveID, l, 1) = "\" Then
                            FolderName = Mid(DvArchiveID, l + 1)
                            Exit For
                        End If
                    Next
                    DvArchivePath = DvArchivePath & "\" & FolderName
                Else
                    DvArchivePath = DvArchivePath & "\" & FolderName
                End If
            Else
                ' A single-level ID uses its display name, or the raw ID when that is empty.
                DvArchivePath = RebuildName(DvAccount.ArchiveFromID(DvRoot & "\ARCHIVE\" & DvArchiveID).DisplayName)
                If Len(DvArchivePath) < 1 Then
                    DvArchivePath = DvArchiveID
                End If
            End If
            Path = DvArchiveID
            p = Len(Path)
            ItemCount = DvAccount.ArchiveFromID(DvArchiveName).AllItems.Count
            If Path.StartsWith("user\") Then
                ' Keeps the name up to the ID's first 13 characters, "user\" plus the
                ' eight-character user ID, which is the user's root archive; for
                ' "user\ab12cd34\in" the trailing "\in" is cut off.
                DvUserArchiveRoot = Mid(DvArchiveName, 1, Len(DvArchiveName) - (Len(DvArchiveID) - 13))
                UserShowname = RebuildName(DvAccount.ArchiveFromID(DvUserArchiveRoot).DisplayName)
                ' Without a Kerio program path and without Kerio user rows, every user goes to
                ' Benutzer\<display name> inside the public mailbox.
                If KerioPrg = "" And dtKerioUser.Rows.Count = 0 Then
                    KerioPath = KerioMailbox & "\Benutzer\" & UserShowname
                Else
                    Dim UserFound As Boolean = False
                    ' The user is found by the eight characters after "user\", compared
                    ' case-insensitively with column 0 of dtUser.
                    For Each DvUserRow In dtUser.Rows
                        If LCase(DvUserRow(0)) = LCase(Mid(Path, 6, 8)) Then
                            ' A user without addresses matches none, not those of the user before.
                            dtMailTemp.Clear()
                            ' Column 3 holds a ";"-separated address list that is split into one
                            ' row per address, so "a@x;b@x" gives the rows "a@x" and "b@x".
                            If DvUserRow(3).ToString <> "" Then
                                dtMailTemp.Reset()
                                dtMailTemp.Columns.Add("Name", Type.GetType("System.String"))
                                MailAddress = DvUserRow(3)
                                Do While InStr(MailAddress, ";") <> 0
                                    dtMailTemp.Rows.Add(Mid(MailAddress, 1, InStr(MailAddress, ";") - 1))
                                    MailAddress = Mid(MailAddress, InStr(MailAddress, ";") + 1)
                                Loop
                                dtMailTemp.Rows.Add(MailAddress)
                            End If
                            For Each MailTempRow In dtMailTemp.Rows
                                If MailTempRow(0).ToString <> "" Then
                                    ' Each address is compared with name@domain built from columns
                                    ' 0 and 1 of every Kerio user row; a match sets the target to
                                    ' "domain\name".
                                    For Each KerioUserCfgRow In dtKerioUser.Rows
                                        ' A DBNull alias column is treated as empty so the string
                                        ' comparisons below still work.
                                        If KerioUserCfgRow(3).GetType.ToString <> "System.DBNull" Then
                                            KerioMailAdr = KerioUserCfgRow(3)
                                        Else
                                            KerioMailAdr = ""
                                        End If
                                        If MailTempRow(0) = KerioUserCfgRow(0) + "@" + KerioUserCfgRow(1) Then
                                            KerioPath = KerioUserCfgRow(1) + "\" + KerioUserCfgRow(0)
                                            UserFound = True
                                            Exit For
                                        End If
                                        ' With CheckBox233 clear the alias column is also tried,
                                        ' either as one alias or as a ";"-separated list, each
                                        ' joined with the row's domain.
                                        If Not CheckBox233.Checked And KerioMailAdr <> "" And InStr(KerioMailAdr, ";") < 1 Then
                                            If MailTempRow(0) = KerioMailAdr + "@" + KerioUserCfgRow(1) Then
                                                KerioPath = KerioUserCfgRow(1) + "\" + KerioUserCfgRow(0)
                                                UserFound = True
                                                Exit For
                                            End If
                                        ElseIf Not CheckBox233.Checked And KerioMailAdr <> "" And InStr(KerioMailAdr, ";") Then
                                            Do While InStr(KerioMailAdr, ";") <> 0
                                                If MailTempRow(0) = Mid(KerioMailAdr, 1, InStr(KerioMailAdr, ";") - 1) + "@" + KerioUserCfgRow(1) Then
                                                    KerioPath = KerioUserCfgRow(1) + "\" + KerioUserCfgRow(0)
                                                    UserFound = True
                                                    ' This Exit For leaves the Do loop as well as the
                                                    ' loop over Kerio user rows.
                                                    Exit For
                                                End If
                                                KerioMailAdr = Mid(KerioMailAdr, InStr(KerioMailAdr, ";") + 1)
                                            Loop
                                            If MailTempRow(0) = KerioMailAdr + "@" + KerioUserCfgRow(1) Then
                                                KerioPath = KerioUserCfgRow(1) + "\" + KerioUserCfgRow(0)
                                                UserFound = True
                                                Exit For
                                            End If
                                            KerioMailAdr = ""
                                        End If
                                    Next
                                End If
                            Next
                        End If
                    Next
                    ' A user whose addresses match no Kerio account falls back to the public
                    ' Benutzer folder.
                    If UserFound = False Then
                        KerioPath = KerioMailbox & "\Benutzer\" & UserShowname
                    End If
                End If
                ' Drops the 13-character user prefix, leaving the subpath with its leading
                ' backslash, e.g. "\in\archiv"; it is empty for the user root itself.
                Path = Mid(Path, 14)
                p = Len(Path)
                If Path <> "" Then
                    ' Known top-level folders map to fixed target names, and p becomes the length
                    ' of the matched prefix so the remainder is handled below; "\in\archiv" gives
                    ' INBOX with p 3.
                    Select Case True
                        Case Path = "\address", Path.StartsWith("\address\")
                            If p = 8 Or (p > 9 And Mid(Path, 9, 1) = "\") Then
                                KerioPath = KerioPath & "\Contacts"
                                p = 8
                            End If
                        Case Path = "\cal", Path.StartsWith("\cal\")
                            If p = 4 Or (p > 5 And Mid(Path, 5, 1) = "\") Then
                                KerioPath = KerioPath & "\Calendar"
                                p = 4
                            End If
                        Case Path = "\in", Path.StartsWith("\in\")
                            If p = 3 Or (p > 4 And Mid(Path, 4, 1) = "\") Then
                                KerioPath = KerioPath & "\INBOX"
                                p = 3
                            End If
                        Case Path = "\out", Path.StartsWith("\out\")
                            If p = 4 Or (p > 5 And Mid(Path, 5, 1) = "\") Then
                                KerioPath = KerioPath & "\Sent Items"
                                p = 4
                            End If
                        Case Path = "\system\drafts", Path.StartsWith("\system\drafts\")
                            If p = 14 Or (p > 15 And Mid(Path, 15, 1) = "\") Then
                                KerioPath = KerioPath & "\Drafts"
                                p = 14
                            End If
                        Case Path = "\todo", Path.StartsWith("\todo\")
                            If p = 5 Or (p > 6 And Mid(Path, 6, 1) = "\") Then
                                KerioPath = KerioPath & "\Tasks"
                                p = 5
                            End If
                        ' For other folders p is the length of the first segment with its leading
                        ' backslash ("\abc\def" gives InStr("abc\def") = 4), and the name cut back
                        ' to that segment names the archive whose display name is appended.
                        Case Else
                            If InStr(Mid(Path, 2), "\") <> 0 Then
                                p = InStr(Mid(Path, 2), "\")
                            Else
                                p = Len(Path)
                            End If
                            KerioPath = KerioPath & "\" & RebuildName(DvAccount.ArchiveFromID(Mid(DvArchiveName, 1, Len(DvArchiveName) - Len(Path) + p)).DisplayName)
                    End Select
                    ' Levels below the first are appended through UserPfad from DvArchivePath and
                    ' the trimmed full path of the user root.
                    If Len(Path) > p And Mid(Path, p + 1, 1) = "\" Then
                        KerioPath = KerioPath & "\" & UserPfad(DvArchivePath, TrimShowname(DvAccount.ArchiveFromID(DvUserArchiveRoot).FullPath))
                        ' A "\drafts\entw&apw-rfe\" segment, 21 characters and matched
                        ' case-insensitively, collapses into "\Drafts\" so its content lands
                        ' directly below Drafts.
                        If InStr(KerioPath.ToLower, "\drafts\entw&apw-rfe\") <> 0 Then
                            iPos = InStr(KerioPath.ToLower, "\drafts\entw&apw-rfe\")
                            KerioPath = Mid(KerioPath, 1, iPos - 1) & "\Drafts\" & Mid(KerioPath, iPos + 21)
                        End If
                    End If
                End If
            Else
                ' Archives outside the user tree are mirrored under the public mailbox by their
                ' display-name path.
                KerioPath = KerioMailbox & "\" & DvArchivePath
            End If
            ToolStripStatusLabel2.Text = DvArchiveID
            ' User archives are always added; others only when a grid row holds the ID in column 0
            ' and has column 2 checked, and only the first such row counts.
            If DvArchiveName.StartsWith(DvRoot & "\archive\user") Then
                dtMigrate.Rows.Add(DvArchiveID, KerioPath, ItemCount)
                GesamtObj = GesamtObj + ItemCount
            Else
                For i = 0 To DataGridView401.RowCount - 1
                    If Mid(DvArchiveName, Len(DvRoot) + 10) = DataGridView401.Rows(i).Cells(0).Value And DataGridView401.Rows(i).Cells(2).Value = True Then
                        dtMigrate.Rows.Add(DvArchiveID, KerioPath, ItemCount)
                        GesamtObj = GesamtObj + ItemCount
                        Exit For
                    End If
                Next
            End If
        Next
        If Debug = True Then
            ' Debug dump of the job table, written relative to the current directory.
            dtMigrate.WriteXml(".\log\dv2kerio_job.xml")
        End If
        ' The source table is cleared here, so dtArchive must be filled again before another job
        ' can be built.
        dtArchive.Reset()
        If CheckBox234.Checked = True Then
            SaveKerioUserCfg()
        End If
        If CheckBox235.Checked = True Then
            ReadDvUserURT()
        End If
    End Sub


    ''' <summary>
    ''' Synchronous run: Refresh repaints the labels before MigrationJob blocks the UI thread.
    ''' </summary>
    Private Sub StartMigration()
        ToolStripStatusLabel1.Text = "Übernehme ... "
        RichTextBox501.Text = RichTextBox501.Text & vbLf
        Label501.Text = "Datenübernahme läuft ..."
        RichTextBox501.Text = RichTextBox501.Text & Label501.Text & vbLf
        Me.Refresh()
        MigrationJob()
        MigrationEnd()
    End Sub

    ''' <summary>
    ''' Runs MigrationJob on the worker thread; RunWorkerCompleted then calls MigrationEnd.
    ''' </summary>
    Private Sub bgwMigrate_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgwMigrate.DoWork
        MigrationJob()
    End Sub

    Private Sub bgwMigrate_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles bgwMigrate.ProgressChanged
        ' UserState must be a String array of at least two entries, the log line and the status
        ' text; this handler runs on the UI thread.
        Dim Args As String() = e.UserState
        ShowStatus(e.ProgressPercentage, Args(0), Args(1))
    End Sub

    Private Sub bgwMigrate_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgwMigrate.RunWorkerCompleted
        MigrationEnd()
    End Sub

    Private Sub ShowStatus(ByVal Prozent As Integer, ByVal Archive As String, ByVal Showname As String)
        ' An empty archive string updates only the progress display.
        If Archive <> "" Then
            RichTextBox501.Text = RichTextBox501.Text & Archive & vbLf
            ToolStripStatusLabel2.Text = Showname
        End If
        ' The percentage must lie within the bar's Minimum to Maximum or the assignment throws;
        ' Str adds a leading space for non-negative values, so 42 shows " 42%".
        ProgressBar501.Value = Prozent
        Label503.Text = Str(Prozent) & "%"
    End Sub

    ''' <summary>
    ''' Forces the display to 100% whatever the last reported value was, and ends both the
    ''' synchronous and the background path.
    ''' </summary>
    Private Sub MigrationEnd()
        Label501.Text = "Datenübernahme"
        ProgressBar501.Value = 100
        Label503.Text = "100%"
        ToolStripStatusLabel1.Text = "Abgeschlossen"
        ToolStripStatusLabel2.Text = ""
        RichTextBox501.Text = RichTextBox501.Text & vbLf
        RichTextBox501.Text = RichTextBox501.Text & "Abgeschlossen" & vbLf
        RichTextBox501.Text = RichTextBox501.Text & vbLf
        ' When the configuration was stored locally, the user is told where to copy the .CFG
        ' files.
        If CfgInStore = True Then
            RichTextBox501.Text = RichTextBox501.Text & "Die Konfiguration wurde im Ordner '" & Application.StartupPath & "\cfg' abgelegt." & vbLf
            If KerioPrg = "" Then
                RichTextBox501.Text = RichTextBox501.Text & "Kopieren Sie die .CFG Dateien bitte in das Kerio Programmverzeichnis." & vbLf
            Else
                RichTextBox501.Text = RichTextBox501.Text & "Kopieren Sie die .CFG Dateien bitte in den Ordner '" & KerioPrg & "'." & vbLf
            End If
            RichTextBox501.Text = RichTextBox501.Text & vbLf
        End If
        ' Appends the whole log box to the log file through file number 1; any failure, such as a
        ' missing log folder, is ignored so the buttons below are still re-enabled.
        Try
            FileOpen(1, ".\log\dv2kerio.log", OpenMode.Append)
            PrintLine(1, "")
            PrintLine(1, RichTextBox501.Text)
            FileClose(1)
        Catch ex As Exception
        End Try
        Button501.Enabled = True
        Button502.Enabled = True
    End Sub

End Class
