' Sets up the main wizard form when it loads and handles the first steps of its tab-driven
' workflow. On load it initialises the controls, removes tabs 3 to 5, reads options from
' dv2kerio.ini, lets command-line switches switch two of them on, creates working folders and then
' calls AutoKonfig. The buttons then open the workflow step by step: opening the manual and
' passing CheckLicense enable Button103, which opens tab 2; Button201 checks the target mail path
' and reads configuration and users; Button202 saves and adds tab 3. In Click_n_Run mode each step
' starts the next through PerformClick, and Button301 and Button302 set or clear checkbox cells in
' DataGridView301.
Imports System.IO

Partial Public Class dv2kerio
	Inherits System.Windows.Forms.Form

	' DavidWorker

	' Applikation vorbereiten
	Private Sub dv2kerio_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

		Me.Text = Me.ProductName

		Label111.Text = Me.ProductName + " " + Version()
		Label112.Text = "(C) 2012 - 2016 by Max Beispielmann"
		Label113.Text = "Beispielmann Systemhaus"
		Label114.Visible = False

		ToolStripStatusLabel1.Text = ""
		ToolStripStatusLabel2.Text = ""
		' The start buttons stay disabled until Button101 has opened the manual, and Button103 is
		' enabled only when CheckLicense also passes.
		Button102.Enabled = False
		Button103.Enabled = False
		Button104.Visible = False

		' Tab 2 is made usable only through Button103.
		TabPage2.Enabled = False
		Button202.Enabled = False
		ComboBox221.DropDownStyle = ComboBoxStyle.DropDownList
		CheckBox232.Checked = True
		Button404.Enabled = False

		Button501.Enabled = False
		Button502.Enabled = False

		' The tabs are removed rather than hidden, so TabCount drops to two; Button202 relies on
		' that count to add TabPage3 back exactly once.
		TabControl1.TabPages.Remove(TabPage3)
		TabControl1.TabPages.Remove(TabPage4)
		TabControl1.TabPages.Remove(TabPage5)

		ComboBox301.DropDownStyle = ComboBoxStyle.DropDownList
		ComboBox302.DropDownStyle = ComboBoxStyle.DropDownList
		' Item order matters. Button301 and Button302 map SelectedIndex n from 1 to 7 to grid
		' column n+2, so "(Ein)gang" at index 1 is column 3 and "(Eig)ene Ordner" at index 7 is
		' column 9. Index 0 stands for all columns 3 to 9.
		ComboBox302.Items.Add("Alle Ordner")
		ComboBox302.Items.Add("(Ein)gang")
		ComboBox302.Items.Add("(Aus)gang")
		ComboBox302.Items.Add("(Adr)essen")
		ComboBox302.Items.Add("(Kal)ender")
		ComboBox302.Items.Add("(Auf)gaben")
		ComboBox302.Items.Add("(Ent)würfe")
		ComboBox302.Items.Add("(Eig)ene Ordner")
		ComboBox302.SelectedIndex = 0
		' Progress Bar init
		ProgressBar501.Minimum = 0
		ProgressBar501.Maximum = 100
		' Tab 5 init
		RichTextBox501.Text = "Migrationsbericht" + vbLf
		FehlerInfo = "Zusammenfassung der Fehler" + vbLf
		FilterInfo = "Zusammenfassung der gefilterten Objekte" + vbLf

		' DavidWorker
		bgwScan.WorkerReportsProgress = True
		' Both workers must allow progress and cancellation before they run, because
		' ReportProgress and CancelAsync throw InvalidOperationException otherwise.
		bgwScan.WorkerSupportsCancellation = True
		bgwMigrate.WorkerReportsProgress = True
		bgwMigrate.WorkerSupportsCancellation = True

		' ToolTip
		ToolTip1.SetToolTip(CheckBox231, "Soll ein Public Ordner für alle Domänen" + vbLf + "in Kerio Connect angelegt werden, oder je" + vbLf + "einer für jede Domäne?")
		ToolTip1.SetToolTip(CheckBox232, "Haben Sie Kerio Connect bereits verwendet," + vbLf + "oder ist die Kerio Ordnerstruktur leer?")
		ToolTip1.SetToolTip(CheckBox233, "Sollen die Benutzer sowie die Domäne(n) über-" + vbLf + "nommen werden? (Dies ist nur Vollständig" + vbLf + "möglich und überschreibt vorhandene User.)")
		ToolTip1.SetToolTip(CheckBox234, "Sollen Verteilregeln/Verteilvorgaben aus" + vbLf + "dem David Admin sowie die Regeln aus dem" + vbLf + "Ordner Unverteilt übernommen werden?" + vbLf + "Berücksichtigt werden nur Regeln die einen" + vbLf + "öffentlichen Ordner als Ziel haben." + vbLf + "(Dies ist nur Vollständig möglich und" + vbLf + "überschreibt vorhandene Regeln.)")
		ToolTip1.SetToolTip(CheckBox235, "Sollen Verteilregeln aus dem Benutzer" + vbLf + "Posteingang übernommen werden?" + vbLf + "(Dies ist nur Vollständig möglich und" + vbLf + "überschreibt vorhandene Regeln.)")
		ToolTip1.SetToolTip(CheckBox236, "Soll der SMTP Relay Eintrag aus der Postman" + vbLf + "Konfiguration übernommen werden?")
		ToolTip1.SetToolTip(CheckBox237, "Soll(en) die Vorlage(n) aus David als" + vbLf + "Domain Fußzeile übernommen werden?")
		ToolTip1.SetToolTip(CheckBox241, "Sollen die Daten des David System Users in" + vbLf + "den Ordner #Public\Benutzer\DavidSystemUser" + vbLf + "übernommen werden?")
		ToolTip1.SetToolTip(CheckBox242, "Sollen die Daten von Benutzern die im David" + vbLf + "Administrator gelöscht wurden in den Ordner" + vbLf + "#Public\Benutzer\Username übernommen werden?")
		ToolTip1.SetToolTip(Button203, "Zuordnung der Domainfußzeile je Domain")

		' Konfig laden
		INIFile = ".\dv2kerio.ini"
		' The INI path is relative, so it is resolved against the current working directory. If
		' the file is missing, every option keeps its existing value.
		If File.Exists(INIFile) Then
			' ReadManual
			Try
				' Each option is read in its own Try, so a missing or unconvertible key affects
				' only that one option.
				ReadManual = UCase(LoadCfg("Common", "ReadManual"))
			Catch ex As Exception

			End Try
			' Filter Option
			Try
				Filter = UCase(LoadCfg("Common", "Filter"))
			Catch ex As Exception

			End Try
			Try
				' iCal is only ever set to True here. Any other value, or a failed read, leaves it
				' unchanged.
				If LCase(LoadCfg("Common", "iCal")) = "tobit" Then
					iCal = True
				End If
			Catch ex As Exception

			End Try
			' Click'n'Run Option
			Try
				Click_n_Run = UCase(LoadCfg("Common", "Click_n_Run"))
			Catch ex As Exception

			End Try
			' NextGen Option
			Try
				NextGen = UCase(LoadCfg("Common", "NextGen"))
			Catch ex As Exception

			End Try
			' Debug Option
			Try
				Debug = UCase(LoadCfg("Common", "Debug"))
			Catch ex As Exception

			End Try
			' dvLogin
			Try
				' If ClientAuth cannot be read, the Catch falls back to "AUTH" with empty
				' credentials and tries to write all three keys back, ignoring any failure. If
				' ClientAuth is False, "NOAUTH" is used with the stored credentials, and each one
				' that cannot be read becomes an empty string.
				ClientAuth = LoadCfg("dvLogin", "ClientAuth")
				If Not ClientAuth Then
					dvAuthStr = "NOAUTH"
					Try
						dvUsername = LoadCfg("dvLogin", "Username")
					Catch ex As Exception
						dvUsername = ""
					End Try
					Try
						dvPassword = LoadCfg("dvLogin", "Password")
					Catch ex As Exception
						dvPassword = ""
					End Try
				Else
					dvAuthStr = "AUTH"
					dvUsername = ""
					dvPassword = ""
				End If

			Catch ex As Exception
				dvAuthStr = "AUTH"
				dvUsername = ""
				dvPassword = ""
				Try
					SaveCfg("dvLogin", "ClientAuth", ClientAuth)
					SaveCfg("dvLogin", "Username", dvUsername)
					SaveCfg("dvLogin", "Password", dvPassword)
				Catch
				End Try
			End Try
		End If

		For Each item In My.Application.CommandLineArgs
			' Switches are matched after trimming and lowercasing, so " /CNR" also sets
			' Click_n_Run. They run after the INI read, so they can only switch options on.
			Select Case Trim(LCase(item))
				Case "/debug"
					Debug = True
				Case "/cnr"
					Click_n_Run = True
			End Select
		Next

		If Click_n_Run Then
			Label114.Text = "Click'n'Run Mode aktiv"
			Label114.Visible = True
			Label114.ForeColor = Color.Red
			Button103.Text = "Start"
		End If
		' NextGen wins over Click_n_Run: it replaces the label text and turns Click_n_Run off
		' again, restoring the "Weiter" caption. Without NextGen, grid column 10 is hidden.
		If NextGen Then
			Label114.Text = "NextGen Mode aktiv"
			Label114.Visible = True
			Label114.ForeColor = Color.Red
			If Click_n_Run Then
				Click_n_Run = False
				Button103.Text = "Weiter"
			End If
		Else
			DataGridView301.Columns(10).Visible = False
		End If

		' Verzeichnisse erzeugen, falls nicht vorhanden
		If Not Directory.Exists(Application.StartupPath + "\tmp") Then
			Directory.CreateDirectory(Application.StartupPath + "\tmp")
		End If
		If Debug Then
			If Not Directory.Exists(Application.StartupPath + "\log") Then
				Directory.CreateDirectory(Application.StartupPath + "\log")
			End If
		End If

		ToolStripStatusLabel1.Text = "Bitte haben Sie Geduld ..."
		' Refresh paints the waiting text before AutoKonfig runs on the UI thread.
		Me.Refresh()

		AutoKonfig()

	End Sub

	Private Sub Button101_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button101.Click
		If File.Exists(".\dv2kerio.pdf") Then
			Try
				' Process.Start opens the PDF with its associated program, and any exception is
				' reported as a missing PDF reader. Opening the PDF counts as reading the manual,
				' and this is saved to the INI.
				Process.Start(".\dv2kerio.pdf")
				ReadManual = True
				SaveCfg("Common", "ReadManual", ReadManual)
				If CheckLicense() Then
					Button102.Enabled = True
					Button103.Enabled = True
					Button103.Select()
				Else
					Button102.Enabled = True
					Button102.Select()
				End If
			Catch ex As Exception
				ToolStripStatusLabel1.Text = "Kein PDF Reader vorhanden"
			End Try
		Else
			ToolStripStatusLabel1.Text = "dv2kerio.pdf nicht gefunden"
		End If
	End Sub

	Private Sub Button102_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button102.Click
		License.Show()
	End Sub

	Private Sub Button103_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button103.Click
		TabPage2.Enabled = True
		TabControl1.SelectedTab = TabPage2
		ReadDvTemplates()
		Button201.Select()
		' In Click_n_Run mode the wizard goes straight on to Button201.
		If Click_n_Run Then
			Button201.PerformClick()
		End If
	End Sub

	Private Sub Button104_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button104.Click
		' Passing False for Wait makes Shell return at once instead of waiting for the editor to
		' close.
		Shell("notepad " + INIFile, AppWinStyle.NormalFocus, False, -1)
	End Sub

	Private Sub CheckBox231_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox231.CheckedChanged
		' Keeps GlobalPublic in step with the checkbox. Button201 also sets both from the target
		' configuration.
		If CheckBox231.Checked Then
			GlobalPublic = True
		Else
			GlobalPublic = False
		End If
	End Sub

	Private Sub CheckBox237_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox237.CheckedChanged
		If CheckBox237.Checked Then
			Button203.Enabled = True
		Else
			Button203.Enabled = False
		End If
	End Sub

	Private Sub Button201_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button201.Click
		If CheckLicense() Then
			KerioMail = TextBox222.Text
			KerioDomain = ComboBox221.Text
			' A path longer than four characters loses one trailing backslash, so "D:\Mail\"
			' becomes "D:\Mail". A path of four characters or fewer, or one that cannot be
			' created, becomes empty. The result is written back to TextBox222.
			If Len(KerioMail) > 4 Then
				If Strings.Right(KerioMail, 1) = "\" Then
					KerioMail = Mid(KerioMail, 1, Len(KerioMail) - 1)
				End If
				If Not Directory.Exists(KerioMail) Then
					Try
						Directory.CreateDirectory(KerioMail)
					Catch ex As Exception
						KerioMail = ""
					End Try
				End If
			Else
				KerioMail = ""
			End If
			TextBox222.Text = KerioMail
			If Directory.Exists(KerioMail) Then
				' mailserver.cfg is taken from KerioPrg when that is set, otherwise from the cfg
				' folder beside the executable. In the second case CfgInStore records that the
				' stored copy is in use.
				If (KerioPrg <> "" And File.Exists(KerioPrg + "\mailserver.cfg")) Or (KerioPrg = "" And File.Exists(Application.StartupPath + "\cfg\mailserver.cfg")) Then
					If KerioPrg = "" Then
						RichTextBox501.Text = RichTextBox501.Text + "Lese Kerio Konfiguration aus dv2kerio\cfg Verzeichnis." + vbLf
						CfgInStore = True
					End If
					' A value of "0" means one public folder for all domains. Setting the checkbox
					' also fires its CheckedChanged handler.
					If ReadKerioCfg("Misc", "PublicFoldersPerDomain") = "0" Then
						GlobalPublic = True
						CheckBox231.Checked = True
					Else
						GlobalPublic = False
						CheckBox231.Checked = False
					End If
					' SwitchKerioKonfig(True) runs only while CheckBox233 is disabled. Without a
					' usable configuration, SwitchKerioKonfig(False) runs instead.
					If Not CheckBox233.Enabled Then
						SwitchKerioKonfig(True)
					End If
					' Users come from a users.csv export when one is found, first under KerioPrg
					' and then in the local cfg folder. Otherwise ReadKerioUser is used.
					If KerioPrg <> "" And File.Exists(KerioPrg + "\users.csv") Then
						ReadKerioUserExport()
					ElseIf KerioMail <> "" And File.Exists(Application.StartupPath + "\cfg\users.csv") Then
						ReadKerioUserExport()
					Else
						ReadKerioUser()
					End If
				Else
					SwitchKerioKonfig(False)
				End If
			End If
			' Saving and unlocking the next step require a target path, a DvRoot value and a
			' non-empty first cell in dtUser, so dtUser must already hold at least one row here.
			If TextBox222.Text <> "" AndAlso (DvRoot <> "" And dtUser.Rows(0)(0) <> "") Then
				SaveKonfig()
				Button202.Enabled = True
			End If
			' PerformClick does nothing on a disabled button, so the Click_n_Run chain stops here
			' if the check above failed.
			If Click_n_Run Then
				Button202.PerformClick()
			End If
		End If
	End Sub

	Private Sub Button202_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button202.Click
		If CheckLicense() Then
			TextBox222.Text = KerioMail
			SaveKonfig()
			ShowUserFolder()
			' TabPage3 is added only when it is missing, so repeated clicks just select it again.
			If TabControl1.TabCount < 3 Then
				TabControl1.TabPages.Add(TabPage3)
			End If
			TabControl1.SelectedTab = TabPage3
			If Click_n_Run Then
				Button304.PerformClick()
			End If
		End If
	End Sub

	Private Sub Button203_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button203.Click
		Match.ActiveFooter()
	End Sub

	Private Sub Button301_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button301.Click
		Dim i As Integer
		Dim j As Integer
		' ComboBox301 index 0 means every row, and index k above 0 addresses grid row k-1, so
		' index 3 targets row 2. ComboBox302 index 0 sets columns 3 to 9, and index n sets column
		' n+2.
		If ComboBox301.SelectedIndex = 0 Then
			For i = 0 To DataGridView301.RowCount - 1
				If ComboBox302.SelectedIndex <> 0 Then
					DataGridView301.Rows(i).Cells(ComboBox302.SelectedIndex + 2).Value = True
				Else
					For j = 3 To 9
						DataGridView301.Rows(i).Cells(j).Value = True
					Next
				End If
			Next
		Else
			If ComboBox302.SelectedIndex <> 0 Then
				DataGridView301.Rows(ComboBox301.SelectedIndex - 1).Cells(ComboBox302.SelectedIndex + 2).Value = True
			Else
				For j = 3 To 9
					DataGridView301.Rows(ComboBox301.SelectedIndex - 1).Cells(j).Value = True
				Next
			End If
		End If
	End Sub

	Private Sub Button302_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button302.Click
		Dim i As Integer
		Dim j As Integer
		' Uses the same row and column mapping as Button301 but sets the cells to False.
		If ComboBox301.SelectedIndex = 0 Then
			For i = 0 To DataGridView301.RowCount - 1
				If ComboBox302.SelectedIndex <> 0 Then
					DataGridView301.Rows(i).Cells(ComboBox302.SelectedIndex + 2).Value = False
				Else
					For j = 3 To 9
						DataGridView301.Rows(i).Cells(j).Value = False
					Next
				End If
			Next
		Else
			If ComboBox302.SelectedIndex <> 0 Then
				DataGridView301.Rows(ComboBox301.SelectedIndex - 1).Cells(ComboBox302.SelectedIndex + 2).Value = False
			Else
				For j = 3 To 9
					DataGridView301.Rows(ComboBox301.SelectedIndex - 1).Cells(j).Value = False
				Next
			End If
		End If
	End Sub

End Class
