' Builds the list of archive folders to migrate and shows the non-user ones for selection.
' CreateScanJob queues paths in dtScanjob from the user grid's checkboxes and from the archive's
' top-level folders. To find folders it calls ScanDir in "dir" mode, which lists immediate
' subfolder names into dtFolder. It then sets Scanwahl to "dirs" and starts bgwScan, whose worker
' walks every queued path recursively into dtArchive. On completion ShowPublicFolder looks up each
' non-user path through the DvApi32 account. Scanwahl is shared state that decides ScanDir's
' behaviour, so it must be set before each call.
Imports System.IO
Imports DvApi32
Partial Public Class dv2kerio
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Erstellen einer Liste der zu synchronisierenden Dokumente
    ''' </summary>
    Private Sub CreateScanJob()

        ToolStripStatusLabel1.Text = "Lese ... "

        Dim OrdnerPfad As String

        ' Reset drops columns as well as rows, so the Target column is added again on every run.
        dtScanjob.Reset()

        dtScanjob.Columns.Add("Target", System.Type.GetType("System.String"))

        For i = 0 To DataGridView301.Rows.Count - 1

            For j As Integer = 3 To 8
                ' The base path is rebuilt on every pass so each suffix is appended to a fresh
                ' base rather than to the previous suffix.
                OrdnerPfad = DvRoot + "\archive\" + "user" + "\" + DataGridView301.Rows(i).Cells(2).Value + "\"
                If DataGridView301.Rows(i).Cells(j).Value = True Then

                    Select Case j
                        Case 3
                            OrdnerPfad &= "in"
                        Case 4
                            OrdnerPfad &= "out"
                        Case 5
                            OrdnerPfad &= "address"
                        Case 6
                            OrdnerPfad &= "cal"
                        Case 7
                            OrdnerPfad &= "todo"
                        Case 8
                            OrdnerPfad &= "system\drafts"
                    End Select

                    dtScanjob.Rows.Add(OrdnerPfad)

                End If
            Next

            ' Column 9 selects the user's own folders, which are found by listing the user
            ' directory one level deep.
            If DataGridView301.Rows(i).Cells(9).Value = True Then
                ' The column is added again here and before the archive scan below because
                ' dtFolder.Reset also removes its columns.
                dtFolder.Columns.Add("Folder", System.Type.GetType("System.String"))

                Scanwahl = "dir"
                ScanDir(DvRoot + "\archive\" + "user" + "\" + DataGridView301.Rows(i).Cells(2).Value)

                For Each R In dtFolder.Rows
                    Select Case LCase(R(0))
                        ' David's own folders of a user (columns 3 to 8 queue in, out, address, cal,
                        ' todo and system\drafts; the rest are system folders) are skipped. Every
                        ' other subfolder is one of the user's own folders.
                        Case "$remind$", "address", "cal", "in", "out", "shortcut", "system", "temp", "todo", "txtmdl"

                        Case Else
                            ' The folder name is lowercased in the queued path.
                            dtScanjob.Rows.Add(DvRoot + "\archive\" + "user" + "\" + DataGridView301.Rows(i).Cells(2).Value + "\" + LCase(R(0)))
                    End Select
                Next
                dtFolder.Reset()
            End If
        Next

        dtFolder.Columns.Add("Folder", System.Type.GetType("System.String"))

        Scanwahl = "dir"
        ScanDir(DvRoot & "\archive")

        For Each R In dtFolder.Rows
            Select Case LCase(R(0))
                ' Fixed top-level archive folders and their ".bak" copies below are skipped, and
                ' any other top-level folder is queued.
                Case "faxbox", "media", "news", "resource", "system", "user", "www"

                Case "faxbox.bak", "media.bak", "news.bak", "resource.bak", "system.bak", "user.bak", "www.bak"

                Case Else
                    dtScanjob.Rows.Add(DvRoot + "\archive\" + LCase(R(0)))
            End Select
        Next

        dtFolder.Reset()

        dtArchive.Reset()

        dtArchive.Columns.Add("Folder", System.Type.GetType("System.String"))

        ' Switched to "dirs" before starting the worker, so ScanDir recurses into dtArchive
        ' instead of filling dtFolder.
        Scanwahl = "dirs"
        bgwScan.RunWorkerAsync()

    End Sub

    ''' <summary>
    ''' Lesen der Verzeichnisse zur Migration
    ''' </summary>
    Private Sub bgwScan_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgwScan.DoWork
        ' CreateScanJob starts the worker without an argument, so this branch scans every queued
        ' path, while a non-empty argument scans only that path.
        If e.Argument = "" Then
            For Each R In dtScanjob.Rows
                ScanDir(R(0))
            Next
        Else
            ScanDir(e.Argument)
        End If
    End Sub

    ''' <summary>
    ''' Fortschritt wird an dieser Stelle angezeigt
    ''' </summary>
    Private Sub bgwScan_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles bgwScan.ProgressChanged
        ' UserState is the archive-relative path sent by ScanDir, or "---" after a failure.
        ToolStripStatusLabel2.Text = e.UserState
    End Sub

    ''' <summary>
    ''' Verzeichnisliste zur Übertragung erstellt
    ''' </summary>
    Private Sub bgwScan_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgwScan.RunWorkerCompleted
        ' Only the "dirs" run is handled, so completion in any other mode changes nothing.
        Select Case Scanwahl
            Case "dirs"
                If Debug Then
                    ' Debugausgabe in Logfile
                    dtArchive.WriteXml(".\log\dv2kerio_arc.xml")
                End If

                ShowPublicFolder()

                TabPage3.Enabled = True
                ToolStripStatusLabel1.Text = "Warte auf Start der Migration"
                ToolStripStatusLabel2.Text = ""

                ' The page is added only while the control has fewer than four tabs, so repeated
                ' runs do not add it twice.
                If TabControl1.TabCount < 4 Then
                    TabControl1.TabPages.Add(TabPage4)
                End If
                TabControl1.SelectedTab = TabPage4
                Button404.Enabled = True

                ' With Click_n_Run set, the migration starts without waiting for the user.
                If Click_n_Run Then
                    Button404.PerformClick()
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Replizieren der Verzeichnisstruktur, unterscheidet zwischen "dir" und "dirs"
    ''' </summary>
    Private Sub ScanDir(ByVal oDir As String)

        Dim TempDir As New DirectoryInfo(oDir)

        If Scanwahl = "dirs" Then
            Try
                ' Each directory is added before its subfolders, so parents come before children
                ' in dtArchive.
                dtArchive.Rows.Add(oDir)
                ' Mid from Len(DvRoot) + 10 drops DvRoot and the nine characters of "\archive\".
                ' Example: DvRoot "D:\dv" and oDir "D:\dv\archive\pub\a" start at 15 and give
                ' "pub\a".
                bgwScan.ReportProgress(0, Mid(oDir, Len(DvRoot) + 10))

                For Each subDirectory As DirectoryInfo In TempDir.GetDirectories
                    ScanDir(oDir & "\" & subDirectory.Name)
                Next

            Catch ex As Exception
                ' A failing directory keeps the row already added but its subfolders are not
                ' scanned, and "---" appears as progress.
                bgwScan.ReportProgress(0, "---")
            End Try
        ElseIf Scanwahl = "dir" Then
            ' "dir" mode lists immediate subfolder names only, without recursion or a Try block,
            ' so errors reach the caller.
            For Each subDirectory As DirectoryInfo In TempDir.GetDirectories
                dtFolder.Rows.Add(subDirectory.Name)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Stellt eine Liste der User zur Auswahl bereit, wobei der Verzeichnisname analog zu Kerio nun in eckige Klammern gestellt wird
    ''' </summary>
    ''' <remarks>
    ''' Ausschuss von Manager &amp; Inaktiv war vor V. 1.3.0 möglich, v 1.3.0 nicht mehr.
    ''' </remarks>
    Private Sub ShowUserFolder()

        Dim i As Integer

        DataGridView301.Rows.Clear()
        i = 0

        ComboBox301.ResetText()
        ComboBox301.Items.Clear()
        ComboBox301.IntegralHeight = False

        ComboBox301.Items.Add("Alle User")

        For Each u In dtUser.Rows
            ' Column 14 holds the user type. "U" is always listed, while "S" and "D" are listed
            ' only when their checkbox is set and get brackets around their names. The seven True
            ' values check columns 3 to 9.
            If u(14) = "U" Then
                DataGridView301.Rows.Add(i + 1, u(1), u(0), True, True, True, True, True, True, True)
                ComboBox301.Items.Add("User " & i + 1)
            ElseIf (CheckBox241.Checked And u(14) = "S") Or (CheckBox242.Checked And u(14) = "D") Then
                DataGridView301.Rows.Add(i + 1, "[" + u(1) + "]", u(0), True, True, True, True, True, True, True)
                ComboBox301.Items.Add("User " & i + 1)
            End If

            ' i counts every dtUser row, including skipped ones, so the numbers follow dtUser
            ' positions and may have gaps.
            i = i + 1

            ' In Tester mode the list stops after two grid rows.
            If Tester AndAlso DataGridView301.Rows.Count = 2 Then
                Exit For
            End If

        Next

        ' Index 0 is the "Alle User" entry.
        ComboBox301.SelectedIndex = 0

    End Sub

    ''' <summary>
    ''' Anzeigen des Öffentlichen Verzeichnisses
    ''' </summary>
    ''' <remarks>
    ''' Übernommen von Dv2Kerio, Version 1.3.0
    ''' </remarks>
    Private Sub ShowPublicFolder()

        Dim oAPI As DvApi32.IApplication = CreateObject("DVOBJAPILib.DvISEAPI", "")
        Dim oAccount As Account
        Dim DvArchive As DvApi32.Archive

        Dim dvDir As String
        Dim keriodir As String
        Dim folder As String

        ' The account from this logon resolves each archive path to an archive object below.
        oAccount = oAPI.Logon(TextBox211.Text, dvUsername, dvPassword, "", "", dvAuthStr)

        DataGridView401.Rows.Clear()

        For Each r In dtArchive.Rows
            dvDir = Trim(r(0))

            ' Pfade unterhalb von "archive\user" werden ausgefiltert:
            If dvDir.ToLower.StartsWith(DvRoot + "\archive\" + "user") Then

            Else
                DvArchive = oAccount.ArchiveFromID(dvDir)

                ' This uses the same Len(DvRoot) + 10 cut as ScanDir, lowercased, giving the
                ' archive-relative path as the target name.
                keriodir = LCase(Mid(dvDir, Len(DvRoot) + 10))
                folder = TrimShowname(DvArchive.DisplayName)

                DataGridView401.Rows.Add(keriodir, folder, True)
            End If
        Next

    End Sub

End Class
