' Reads distribution rules, alias records, address categories and message templates from the
' source archive under DvRoot, and turns them into rows of the form's DataTables and sieve rules
' appended to each user's filter.siv under KerioMail. dtMigrate's rows drive the work:
' ReadDvUserURT walks them to find user inboxes that have a rule file, and calls ReadDvUserRegeln
' for each one. ReadDvUserRegeln maps folder paths back through dtMigrate with TranslateDvFolder.
' ReadDvVerteil and ReadDvVerteilArc decode single records into dtAlias, using the same field
' scheme of separator, tag byte and NUL-ended value. ReadKerioCfg and TempKerioCfg take target
' settings from mailserver.cfg, and DvRoot, KerioDomain and KerioMail must be set before the
' readers run.
Imports System.Text
Imports System.IO

Partial Public Class dv2kerio
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Decodes one distribution record into dtAlias. Each field is a separator character, a tag
    ''' byte and a value that runs to the next NUL. Tag 1 is the recipient, 2 the name and 3 the
    ''' target folder, and other tags are ignored. A repeated tag keeps its last value.
    ''' </summary>
    Private Sub ReadDvVerteil(Datensatz As String)
        Dim Content, Bezeichnung, Zielordner, Empfaenger As String
        Content = ""
        Bezeichnung = ""
        Zielordner = ""
        Empfaenger = ""
        ' Trailing NULs are padding, and cutting them lets the loop stop at the last real field
        ' instead of stepping through empty ones.
        Do While Strings.Right(Datensatz, 1) = Chr(0)
            Datensatz = Mid(Datensatz, 1, Len(Datensatz) - 1)
        Loop

        Do While Datensatz <> ""
            ' InStr searches the text after the leading separator, so a result p puts the NUL at
            ' position p+1 of Datensatz. Example: for sep & Chr(1) & "abc" & NUL & Chr(2) & "def",
            ' p is 5 and Content is Chr(1) & "abc". Datensatz restarts at the NUL, which then acts
            ' as the next separator.
            If InStr(Mid(Datensatz, 2), Chr(0)) Then
                Content = Mid(Datensatz, 2, InStr(Mid(Datensatz, 2), Chr(0)) - 1)
                Datensatz = Mid(Datensatz, InStr(Mid(Datensatz, 2), Chr(0)) + 1)
            Else
                ' With no further NUL, the rest is the last field and the loop ends.
                Content = Mid(Datensatz, 2)
                Datensatz = ""
            End If
            Select Case Mid(Content, 1, 1)
                Case Chr(&H1)
                    Empfaenger = Mid(Content, 2)
                Case Chr(&H2)
                    ' The name is turned back into bytes with the system ANSI code page and
                    ' decoded again as code page 850, so text stored in code page 850 comes out
                    ' right. This holds only while the record string was itself decoded with the
                    ' ANSI code page.
                    Bezeichnung = System.Text.Encoding.GetEncoding(850).GetString(System.Text.Encoding.Default.GetBytes(Mid(Content, 2)))
                Case Chr(&H3)
                    Zielordner = LCase(Mid(Content, 2))
            End Select
        Loop
        ' Zielordner is lowercased, so this prefix test only matches when DvRoot is lowercase too. Rows
        ' without an "@" in the recipient are dropped.
        If InStr(Empfaenger, "@") And DvRoot = Mid(Zielordner, 1, Len(DvRoot)) Then
            dtAlias.Rows.Add(Bezeichnung, Empfaenger, Zielordner)
        End If
    End Sub

    ''' <summary>
    ''' Decodes the archive form of a distribution record. Characters 3 to 137 hold the name, cut at
    ''' its first NUL, so a NUL must occur there or Mid gets a negative length and throws. Tagged
    ''' fields follow from character 139, parsed as in ReadDvVerteil.
    ''' </summary>
    Private Sub ReadDvVerteilArc(Datensatz As String)
        Dim Content, Bezeichnung, Zielordner, Empfaenger As String
        Content = ""
        Bezeichnung = ""
        Zielordner = ""
        Empfaenger = ""
        Do While Strings.Right(Datensatz, 1) = Chr(0)
            Datensatz = Mid(Datensatz, 1, Len(Datensatz) - 1)
        Loop

        Bezeichnung = Mid(Datensatz, 3, 135)
        Bezeichnung = Mid(Bezeichnung, 1, InStr(Bezeichnung, Chr(0)) - 1)
        Bezeichnung = System.Text.Encoding.GetEncoding(850).GetString(System.Text.Encoding.Default.GetBytes(Bezeichnung))
        Datensatz = Mid(Datensatz, 139)
        Do While Datensatz <> ""
            If InStr(Mid(Datensatz, 2), Chr(0)) Then
                Content = Mid(Datensatz, 2, InStr(Mid(Datensatz, 2), Chr(0)) - 1)
                Datensatz = Mid(Datensatz, InStr(Mid(Datensatz, 2), Chr(0)) + 1)
            Else
                Content = Mid(Datensatz, 2)
                Datensatz = ""
            End If
            ' The tags here differ from ReadDvVerteil: 2 is the recipient and 1 is Zielordner.
            Select Case Mid(Content, 1, 1)
                Case Chr(&H2)
                    Empfaenger = Mid(Content, 2)
                Case Chr(&H1)
                    Zielordner = LCase(Mid(Content, 2))
            End Select
        Loop
        If InStr(Empfaenger, "@") And DvRoot = Mid(Zielordner, 1, Len(DvRoot)) Then
            dtAlias.Rows.Add(Bezeichnung, Empfaenger, Zielordner)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds dtVerteil from each dtMigrate row that names a user inbox. Column 0 must be exactly
    ''' 16 characters shaped user\XXXXXXXX\in, so the 8-character ID sits at positions 6 to 13.
    ''' Column 1 starts with the domain, and the mailbox name is the segment after it.
    ''' </summary>
    Public Sub ReadDvUserURT()
        Dim Benutzer, TBenutzer, KBenutzer As String

        RichTextBox501.Text = RichTextBox501.Text & "Lege User Verteilregeln an" & vbLf
        ' Reset drops both rows and columns, so the schema is added again on each call, in the
        ' order that ReadDvUserRegeln uses in Rows.Add.
        dtVerteil.Reset()
        dtVerteil.Columns.Add("Art", System.Type.GetType("System.String"))
        dtVerteil.Columns.Add("Benutzer", System.Type.GetType("System.String"))
        dtVerteil.Columns.Add("Bezeichnung", System.Type.GetType("System.String"))
        dtVerteil.Columns.Add("Betreff", System.Type.GetType("System.String"))
        dtVerteil.Columns.Add("Empfaenger", System.Type.GetType("System.String"))
        dtVerteil.Columns.Add("Absender", System.Type.GetType("System.String"))
        dtVerteil.Columns.Add("Zielordner", System.Type.GetType("System.String"))
        For Each dtRow In dtMigrate.Rows

            TBenutzer = dtRow(0)
            KBenutzer = dtRow(1)
            If Len(TBenutzer) = 16 And LCase(TBenutzer).StartsWith("user\") And LCase(TBenutzer).EndsWith("\in") Then
                Benutzer = Mid(TBenutzer, 6, 8)
                ' Example with KerioDomain "dom": "dom\jdoe\Inbox" loses "dom\" and is then cut at
                ' the next backslash, giving "jdoe". A backslash must follow the mailbox name.
                KBenutzer = Mid(KBenutzer, Len(KerioDomain) + 2)
                KBenutzer = Mid(KBenutzer, 1, InStr(KBenutzer, "\") - 1)
                ' A user is only processed when the rule file exists, and the ID "00000000" is
                ' always skipped.
                If Not Benutzer = "00000000" And System.IO.File.Exists(DvRoot & "\archive\user\" & Benutzer & "\in\archive.urt") Then
                    ReadDvUserRegeln(Benutzer, KBenutzer)
                End If
            End If
        Next dtRow
        If Debug Then
            dtVerteil.WriteXml(".\log\dv2kerio_urt.xml")
        End If
    End Sub

    ''' <summary>
    ''' Converts one user's binary rule file into dtVerteil rows and sieve rules appended to that
    ''' user's filter.siv. Records are 725 characters long, and only their first 275 characters are
    ''' parsed. Character 2 holds the rule kind, 3 to 137 the name, and tagged fields follow from
    ''' 139. The fields decide a sender address, a subject and a target folder. A rule is written
    ''' only when a folder and at least one of the other two remain.
    ''' </summary>
    Public Sub ReadDvUserRegeln(TBenutzer As String, KBenutzer As String)
        Dim Kodierung As Encoding = System.Text.Encoding.Default
        Dim Content, Datensatz As String
        Dim DvFile, KFile, SPart, Feld As String
        Dim i As Integer
        Dim Art, Bezeichnung, AbsenderAlias, Empfaenger, Absender, Betreff, KAbsender, AbsenderAdresse, DvZielordner As String
        Art = ""
        Bezeichnung = ""
        AbsenderAlias = ""
        Empfaenger = ""
        Absender = ""
        Betreff = ""
        KAbsender = ""
        AbsenderAdresse = ""
        DvZielordner = ""

        DvFile = DvRoot & "\archive\user\" & TBenutzer & "\in\archive.urt"
        KFile = KerioMail & "\mail\" & KerioDomain & "\" & KBenutzer & "\filter.siv"
        ' The existing filter file is backed up first because the rules below are appended to it.
        If File.Exists(KFile) Then
            BackupFile(KFile)
        End If
        ' A failure outside a single record, such as the copy or the read, ends this user's import
        ' without a message.
        Try
            If System.IO.File.Exists(DvFile) Then
                FileCopy(DvFile, ".\tmp\david.tmp")
                Content = Kodierung.GetString(System.IO.File.ReadAllBytes(".\tmp\david.tmp"))
                For i = 0 To CInt(Len(Content) / 725) - 1
                    Try
                        ' Sender, recipient, subject and alias values are cleared for each record.
                        KAbsender = ""
                        AbsenderAlias = ""
                        Empfaenger = ""
                        Absender = ""
                        AbsenderAdresse = ""
                        Betreff = ""
                        Datensatz = Mid(Mid(Content, i * 725 + 1, i * 725 + 725), 1, 275)
                        Do While Strings.Right(Datensatz, 1) = vbNullChar
                            Datensatz = Mid(Datensatz, 1, Len(Datensatz) - 1)
                        Loop

                        ' Art is the character code at position 2 written as a decimal string,
                        ' e.g. code 8 gives "8". That value stops recipient or sender text from
                        ' being used as a subject below.
                        Art = Trim(Str(Asc(Mid(Datensatz, 2, 1))))
                        Bezeichnung = Mid(Datensatz, 3, 135)
                        Bezeichnung = Mid(Bezeichnung, 1, InStr(Bezeichnung, Chr(0)) - 1)
                        Bezeichnung = System.Text.Encoding.GetEncoding(850).GetString(System.Text.Encoding.Default.GetBytes(Bezeichnung))
                        Datensatz = Mid(Datensatz, 139)
                        Do While Datensatz <> ""
                            If InStr(Mid(Datensatz, 2), Chr(0)) Then
                                Feld = Mid(Datensatz, 2, InStr(Mid(Datensatz, 2), Chr(0)) - 1)
                                Datensatz = Mid(Datensatz, InStr(Mid(Datensatz, 2), Chr(0)) + 1)
                            Else
                                Feld = Mid(Datensatz, 2)
                                Datensatz = ""
                            End If
                            ' Tag 4 is the sender field, 3 the recipient field, 2 a field that
                            ' holds either an address or a subject, and 1 the target folder,
                            ' lowercased as in the other readers.
                            Select Case Mid(Feld, 1, 1)
                                Case Chr(&H4)
                                    Absender = Mid(Feld, 2)
                                Case Chr(&H3)
                                    Empfaenger = Mid(Feld, 2)
                                Case Chr(&H2)
                                    KAbsender = Mid(Feld, 2)
                                Case Chr(&H1)
                                    DvZielordner = LCase(Mid(Feld, 2))
                            End Select
                        Loop
                        ' The tag-2 value is ranked first. The recipient then fills the address if
                        ' none is set yet, and otherwise may become the subject. Example: tag 2
                        ' "Rechnung" and tag 3 "a@x" give subject "Rechnung" and address "a@x",
                        ' which leads to the allof rule below.
                        If InStr(KAbsender, "@") Then
                            AbsenderAdresse = KAbsender
                        ElseIf KAbsender <> "" Then
                            Betreff = KAbsender
                        End If
                        If AbsenderAdresse = "" And InStr(Empfaenger, "@") Then
                            AbsenderAdresse = Empfaenger
                        ElseIf Betreff = "" And Empfaenger <> "" And Not Art = "8" Then
                            Betreff = Empfaenger
                        End If
                        ' When an address is already set and the sender field also holds one, the
                        ' sender address replaces it. The recipient text is then kept as
                        ' AbsenderAlias.
                        If Not AbsenderAdresse = "" And InStr(Absender, "@") Then
                            AbsenderAlias = Empfaenger
                            AbsenderAdresse = Absender
                        ElseIf Betreff = "" And Absender <> "" And Not Art = "8" Then
                            Betreff = Absender
                        End If
                        ' Rules that target this user's trash folder go to the junk folder name
                        ' instead of being translated.
                        If (LCase(DvZielordner)).EndsWith("archive\user\" & TBenutzer & "\system\trash") Then
                            DvZielordner = "Junk E-mail"
                        Else
                            ' Skipping Len(DvRoot)+9 characters removes the root and the
                            ' 9-character "\archive\", so the rest can be matched against the
                            ' DvArchive column of dtMigrate.
                            DvZielordner = TranslateDvFolder(Mid(DvZielordner, Len(DvRoot) + 10))
                            If Not DvZielordner = "" Then
                                ' The first segment must be this mailbox or "#public". Targets in
                                ' other users' mailboxes are dropped. A value without "/" fails here,
                                ' and the Catch below skips this record.
                                SPart = Mid(DvZielordner, 1, InStr(DvZielordner, "/") - 1)
                                DvZielordner = Mid(DvZielordner, InStr(DvZielordner, "/") + 1)
                                If LCase(SPart) = "#public" Then
                                    ' Public targets get the "Public Folders/" prefix in place of
                                    ' "#public".
                                    DvZielordner = "Public Folders/" & DvZielordner
                                ElseIf Not SPart = KBenutzer Then
                                    DvZielordner = ""
                                End If
                            End If
                        End If
                        ' The row holds unescaped values because the escaping happens after it is
                        ' added. By column order, AbsenderAlias lands in Empfaenger and
                        ' AbsenderAdresse in Absender.
                        If Not DvZielordner = "" AndAlso (Not Betreff = "" Or Not AbsenderAdresse = "") Then
                            dtVerteil.Rows.Add(Art, TBenutzer, Bezeichnung, Betreff, AbsenderAlias, AbsenderAdresse, DvZielordner)

                            ' Quotes and backslashes in the values are escaped for the sieve strings.
                            Betreff = Replace(Replace(Betreff, "\", "\\"), """", "\""")
                            AbsenderAdresse = Replace(Replace(AbsenderAdresse, "\", "\\"), """", "\""")
                            ' File number 1 is opened and closed for each rule. ReadKerioCfg uses
                            ' the same number, so the two must not run interleaved.
                            FileOpen(1, KFile, OpenMode.Append)
                            ' One of three forms is written: an address test for an address alone,
                            ' a Subject test for a subject alone, or allof when both are set. Each
                            ' rule ends with stop, so the first matching rule in the file decides
                            ' the folder.
                            If Not AbsenderAdresse = "" And Betreff = "" Then
                                PrintLine(1, "#!1 " & Bezeichnung)
                                PrintLine(1, "if address :all :contains ""From"" """ & AbsenderAdresse & """ {")
                                PrintLine(1, "  fileinto """ & DvZielordner & """;")
                                PrintLine(1, "  stop;")
                                PrintLine(1, "}")
                                PrintLine(1, "")
                            ElseIf AbsenderAdresse = "" And Not Betreff = "" Then
                                PrintLine(1, "#!1 " & Bezeichnung)
                                PrintLine(1, "If header :contains ""Subject"" """ & Betreff & """ {")
                                PrintLine(1, "  fileinto """ & DvZielordner & """;")
                                PrintLine(1, "  stop;")
                                PrintLine(1, "}")
                                PrintLine(1, "")
                            ElseIf Not AbsenderAdresse = "" And Not Betreff = "" Then
                                PrintLine(1, "#!1 " & Bezeichnung)
                                PrintLine(1, "if allof (address :all :contains ""From"" """ & AbsenderAdresse & _
                                          """, header :contains ""Subject"" """ & Betreff & """) {")
                                PrintLine(1, "  fileinto """ & DvZielordner & """;")
                                PrintLine(1, "  stop;")
                                PrintLine(1, "}")
                                PrintLine(1, "")
                            End If
                            FileClose(1)
                        End If
                    Catch ex As Exception
                        ' A broken record is skipped with a notice; the user's other rules are still read.
                        RichTextBox501.Text = RichTextBox501.Text & "Fehler beim Lesen der Verteilregel " & i + 1 & " von User " & TBenutzer & vbLf
                    End Try
                Next
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Maps a source archive path to a target folder path through dtMigrate. Exactly one row must
    ''' match in DvArchive, and its column 1 must not be empty. Zero or several matches return "",
    ''' which the caller treats as having no target.
    ''' </summary>
    Private Function TranslateDvFolder(Wert As String) As String
        Dim foundRow As DataRow()

        ' Single quotes are doubled so the value stays one string literal in the filter
        ' expression.
        foundRow = dtMigrate.Select("DvArchive = '" & Replace(Wert, "'", "''") & "'")
        If foundRow.GetUpperBound(0) = 0 AndAlso foundRow(0)(1) <> "" Then
            ' This strips the domain and switches to slashes, e.g. "dom\jdoe\Inbox\Projekte" gives
            ' "jdoe/Inbox/Projekte". "#public\Service", one public folder for all domains, has no
            ' domain and gives "#public/Service".
            Wert = foundRow(0)(1)
            If Not Wert.StartsWith("#public\") Then Wert = Mid(Wert, Len(KerioDomain) + 2)
            If InStr(Wert, "\") Then
                Wert = Replace(Wert, "\", "/")
            End If
            Return Wert
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Turns a bit mask into a semicolon-separated list of global address book category names,
    ''' where bit i stands for category i. Logon runs outside the Try, so its errors reach the
    ''' caller. Errors while reading the categories return "Fehler".
    ''' </summary>
    Private Function ReadDvCategories(ByVal dvCategory As Integer) As String
        Dim strCategory As String
        Dim i As Integer

        Dim objApplication As DvApi32.IApplication = CreateObject("DVOBJAPILib.DvISEAPI")
        Dim objAccount As DvApi32.Account
        Dim objAddressCategories As DvApi32.AddressCategories

        objAccount = objApplication.Logon(TextBox211.Text, dvUsername, dvPassword, "", "", dvAuthStr)

        Try
            objAddressCategories = objAccount.GlobalAddressBook.AddressCategories
            strCategory = ""
            ' Bits are tested from the highest category down and names are prepended, so the list
            ' ends in ascending order. Example with four categories and mask 5: i=3 fails, i=2
            ' takes C2 and leaves 1, i=1 fails, and i=0 takes C0, giving "C0;C2".
            For i = objAddressCategories.Count - 1 To 0 Step -1
                If dvCategory - 2 ^ i >= 0 Then
                    If Not strCategory = "" Then
                        strCategory = ";" & strCategory
                    End If
                    strCategory = objAddressCategories.Item(i).Name & strCategory
                    dvCategory = dvCategory - 2 ^ i
                End If
            Next
            Return strCategory
        Catch ex As Exception
            strCategory = "Fehler"
            Return strCategory
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds dtTemplates from the items of the template archive under DvRoot, with one row of
    ''' subject, plain text and trimmed HTML for each item. Items are walked by index in AllItems,
    ''' and each is fetched again by its ID to reach its fields.
    ''' </summary>
    Private Sub ReadDvTemplates()
        Dim Kodierung As Encoding = System.Text.Encoding.Default
        Dim objApplication As DvApi32.IApplication = CreateObject("DVOBJAPILib.DvISEAPI")

        Dim objAccount As DvApi32.Account
        Dim objArchive As DvApi32.Archive
        Dim objArchiveEntry As DvApi32.ArchiveEntry
        Dim objMessageItem As DvApi32.IMessageItem2
        Dim objMessageItems As DvApi32.MessageItems
        Dim fldEntry As DvApi32.Fields

        objAccount = objApplication.Logon(TextBox211.Text, dvUsername, dvPassword, "", "", dvAuthStr)

        dtTemplates.Reset()
        dtTemplates.Columns.Add("Bezeichnung", System.Type.GetType("System.String"))
        dtTemplates.Columns.Add("Text", System.Type.GetType("System.String"))
        dtTemplates.Columns.Add("HTML", System.Type.GetType("System.String"))

        Dim Subject, Content, HTML As String

        objArchive = objAccount. _
                     ArchiveFromID(DvRoot & "\archive\resource\template")
        objMessageItems = objArchive.AllItems

        If objArchive.AllItems.Count > 0 Then
            Dim x As Integer
            For x = 0 To objArchive.AllItems.Count - 1

                'Verweis auf das Element
                objArchiveEntry = objArchive. _
                                  GetArchiveEntryByID(objMessageItems.Item(x)._ID)


                'Verweis auf das MessageItem
                objMessageItem = objArchiveEntry
                'Es kann nun auf Eigenschaften des MessageItems zugegriffen werden
                fldEntry = objMessageItem.Fields
                Subject = fldEntry.Item("Subject").Value
                Content = fldEntry.Item("Content").Value
                HTML = fldEntry.Item("HTML").Value
                ' Only the part between <HTML> and </HTML> is kept. If a <BODY tag exists, only
                ' the text after its closing ">" up to </BODY> is kept. A missing closing tag keeps
                ' the rest, and an empty HTML field stays empty.
                HTML = Mid(HTML, InStr(UCase(HTML), "<HTML>") + 6)
                HTML = Mid(HTML, 1, InStr(UCase(HTML) & "</HTML>", "</HTML>") - 1)
                If InStr(UCase(HTML), "<BODY") Then
                    HTML = Mid(HTML, InStr(UCase(HTML), "<BODY") + 5)
                    HTML = Mid(HTML, InStr(HTML, ">") + 1)
                    HTML = Mid(HTML, 1, InStr(UCase(HTML) & "</BODY>", "</BODY>") - 1)
                End If
                dtTemplates.Rows.Add(Subject, Content, HTML)
            Next x

        End If

        If Debug Then
            dtTemplates.WriteXml(".\log\dv2kerio_tpl.xml")
        End If
    End Sub

    ''' <summary>
    ''' Returns one variable's text from a section of mailserver.cfg, or "" when the file, section
    ''' or key is missing. The file in KerioPrg is tried first. Otherwise the copy in the program's
    ''' cfg folder is used, and CfgInStore is set.
    ''' </summary>
    Private Function ReadKerioCfg(Section As String, Key As String) As String

        Dim Datei, Abschnitt, Content, VarKey As String
        Datei = ""
        Abschnitt = ""
        Content = ""
        VarKey = "<variable name=""" & Key & """>"

        If Not KerioPrg = "" And File.Exists(KerioPrg & "\mailserver.cfg") Then
            Datei = KerioPrg & "\mailserver.cfg"
        ElseIf File.Exists(Application.StartupPath & "\cfg\mailserver.cfg") Then
            Datei = Application.StartupPath & "\cfg\mailserver.cfg"
            CfgInStore = True
        Else
            Datei = ""
        End If

        ' File.Exists returns False for "", so when neither file exists the result stays empty.
        If File.Exists(Datei) Then
            Try
                FileOpen(1, Datei, OpenMode.Input)
                Do While Not EOF(1)
                    Content = Trim(LineInput(1))
                    ' A section starts at a table or list element with the given name. Abschnitt
                    ' is never cleared, so after that start the first later line that holds the
                    ' key is taken.
                    If Content = "<table name=""" & Section & """>" Or Content = "<list name=""" & Section & """>" Then
                        Abschnitt = Section
                    ElseIf Abschnitt = Section AndAlso InStr(Content, VarKey) Then
                        ' Example for Key "Port": the line <variable name="Port">25</variable>
                        ' gives "25".
                        Content = Mid(Content, InStr(Content, VarKey) + Len(VarKey))
                        Content = Mid(Content, 1, InStr(Content, "</variable>") - 1)
                        Exit Do
                    End If
                    ' Without the key the answer is "", not the last line read.
                    Content = ""
                Loop
                FileClose(1)
            Catch ex As Exception
                ' The file is closed on errors too, so number 1 is free for the next caller.
                FileClose(1)
            End Try
        End If
        ReadKerioCfg = Content
    End Function

    ''' <summary>
    ''' Loads the mail store path and the check boxes, then picks the config switches. KerioPrg is
    ''' cleared first, so ReadKerioCfg can only use the copy in the program's cfg folder. If loading
    ''' fails, fixed defaults are set and the switches are turned off. SaveKonfig runs on both
    ''' paths.
    ''' </summary>
    Private Sub TempKerioCfg()
        KerioPrg = ""

        Try
            KerioMail = LoadCfg("Connect", "Mailstore")
            ' The loaded value is the If condition itself, so it must convert to Boolean.
            ' Otherwise the conversion throws and the defaults in the Catch apply.
            If LoadCfg("Connect", "EmptyMailstore") Then
                CheckBox232.Checked = True
            Else
                CheckBox232.Checked = False
            End If

            If File.Exists(Application.StartupPath & "\cfg\mailserver.cfg") Then
                ReadCfgSwitches()
            Else
                SwitchKerioKonfig(False)
            End If
        Catch ex As Exception
            KerioMail = "C:\Kerio\MailServer\store"
            ' The domain falls back to the combo box text, which may be empty.
            If Not ComboBox221.Text = "" Then
                KerioDomain = ComboBox221.Text
            Else
                KerioDomain = ""
            End If
            GlobalPublic = True
            CheckBox231.Checked = False
            CheckBox232.Checked = True
            SwitchKerioKonfig(False)
        End Try
        SaveKonfig()
    End Sub

End Class
