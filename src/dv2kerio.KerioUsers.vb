' Loads the transfer switches from the configuration into the form's check boxes and reads Kerio
' user accounts into the shared dtKerioUser table. The accounts come either from the list-based
' users.cfg or from the users.csv export. SaveKerioUserCfg then rewrites users.cfg line by line.
' CheckBox233 and CheckBox234 decide whether each list is regenerated by the Save helpers or
' copied through unchanged. Every method reports problems by appending German text to
' RichTextBox501. The readers use file number 1. The writer keeps file number 2 open as output
' while SaveKerioUser, SaveKerioAlias, SaveKerioUserAdd and SaveKerioUserAlert run.
Partial Public Class dv2kerio
    Inherits System.Windows.Forms.Form

    Private Sub ReadCfgSwitches()
        ' Cfg-Schalter lesen
        If ReadKerioCfg("Misc", "PublicFoldersPerDomain") = "0" Then
            ' "Globale öff. Ordner" aktiv
            GlobalPublic = True
            CheckBox231.Checked = True
        Else
            ' "Globale öff. Ordner" deaktiv
            GlobalPublic = False
            CheckBox231.Checked = False
        End If

        ' "Kerio User übertragen" wegen
        Dim CreateUserCfgSwitch As String = LoadCfg("Connect", "CreateUserCfg")
        ' A missing or empty entry counts as switched on, as does "true" in any letter case; any
        ' other value such as "false" or "0" clears the box. The same rule is used for the four
        ' switches below.
        If CreateUserCfgSwitch = "" Or LCase(CreateUserCfgSwitch) = "true" Then
            CheckBox233.Checked = True
        Else
            CheckBox233.Checked = False
        End If

        ' "Kerio Aliase übertragen" wegen
        Dim CreateAliasSwitch As String = LoadCfg("Connect", "CreateAlias")
        If CreateAliasSwitch = "" Or LCase(CreateAliasSwitch) = "true" Then
            CheckBox234.Checked = True
        Else
            CheckBox234.Checked = False
        End If

        ' "Kerio Mailserverregeln übertragen" wegen
        Dim CreateUserRegelnSwitch As String = LoadCfg("Connect", "CreateUserRegeln")
        If CreateUserRegelnSwitch = "" Or LCase(CreateUserRegelnSwitch) = "true" Then
            CheckBox235.Checked = True
        Else
            CheckBox235.Checked = False
        End If

        ' "Kerio SMTP-Relay übertragen" wegen
        Dim CreateSMTPRelaySwitch As String = LoadCfg("Connect", "CreateSMTPRelay")
        If CreateSMTPRelaySwitch = "" Or LCase(CreateSMTPRelaySwitch) = "true" Then
            CheckBox236.Checked = True
        Else
            CheckBox236.Checked = False
        End If

        ' "Disclaimer/Sig übertragen" wegen
        Dim CreateDomainFooterSwitch As String = LoadCfg("Connect", "CreateDomainFooter")
        If CreateDomainFooterSwitch = "" Or LCase(CreateDomainFooterSwitch) = "true" Then
            CheckBox237.Checked = True
        Else
            CheckBox237.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Turning the option on checks and enables boxes 233 to 236; turning it off clears and
    ''' disables them. CheckBox237 only has its Enabled state changed, so its Checked value from
    ''' ReadCfgSwitches stays as it was.
    ''' </summary>
    Private Sub SwitchKerioKonfig(ByVal OnOff As Boolean)
        If OnOff Then
            CheckBox233.Checked = True
            CheckBox234.Checked = True
            CheckBox235.Checked = True
            CheckBox236.Checked = True

            CheckBox233.Enabled = True
            CheckBox234.Enabled = True
            CheckBox235.Enabled = True
            CheckBox236.Enabled = True
            CheckBox237.Enabled = True
        Else
            CheckBox233.Checked = False
            CheckBox234.Checked = False
            CheckBox235.Checked = False
            CheckBox236.Checked = False

            CheckBox233.Enabled = False
            CheckBox234.Enabled = False
            CheckBox235.Enabled = False
            CheckBox236.Enabled = False
            CheckBox237.Enabled = False
        End If
    End Sub

    Private Sub ReadKerioUser()
        Dim FileLine As String
        Dim ParseMode As String
        Dim ParseError As Boolean = False
        Dim KerioUserFile As String
        Dim VarName As String
        Dim VarDomain As String
        Dim VarFullname As String
        Dim VarMailAddress As String
        Dim VarGuid As String
        Dim NewName As String = ""
        Dim NewDomain As String = ""
        Dim NewFullname As String = ""
        Dim NewGuid As String = ""

        ParseMode = ""

        ' Setup Parse
        VarName = "<variable name=""name"">"
        VarDomain = "<variable name=""domain"">"
        VarFullname = "<variable name=""fullname"">"
        VarMailAddress = "<variable name=""mailaddress"">"
        VarGuid = "<variable name=""guid"">"

        ' Setup DataTables
        dtKerioUser.Reset()
        dtKerioUser.Columns.Add("Name", Type.GetType("System.String"))
        dtKerioUser.Columns.Add("Domain", Type.GetType("System.String"))
        dtKerioUser.Columns.Add("Fullname", Type.GetType("System.String"))
        dtKerioUser.Columns.Add("MailAdr", Type.GetType("System.String"))
        dtKerioUser.Columns.Add("Guid", Type.GetType("System.String"))

        ' KerioUserCgf finden
        If KerioPrg <> "" And System.IO.File.Exists(KerioPrg & "\users.cfg") Then
            KerioUserFile = KerioPrg & "\users.cfg"
        ElseIf System.IO.File.Exists(Application.StartupPath & "\cfg\users.cfg") Then
            KerioUserFile = Application.StartupPath & "\cfg\users.cfg"
            CfgInStore = True
        Else
            KerioUserFile = ""
        End If

        Try
            If System.IO.File.Exists(KerioUserFile) Then
                FileOpen(1, KerioUserFile, OpenMode.Input)
                ParseMode = ""
                Dim MailAdrList As String = Nothing
                Do While Not EOF(1)
                    FileLine = Trim(LineInput(1))
                    ' Lines before the exact, trimmed, case-insensitive user list header are
                    ' ignored because ParseMode stays empty until it is seen.
                    If LCase(FileLine) = "<list name=""user"">" Then
                        ParseMode = "User"
                    ElseIf ParseMode = "User" Then
                        ' The tag is found in a lowercased copy, but the offset is applied to the
                        ' original line so the value keeps its case. Example: for "<variable
                        ' name="name">anna</variable>", cutting after the tag leaves
                        ' "anna</variable>", "</variable>" sits at 5, and Mid(...,1,4) gives
                        ' "anna". If the closing tag is on another line, InStr returns 0 and Mid
                        ' gets length -1, which raises an exception; the Catch then reports the
                        ' whole read as failed, keeping the rows already added.
                        If InStr(LCase(FileLine), VarName) Then
                            ' Varname
                            FileLine = Mid(FileLine, InStr(LCase(FileLine), VarName) + Len(VarName))
                            NewName = Mid(FileLine, 1, InStr(FileLine, "</variable>") - 1)
                        ElseIf InStr(LCase(FileLine), VarDomain) Then
                            ' VarDomain
                            FileLine = Mid(FileLine, InStr(LCase(FileLine), VarDomain) + Len(VarDomain))
                            NewDomain = Mid(FileLine, 1, InStr(FileLine, "</variable>") - 1)
                        ElseIf InStr(LCase(FileLine), VarFullname) Then
                            ' VarFullname
                            FileLine = Mid(FileLine, InStr(LCase(FileLine), VarFullname) + Len(VarFullname))
                            NewFullname = Mid(FileLine, 1, InStr(FileLine, "</variable>") - 1)
                        ElseIf InStr(LCase(FileLine), VarMailAddress) Then
                            ' VarMailAddress
                            FileLine = Mid(FileLine, InStr(LCase(FileLine), VarMailAddress) + Len(VarMailAddress))
                            ' A Nothing MailAdrList compares equal to "" in Visual Basic, so the
                            ' first address starts the list. Later addresses are appended with
                            ' ";", so two mailaddress lines give "a@x;b@x".
                            If MailAdrList = "" Then
                                MailAdrList = Mid(FileLine, 1, InStr(FileLine, "</variable>") - 1)
                            Else
                                MailAdrList = MailAdrList & ";" & Mid(FileLine, 1, InStr(FileLine, "</variable>") - 1)
                            End If
                        ElseIf InStr(LCase(FileLine), VarGuid) Then
                            ' VarGuid
                            FileLine = Mid(FileLine, InStr(LCase(FileLine), VarGuid) + Len(VarGuid))
                            NewGuid = Mid(FileLine, 1, InStr(FileLine, "</variable>") - 1)
                        ElseIf FileLine = "</listitem>" Then
                            ' Only an exact "</listitem>" commits a row. Resetting MailAdrList,
                            ' NewFullname and NewGuid afterwards keeps one user's values out of the
                            ' next user's row.
                            dtKerioUser.Rows.Add(NewName, NewDomain, NewFullname, MailAdrList, NewGuid)
                            ' NewName and NewDomain are not cleared here, so a user without its
                            ' own name or domain line inherits the previous user's value.
                            MailAdrList = Nothing
                            NewFullname = ""
                            NewGuid = ""
                        ElseIf FileLine = "</list>" Then
                            ' Reading stops at the first exact closing "</list>" after the header,
                            ' so later lists in the file are never read.
                            Exit Do
                        End If
                    End If
                Loop
                FileClose(1)
                If Debug = True Then
                    ' The path is relative, so the dump lands in a log folder under the current
                    ' working directory rather than necessarily beside the program.
                    dtKerioUser.WriteXml(".\log\KerioUser(K).xml")
                End If
            Else
                ParseError = True
            End If
        Catch ex As Exception
            FileClose(1)
            ParseError = True
        End Try
        If ParseError Then
            ' Nachricht Fehler beim Lesen
            RichTextBox501.Text = RichTextBox501.Text & "Fehler beim Lesen der Kerio Benutzerdaten. Zugriffsrechte?" & vbLf
        End If
    End Sub

    ''' <summary>
    ''' This reads the CSV export as a substitute source and fills the same five columns as
    ''' ReadKerioUser. Domain is always KerioDomain. Guid is always the empty NewGuid, because
    ''' nothing in this method assigns it.
    ''' </summary>
    Private Sub ReadKerioUserExport()
        RichTextBox501.Text = RichTextBox501.Text & "Benutzer werden aus USERS.CSV statt USERS.CFG gelesen." & vbLf
        Dim FileLine As String
        Dim Counter As Integer
        Dim ParseError As Boolean = False
        Dim KerioUserFile As String
        Dim NewName As String = ""
        Dim NewFullname As String = ""
        Dim NewMailAdr As String
        Dim NewGuid As String = ""

        ' Setup DataTables
        dtKerioUser.Reset()
        dtKerioUser.Columns.Add("Name", Type.GetType("System.String"))
        dtKerioUser.Columns.Add("Domain", Type.GetType("System.String"))
        dtKerioUser.Columns.Add("Fullname", Type.GetType("System.String"))
        dtKerioUser.Columns.Add("MailAdr", Type.GetType("System.String"))
        dtKerioUser.Columns.Add("Guid", Type.GetType("System.String"))

        ' KerioUserCgf finden
        If KerioPrg <> "" And System.IO.File.Exists(KerioPrg & "\users.csv") Then
            KerioUserFile = KerioPrg & "\users.csv"
        ElseIf System.IO.File.Exists(Application.StartupPath & "\cfg\users.csv") Then
            KerioUserFile = Application.StartupPath & "\cfg\users.csv"
            CfgInStore = True
        Else
            KerioUserFile = ""
        End If
        Try
            If System.IO.File.Exists(KerioUserFile) Then
                FileOpen(1, KerioUserFile, OpenMode.Input)
                ' The first line is read and discarded as the header row.
                FileLine = LineInput(1)
                NewMailAdr = ""
                ' Inhalt parsen
                Do While Not EOF(1)
                    FileLine = Trim(LineInput(1))
                    Counter = 0
                    ' A line with fewer fields leaves the missing ones empty.
                    NewName = ""
                    NewFullname = ""
                    NewMailAdr = ""
                    ' Fields are peeled off left to right at each ";". Only fields 1 (name), 2
                    ' (full name) and 9 (addresses) are kept. A field is taken only if a ";"
                    ' follows it, so a ninth field ending the line is never read. An empty line
                    ' still adds a row with empty name, full name and addresses.
                    Do While InStr(FileLine, ";")
                        Counter = Counter + 1
                        Select Case Counter
                            Case 1
                                NewName = Mid(FileLine, 1, InStr(FileLine, ";") - 1)
                            Case 2
                                NewFullname = Mid(FileLine, 1, InStr(FileLine, ";") - 1)
                            Case 9
                                NewMailAdr = Mid(FileLine, 1, InStr(FileLine, ";") - 1)
                                If InStr(NewMailAdr, """") <> 0 Then
                                    NewMailAdr = Replace(NewMailAdr, """", "")
                                End If
                                If InStr(NewMailAdr, ",") <> 0 Then
                                    NewMailAdr = Mid(NewMailAdr, InStr(NewMailAdr, ",") + 1)
                                    If InStr(NewMailAdr, ",") <> 0 Then
                                        NewMailAdr = Replace(NewMailAdr, ",", ";")
                                    End If
                                Else
                                    NewMailAdr = ""
                                End If
                                ' Nothing after field 9 is needed, so the field loop ends here.
                                Exit Do
                        End Select
                        FileLine = Mid(FileLine, InStr(FileLine, ";") + 1)
                    Loop
                    dtKerioUser.Rows.Add(NewName, KerioDomain, NewFullname, NewMailAdr, NewGuid)
                Loop
                FileClose(1)
                If Debug = True Then
                    dtKerioUser.WriteXml(".\log\KerioUser(KE).xml")
                End If
            Else
                ParseError = True
            End If
        Catch ex As Exception
            ParseError = True
        End Try
        If ParseError Then
            ' Nachricht Fehler beim Lesen
            RichTextBox501.Text = RichTextBox501.Text & "Fehler beim Lesen des Kerio Benutzerexports. Zugriffsrechte?" & vbLf
        End If
    End Sub

    ''' <summary>
    ''' Each list in users.cfg is tracked by its own flag while the method is inside it. When the
    ''' matching box is checked, the opening tag calls the Save helper and every original line up to
    ''' the closing tag is dropped: no branch prints them, and the final branch requires all flags
    ''' to be False. When the box is unchecked, the opening tag is printed in fixed case and the
    ''' list's lines are copied through until "&lt;/list&gt;". Lines outside the four lists, such as
    ''' the Group list, are copied unchanged.
    ''' </summary>
    Private Sub SaveKerioUserCfg()
        Dim KerioUserFile As String
        Dim SaveLine As String
        Dim ChangeUser As Boolean = False
        Dim ChangeAlias As Boolean = False
        Dim ChangeAdditional As Boolean = False
        Dim ChangeAlert As Boolean = False

        Try
            KerioUserFile = CfgFilePlace("\users.cfg")
            ' User.cfg öffnen
            If System.IO.File.Exists(KerioUserFile) Then
                ' The old content is read from the path BackupFile returns while file 2 writes the
                ' original path anew. Both must be open before the helpers run, because file 2 is
                ' their output.
                FileOpen(1, BackupFile(KerioUserFile), OpenMode.Input)
                FileOpen(2, KerioUserFile, OpenMode.Output)
                RichTextBox501.Text = RichTextBox501.Text & "Bearbeite Kerio's USERS.CFG" & vbLf
                Do While Not EOF(1)
                    SaveLine = LineInput(1)
                    ' List headers match case-insensitively through LCase, but "</list>" is
                    ' matched case-sensitively.
                    If InStr(LCase(SaveLine), "<list name=""user"">") Then
                        ' User bearbeiten
                        ChangeUser = True
                        If CheckBox233.Checked Then
                            SaveKerioUser()
                        Else
                            PrintLine(2, "<list name=""User"">")
                        End If
                    ElseIf InStr(SaveLine, "</list>") And ChangeUser = True Then
                        ' User bearbeitet
                        ChangeUser = False
                        If CheckBox233.Checked = False Then
                            PrintLine(2, "</list>")
                        End If
                    ElseIf ChangeUser And CheckBox233.Checked = False Then
                        PrintLine(2, SaveLine)
                        ' Alias
                    ElseIf InStr(LCase(SaveLine), "<list name=""alias"">") Then
                        ' Alias bearbeiten
                        ChangeAlias = True
                        If CheckBox234.Checked Then
                            SaveKerioAlias()
                        Else
                            PrintLine(2, "<list name=""Alias"">")
                        End If
                    ElseIf InStr(SaveLine, "</list>") And ChangeAlias = True Then
                        ' Alias bearbeitet
                        ChangeAlias = False
                        If CheckBox234.Checked = False Then
                            PrintLine(2, "</list>")
                        End If
                    ElseIf ChangeAlias And CheckBox234.Checked = False Then
                        PrintLine(2, SaveLine)
                        ' Benutzerdatenverwaltung
                    ElseIf InStr(LCase(SaveLine), "<list name=""useradditionaldata"">") Then
                        ' Userverwaltung bearbeiten
                        ChangeAdditional = True
                        ' UserAdditionalData and LastAlertsShown follow the user switch
                        ' CheckBox233, not a switch of their own.
                        If CheckBox233.Checked Then
                            SaveKerioUserAdd()
                        Else
                            PrintLine(2, "<list name=""UserAdditionalData"">")
                        End If
                    ElseIf InStr(SaveLine, "</list>") And ChangeAdditional = True Then
                        ' Userverwaltung bearbeitet
                        ChangeAdditional = False
                        If CheckBox233.Checked = False Then
                            PrintLine(2, "</list>")
                        End If
                    ElseIf ChangeAdditional And CheckBox233.Checked = False Then
                        PrintLine(2, SaveLine)
                        ' Benutzeralarme
                    ElseIf InStr(LCase(SaveLine), "<list name=""lastalertsshown"">") Then
                        ' Benutzeralarme bearbeiten
                        ChangeAlert = True
                        If CheckBox233.Checked Then
                            SaveKerioUserAlert()
                        Else
                            PrintLine(2, "<list name=""LastAlertsShown"">")
                        End If
                    ElseIf InStr(SaveLine, "</list>") And ChangeAlert = True Then
                        ' Benutzeralarme bearbeitet
                        ChangeAlert = False
                        If CheckBox233.Checked = False Then
                            PrintLine(2, "</list>")
                        End If
                    ElseIf ChangeAlert And CheckBox233.Checked = False Then
                        PrintLine(2, SaveLine)
                    ElseIf ChangeUser = False And ChangeAlias = False And ChangeAdditional = False And ChangeAlert = False Then
                        PrintLine(2, SaveLine)
                    End If
                Loop
                FileClose(1)
                FileClose(2)
            Else
                ' neue User.cfg schreiben
                FileOpen(2, KerioUserFile, OpenMode.Output)
                RichTextBox501.Text = RichTextBox501.Text & "Erstelle Kerio's USERS.CFG" & vbLf
                PrintLine(2, "<config>")
                SaveKerioUser()
                PrintLine(2, "")
                PrintLine(2, "<list name=""Group"">")
                PrintLine(2, "</list>")
                PrintLine(2, "")
                SaveKerioAlias()
                PrintLine(2, "</config>")
                FileClose(2)
            End If
        Catch ex As Exception
            ' Fehlermeldung
            RichTextBox501.Text = RichTextBox501.Text & "Fehler beim Speichern der Kerio Benutzerkonfiguration. Zugriffsrechte?" & vbLf
        End Try
    End Sub
End Class
