' Runs the form's automatic setup and the button and grid handlers of its later tabs. AutoKonfig
' first loads licence and option values from the INI file. It then locates the David installation,
' through the dvapi32 COM API and, failing that, the registry. If David isn't usable it stops
' there with only the log tab open. Otherwise it locates the Kerio Connect program and mail store
' and fills the connection fields. The handlers toggle check columns in the control and import
' grids, start the scan and migration jobs, and show the log. They share the form-level fields
' DvRoot, KerioPrg, KerioMail and KerioDomain with the rest of the class.
Imports System.IO
Imports System.Threading.Thread
Imports Microsoft.Win32

Partial Public Class dv2kerio
    Inherits System.Windows.Forms.Form

    Private Sub Button303_Click(sender As Object, e As EventArgs) Handles Button303.Click
        'Steuertabelle setzen/togglen

        Dim intZeile, intSpalte As Integer

        ' ComboBox301 picks the row, where index 0 means every row and index n means grid row n-1.
        ' ComboBox302 picks the column, where index 0 means all check columns 3 to 9 and index n
        ' means column n+2, so index 1 is column 3 and index 7 is column 9. Each chosen cell is
        ' inverted rather than set.
        If ComboBox301.SelectedIndex = 0 Then
            For intZeile = 0 To DataGridView301.RowCount - 1
                If ComboBox302.SelectedIndex <> 0 Then
                    If DataGridView301.Rows(intZeile).Cells(ComboBox302.SelectedIndex + 2).Value = True Then
                        DataGridView301.Rows(intZeile).Cells(ComboBox302.SelectedIndex + 2).Value = False
                    Else
                        DataGridView301.Rows(intZeile).Cells(ComboBox302.SelectedIndex + 2).Value = True
                    End If
                Else
                    For intSpalte = 3 To 9
                        If DataGridView301.Rows(intZeile).Cells(intSpalte).Value = True Then
                            DataGridView301.Rows(intZeile).Cells(intSpalte).Value = False
                        Else
                            DataGridView301.Rows(intZeile).Cells(intSpalte).Value = True
                        End If
                    Next
                End If
            Next intZeile
        Else
            If ComboBox302.SelectedIndex <> 0 Then
                If DataGridView301.Rows(ComboBox301.SelectedIndex - 1).Cells(ComboBox302.SelectedIndex + 2).Value = True Then
                    DataGridView301.Rows(ComboBox301.SelectedIndex - 1).Cells(ComboBox302.SelectedIndex + 2).Value = False
                Else
                    DataGridView301.Rows(ComboBox301.SelectedIndex - 1).Cells(ComboBox302.SelectedIndex + 2).Value = True
                End If
            Else
                For intSpalte = 3 To 9
                    If DataGridView301.Rows(ComboBox301.SelectedIndex - 1).Cells(intSpalte).Value = True Then
                        DataGridView301.Rows(ComboBox301.SelectedIndex - 1).Cells(intSpalte).Value = False
                    Else
                        DataGridView301.Rows(ComboBox301.SelectedIndex - 1).Cells(intSpalte).Value = True
                    End If
                Next
            End If
        End If
    End Sub

    Private Sub Button304_Click(sender As Object, e As EventArgs) Handles Button304.Click
        ' TabPage3 is locked before the scan job starts, so the control table can't be edited
        ' while the job runs.
        TabPage3.Enabled = False
        CreateScanJob()
    End Sub

    Private Sub DataGridView301_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView301.CellContentClick
        ' Open Mailbox Configuration
        Dim strMailaccount As String
        Dim plDtRow As Integer 'Pointer auf dtUser Datensatz

        Try
            ' Only a click in column 10 opens the mailbox configuration, and the user id is taken
            ' from column 2 of the same row.
            If e.ColumnIndex = 10 Then
                strMailaccount = DataGridView301.Rows(e.RowIndex).Cells(2).Value 'Spalte(2) Userid
                ' Single quotes are doubled so that the id can sit inside the quoted Like filter.
                ' If several rows match, the last one wins, and if none match, plDtRow keeps 0.
                For Each row In dtUser.Select("UserID Like '" & Replace(strMailaccount, "'", "''") & "'")
                    ' Reads the DataRow's non-public _rowID field by reflection and subtracts 1 to
                    ' turn it into the zero-based index used with dtUser.Rows below.
                    plDtRow = CInt(row.GetType().GetField("_rowID", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(row)) - 1
                Next
                ' ActiveUserMail is called only for rows whose column 14 holds "U". Any exception
                ' in this handler is swallowed, so a failed lookup simply does nothing.
                If dtUser.Rows(plDtRow)(14) = "U" Then
                    Match.ActiveUserMail(plDtRow)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Button401_Click(sender As Object, e As EventArgs) Handles Button401.Click
        'Import Select All
        Dim intZeile As Integer

        ' Column 2 of DataGridView401 is the import selection checkbox; the select-all,
        ' select-none and toggle buttons all work only on this column.
        For intZeile = 0 To DataGridView401.RowCount - 1
            DataGridView401.Rows(intZeile).Cells(2).Value = True
        Next intZeile
    End Sub

    Private Sub Button402_Click(sender As Object, e As EventArgs) Handles Button402.Click
        'Import Select None
        Dim intZeile As Integer

        For intZeile = 0 To DataGridView401.RowCount - 1
            DataGridView401.Rows(intZeile).Cells(2).Value = False
        Next intZeile
    End Sub

    Private Sub Button403_Click(sender As Object, e As EventArgs) Handles Button403.Click
        'Import Toggle Selection
        Dim intZeile As Integer

        For intZeile = 0 To DataGridView401.RowCount - 1
            If DataGridView401.Rows(intZeile).Cells(2).Value = True Then
                DataGridView401.Rows(intZeile).Cells(2).Value = False
            Else
                DataGridView401.Rows(intZeile).Cells(2).Value = True
            End If
        Next intZeile
    End Sub

    Private Sub Button404_Click(sender As Object, e As EventArgs) Handles Button404.Click
        'Starte MailUserImport

        TabPage1.Enabled = False
        ' All input tabs are locked for the rest of the run, and TabPage5 is added only when it
        ' isn't already present, so clicking again doesn't add a second copy.
        TabPage2.Enabled = False
        TabPage3.Enabled = False
        TabPage4.Enabled = False
        If TabControl1.TabCount < 5 Then
            TabControl1.TabPages.Add(TabPage5)
        End If
        TabControl1.SelectedTab = TabPage5

        ' The migration job must be built before StartMigration runs it.
        CreateMigrationJob()

        StartMigration()
    End Sub

    Private Sub RichTextBox501_TextChanged(sender As Object, e As EventArgs) Handles RichTextBox501.TextChanged
        ' Moves the caret to the end after every append, so the log box keeps showing the newest
        ' line.
        If RichTextBox501.Text.Length > 0 Then
            RichTextBox501.Focus()
            RichTextBox501.[Select](RichTextBox501.Text.Length, 0)
        End If
    End Sub

    Private Sub Button501_Click(sender As Object, e As EventArgs) Handles Button501.Click
        Dim strApp As String

        Try
            ' OpenSubKey returns Nothing when the key is absent, so GetValue then raises and the
            ' catch shows the "not found" message.
            strApp = Replace(My.Computer.Registry.ClassesRoot.OpenSubKey("Wordpad.Document.1").GetValue("FriendlyTypeName", ""), """", "")
            ' Drops the first character and keeps everything through ".EXE". If ".EXE" starts at
            ' position p, Mid takes p+2 characters from position 2, ending at p+3, the last
            ' character of ".EXE".
            strApp = Mid(strApp, 2, InStr(strApp, ".EXE") + 2)

            ' Both the program and the log file must exist; the log path is relative, so it is
            ' resolved against the current working directory.
            If File.Exists(strApp) And File.Exists(".\log\dv2kerio.log") Then
                Shell(strApp & " .\log\dv2kerio.log", AppWinStyle.NormalFocus)
            End If

        Catch ex As Exception
            MsgBox("Wordpad nicht im System gefunden!", MsgBoxStyle.Information, "Info")
        End Try
    End Sub

    ''' <summary>
    ''' End terminates the whole process at once, without the normal form closing events.
    ''' </summary>
    Private Sub Button502_Click(sender As Object, e As EventArgs) Handles Button502.Click
        End
    End Sub

    Private Sub AutoKonfig()
        Dim strPath, strZeile, strVersion, strSite As String
        Dim reg As RegistryKey
        Dim blSuccess As Boolean = False

        KerioDomain = ""
        strZeile = ""

        ' Licence and user fields are filled only when the INI file exists; otherwise the three
        ' licence boxes are cleared and the user boxes are left as they are.
        If File.Exists(INIFile) Then
            License.TextBox111.Text = LoadCfg("Lizenz", "LizenzNr")
            License.TextBox112.Text = LoadCfg("Lizenz", "LizenzPIN")
            License.TextBox113.Text = LoadCfg("Lizenz", "Aktivierungscode")
            License.TextBox121.Text = LoadCfg("User", "Firma")
            License.TextBox122.Text = LoadCfg("User", "Name")
            License.TextBox123.Text = LoadCfg("User", "eMail")
        Else
            License.TextBox111.Text = ""
            License.TextBox112.Text = ""
            License.TextBox113.Text = ""
        End If

        Try 'Checkbox auf Opt-Out
            ' A value that doesn't convert to Boolean raises and is ignored, leaving CheckBox232
            ' unchanged.
            If LoadCfg("Connect", "EmptyMailstore") Then
                CheckBox232.Checked = True
            Else
                CheckBox232.Checked = False
            End If
        Catch ex As Exception
        End Try

        Try
            RichTextBox501.Text = RichTextBox501.Text & "Suche David Server via dvapi32" & vbLf
            Dim objDV As DvApi32.IApplication
            ' The COM object is created by ProgID, so an unregistered API makes this line raise
            ' and sends control to the registry fallback below.
            objDV = CreateObject("DVOBJAPILib.DvISEAPI")
            Dim oDvAccount As DvApi32.Account = objDV.Logon()
            DvRoot = LCase(oDvAccount.DavidRoot)
            strVersion = Trim(oDvAccount.ProductName)

            TextBox213.Text = CType(oDvAccount.SiteInformation, DvApi32.ISiteInformation).SiteID
            TextBox214.Text = CType(oDvAccount.SiteInformation, DvApi32.ISiteInformation).SiteEnvironment
            TextBox215.Text = CType(oDvAccount.SiteInformation, DvApi32.ISiteInformation).SiteReg

            ' The company name from David replaces the INI value only when it isn't empty.
            If CType(oDvAccount.SiteInformation, DvApi32.ISiteInformation).Company <> "" Then
                License.TextBox121.Text = CType(oDvAccount.SiteInformation, DvApi32.ISiteInformation).Company
            End If

            ' Success requires both API access and a readable david.usr under the David root;
            ' blSuccess is set only on this path, so the registry fallback below only writes
            ' diagnostics and then reaches the abort.
            If File.Exists(DvRoot & "\code\david.usr") Then
                Try
                    ' Read David Data
                    ReadDvCfg()
                    strZeile = strVersion & ":Gefunden, Zugriff möglich."
                    RichTextBox501.Text = RichTextBox501.Text & strZeile & vbLf
                    ' Splits a UNC root into server and share. For \\srv\share\david, Mid(DvRoot,
                    ' 3) is "srv\share\david" with its first backslash at 4, so TextBox211 gets
                    ' "srv" and TextBox212 gets everything from position 7, "share\david".
                    TextBox211.Text = Mid(DvRoot, 3, InStr(Mid(DvRoot, 3), "\") - 1)
                    TextBox212.Text = Mid(DvRoot, InStr(Mid(DvRoot, 3), "\") + 3)
                    blSuccess = True
                Catch ex As Exception
                    strZeile = strVersion & ":Gefunden, es bestehen Zugriffsprobleme. Rechte?"
                    RichTextBox501.Text = RichTextBox501.Text & strZeile & vbLf
                End Try
            Else
                strZeile = strVersion & ":Gefunden, Zugriff nur über API möglich. Rechte?"
                RichTextBox501.Text = RichTextBox501.Text & strZeile & vbLf
            End If
        Catch ex As Exception

            'Finde Tobit Registy (alt)
            Try
                RichTextBox501.Text = RichTextBox501.Text & "Suche David Server via Registry" & vbLf
                strPath = "Software\Tobit\Tobit InfoCenter\Servers"
                ' The active server's name found here becomes the subkey name read on the next
                ' lines.
                reg = My.Computer.Registry.CurrentUser.OpenSubKey(strPath)
                strSite = reg.GetValue("ActiveServer", "")
                reg = My.Computer.Registry.CurrentUser.OpenSubKey(strPath & "\" & strSite) 'SiteNr Root
                strSite = reg.GetValue("ArchiveRoot", "")
                ' Cuts the last 9 characters off ArchiveRoot to get the David root; a 20-character
                ' value keeps its first 11.
                DvRoot = LCase(Mid(strSite, 1, Len(strSite) - 9))

                If File.Exists(DvRoot & "\code\david.usr") Then
                    strZeile = "David:Gefunden, kein API Zugriff möglich"
                    RichTextBox501.Text = RichTextBox501.Text & strZeile & vbLf
                ElseIf DvRoot <> "" Then
                    strZeile = "David:Freigabe nicht erreichbar, sowie kein API Zugriff möglich"
                    RichTextBox501.Text = RichTextBox501.Text & strZeile & vbLf
                End If
            Catch ex2 As Exception
                RichTextBox501.Text = RichTextBox501.Text & "Fehler beim Zugriff auf David Registry Werte" & vbLf
            End Try
        End Try

        ' Without David the form is locked down to the log tab and the exit button, and the Kerio
        ' search below never runs.
        If Not blSuccess Then
            RichTextBox501.Text = RichTextBox501.Text & "Abbruch, David nicht verfügbar!" & vbLf
            ToolStripStatusLabel1.Text = "Abbruch, David nicht verfügbar!"
            Button103.Enabled = False
            TabPage1.Enabled = False
            TabPage2.Enabled = False
            TabPage3.Enabled = False
            TabPage4.Enabled = False
            Button502.Enabled = True
            TabControl1.TabPages.Add(TabPage5)
            TabControl1.SelectedTab = TabPage5
            Exit Sub
        End If

        'Finde Kerio Connect Folder Link : SW Reg.
        Try
            RichTextBox501.Text = RichTextBox501.Text & "Suche Kerio Connect via Registry (Software)" & vbLf
            ' A missing key, or a key with an empty InstallPath, raises an exception and reaches
            ' the service-key fallback.
            reg = My.Computer.Registry.LocalMachine.OpenSubKey("Software\Kerio\Mailserver")
            KerioPrg = reg.GetValue("InstallPath", "")
            ' Removes one trailing backslash, so "C:\Kerio\MailServer\" becomes
            ' "C:\Kerio\MailServer" and later paths can be joined with "\".
            If KerioPrg <> "" And Strings.Right(KerioPrg, 1) = "\" Then
                KerioPrg = Mid(KerioPrg, 1, Len(KerioPrg) - 1) 'delete last \
            End If
            If KerioPrg = "" Then Throw New Exception("InstallPath")

        Catch ex As Exception
            Try 'Finde Kerio Connect Folder Link: SYS Reg.
                ' The service key is consulted only while KerioPrg is still empty; if the first
                ' lookup failed before writing it, any earlier value of the field is kept.
                If KerioPrg = "" Then
                    RichTextBox501.Text = RichTextBox501.Text & "Suche Kerio Connect via Registry (System)" & vbLf
                    reg = My.Computer.Registry.LocalMachine.OpenSubKey("System\CurrentControlSet\Services\KerioMailserver")
                    KerioPrg = reg.GetValue("ImagePath", "")
                    ' The service ImagePath may end in a quoted or unquoted "\mailserver.exe".
                    ' Cutting 16 or 15 characters leaves the folder, and the remaining quotes are
                    ' removed afterwards. EndsWith is case-sensitive here, so other casings of the
                    ' file name are not trimmed.
                    If KerioPrg <> "" And KerioPrg.EndsWith("\mailserver.exe" & Chr(34)) Then
                        KerioPrg = Mid(KerioPrg, 1, Len(KerioPrg) - 16)
                    End If
                    If KerioPrg <> "" And KerioPrg.EndsWith("\mailserver.exe") Then
                        KerioPrg = Mid(KerioPrg, 1, Len(KerioPrg) - 15)
                    End If
                    If InStr(KerioPrg, Chr(34)) <> 0 Then
                        KerioPrg = Replace(KerioPrg, Chr(34), "")
                    End If
                End If


            Catch ex2 As Exception
                RichTextBox501.Text = RichTextBox501.Text & "Fehler beim Zugriff auf Kerio Registry Werte" & vbLf
            End Try
        End Try

        'Read Kerio Connect Installation and Mailfolder
        Try
            If Directory.Exists(KerioPrg) Then
                RichTextBox501.Text = RichTextBox501.Text & "Lese Kerio Connect Konfiguration" & vbLf
                ' StoreDir is read from the Kerio configuration, and the domain and switches are
                ' read only when a store directory was found.
                KerioMail = ReadKerioCfg("Directories", "StoreDir")
                If KerioMail <> "" Then 'Suche nach Kerio Connect Mailstores
                    KerioDomain = ReadKerioCfg("Domain", "Domain")
                    ReadCfgSwitches()
                End If
                ' With a domain, the store is accepted only if mail\<domain> exists; without one,
                ' the mail folder alone is enough. If the folder is missing, KerioMail keeps its
                ' value unlowered and no temporary export is made.
                If KerioMail <> "" And KerioDomain <> "" Then
                    If Directory.Exists(KerioMail & "\mail\" & KerioDomain) Then
                        KerioMail = LCase(KerioMail)
                        KerioDomain = LCase(KerioDomain)
                        strZeile = strZeile & " / Kerio:Gefunden"
                        RichTextBox501.Text = RichTextBox501.Text & "Kerio:Gefunden" & vbLf
                        ' The half-second pause blocks the UI thread.
                        Sleep(500)
                    End If
                ElseIf KerioMail <> "" Then
                    If Directory.Exists(KerioMail & "\mail") Then
                        KerioMail = LCase(KerioMail)
                        strZeile = strZeile & " / Kerio:Gefunden"
                        RichTextBox501.Text = RichTextBox501.Text & "Kerio:Gefunden" & vbLf
                        Sleep(500)
                    End If
                Else
                    RichTextBox501.Text = RichTextBox501.Text & "Fehler beim Lesen der Kerio Konfiguration. Zugriffsrechte?" & vbLf
                End If
            Else
                RichTextBox501.Text = RichTextBox501.Text & "Kerio Programmverzeichnis aus Registry nicht gefunden." & vbLf
            End If
        Catch ex2 As Exception
            RichTextBox501.Text = RichTextBox501.Text & "Fehler beim Lesen der Kerio Konfiguration. Zugriffsrechte?" & vbLf
        End Try

        ' Only an empty store path falls back to the temporary Kerio configuration.
        If KerioMail = "" Then
            TempKerioCfg() 'Temp Kerio cfg version
            strZeile = strZeile & " / Kerio:Temp Export"
            RichTextBox501.Text = RichTextBox501.Text & "Kerio:Temp Export" & vbLf
        End If

        ' Without a Kerio program path, CheckBox232 is forced on and locked so the user can't
        ' clear it.
        If KerioPrg <> "" Then
            TextBox221.Text = KerioPrg
        Else
            CheckBox232.Checked = True
            CheckBox232.Enabled = False
        End If

        TextBox222.Text = KerioMail
        ComboBox221.SelectedItem = KerioDomain
        ToolStripStatusLabel1.Text = "Autokonfiguration / " & strZeile

        ' Aktivierung der Table Mailbox Group
        If ReadManual Or Debug Then
            If CheckLicense() Then
                Button102.Enabled = True
                Button103.Enabled = True
                Button103.Select()
            Else
                Button102.Enabled = True
                Button102.Select()
            End If
            If Debug Then
                Button104.Visible = True
            End If
        Else
            Button101.Select()
        End If
    End Sub
End Class
