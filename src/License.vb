''' <summary>
''' Activates and checks the program's licence from this form, reading inputs from its own text
''' boxes and from fields of the dv2kerio form. Requesting activation checks the contact data, opens
''' a second tab and loads a web page; once the page has loaded its fields are filled from those
''' inputs, and a button submits it. Checking decodes the activation code from Base64 and splits it
''' at "|" into number, date and check value. It recomputes the check value from the inputs and
''' compares the two, then applies the expiry date and the user limit of the licence type.
''' CheckLicense shows the result in the labels and, for a test licence, marks dv2kerio as a test
''' version.
''' </summary>
Public Class License

    ' Form Load
    Private Sub license_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Fenster zentrieren
        Me.Location = New Point(dv2kerio.Location.X + 30, dv2kerio.Location.Y + 30)
        ' Label
        TabControl1.TabPages.Remove(TabPage2)
        ' The request tab is removed so it appears only after RegLicense adds it back; the labels
        ' start in the unlicensed state, and the submit and close buttons of that tab stay
        ' disabled until the page loads.
        Label131.Text = "Lizenz: Keine"
        Label132.Text = "Nicht aktiviert"
        Label133.Text = ""
        Button201.Enabled = False
        Button202.Enabled = False
        ' Lizenz prüfen
        If CheckLicense() = True Then
            ' A valid licence on load disables request and check, leaving only close enabled.
            ToolStripStatusLabel1.Text = "Bereit"
            Button101.Enabled = False
            Button102.Enabled = False
            Button103.Enabled = True
        Else
            ToolStripStatusLabel1.Text = "Lizenz ungültig"
        End If
    End Sub

    ' Anfordern
    Private Sub Button101_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button101.Click
        ' A licence number is required before anything is saved; if an activation code already
        ' exists the user must confirm, because RegLicense clears the code field.
        If TextBox111.Text <> "" Then
            ' Daten spreichern
            dv2kerio.SaveKonfig()
            If TextBox113.Text = "" Then
                RegLicense()
            Else
                If MsgBox("Soll einer neuer Aktivierungscode angefordert werden?", MsgBoxStyle.YesNo, "Info") = MsgBoxResult.Yes Then
                    RegLicense()
                End If
            End If
        End If
    End Sub

    ' Prüfen
    Private Sub Button102_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button102.Click
        ' Checking runs only when a code has been entered; the configuration is saved first, and
        ' on success the main form's Button103 is also enabled when dv2kerio.ReadManual is true.
        If TextBox113.Text <> "" Then
            ' Daten spreichern
            dv2kerio.SaveKonfig()
            ' Lizenz prüfen
            If CheckLicense() = True Then
                ToolStripStatusLabel1.Text = "Bereit"
                Button101.Enabled = False
                Button102.Enabled = False
                Button103.Enabled = True
                If dv2kerio.ReadManual = True Then dv2kerio.Button103.Enabled = True
            Else
                ToolStripStatusLabel1.Text = "Lizenz ungültig"
            End If
        End If
    End Sub

    ' Schliessen
    Private Sub Button103_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button103.Click
        ' Lizenz prüfen
        If CheckLicense() = True Then
            Button101.Enabled = False
            Button102.Enabled = False
            ' Focus on button?
            If dv2kerio.ReadManual = True Then
                dv2kerio.Button103.Enabled = True
                dv2kerio.Button103.Select()
            Else
                dv2kerio.Button101.Select()
            End If
        End If
        ' The form is hidden, not closed, so its text boxes keep their values for later
        ' CheckLicense calls.
        Me.Hide()
    End Sub

    ' WebBrowser DocumentCompleted
    Private Sub WebBrowser1_DocumentCompleted(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles WebBrowser1.DocumentCompleted
        ' Runs after the activation page has loaded; the page must contain elements with each of
        ' these ids.
        WebBrowser1.Document.GetElementById("Name").InnerText = TextBox122.Text
        WebBrowser1.Document.GetElementById("Firma").InnerText = TextBox121.Text
        WebBrowser1.Document.GetElementById("eMail").InnerText = TextBox123.Text
        WebBrowser1.Document.GetElementById("Produkt").InnerText = "dv2kerio " & dv2kerio.Version
        ' The licence number is sent joined to the SiteReg with "/", and the key as the three
        ' dv2kerio key fields joined the same way.
        WebBrowser1.Document.GetElementById("LizenzNr").InnerText = TextBox111.Text & "/" & TextBox112.Text
        WebBrowser1.Document.GetElementById("Server").InnerText = dv2kerio.TextBox211.Text
        WebBrowser1.Document.GetElementById("Key").InnerText = dv2kerio.TextBox213.Text & "/" & dv2kerio.TextBox214.Text & "/" & dv2kerio.TextBox215.Text
        ' The input panel is locked once the page is filled, and submitting becomes possible only
        ' from this point.
        Panel1.Enabled = False
        Button201.Enabled = True
        Button201.Select()
    End Sub

    ' SubForm Schliessen
    Private Sub Button202_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button202.Click
        ' Closing the request tab re-enables submit and moves focus to the check button, so the
        ' received code can be entered and checked.
        Button201.Enabled = True
        TabControl1.SelectedTab = TabPage1
        TabControl1.TabPages.Remove(TabPage2)
        Button102.Select()
    End Sub

    ' Absenden
    Private Sub Button201_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button201.Click
        ' Submits the first form on the loaded page; the button then stays disabled until
        ' DocumentCompleted fires again or the tab is closed.
        WebBrowser1.Document.Forms(0).InvokeMember("submit")
        Button201.Enabled = False
    End Sub

    ' Register
    Private Sub RegLicense()
        ToolStripStatusLabel1.Text = "Aktivierung angefordern"

        ' Requires exactly five characters in dv2kerio.TextBox215, the field that LCheck later
        ' passes to GetWert as Key8.
        If Len(dv2kerio.TextBox215.Text) = 5 Then
            ' Daten OK?
            If RegisterComplete() = True Then
                ' The old code is cleared and the request tab is added only if it is missing
                ' (TabCount < 2).
                Button202.Enabled = True
                ' Code fehlt?
                TextBox113.Text = ""
                ' SubForm aufrufen
                If TabControl1.TabCount < 2 Then
                    TabControl1.TabPages.Add(TabPage2)
                End If
                TabControl1.SelectedTab = TabPage2
                Button201.Select()
                ' Site aktivieren
                Try
                    ' Navigate only starts loading the page; its fields are filled later in
                    ' DocumentCompleted.
                    WebBrowser1.Navigate("http://www.vendor.example/activate.html")
                Catch ex As Exception
                    MsgBox("Webseite für Aktivierung nicht erreichbar!", MsgBoxStyle.OkOnly, "Info")
                End Try
            Else
                ToolStripStatusLabel1.Text = "Es sind fehlende oder unrichtige Angaben festgestellt worden."
            End If
        Else
            ToolStripStatusLabel1.Text = "Die SiteReg Ihrer David Lizenz fehlt, Sie haben die David Lizenz nicht aktiviert."
        End If
    End Sub

    ' Register prüfen
    Public Function RegisterComplete() As Boolean
        ' Lizenznummer/PIN
        If Len(TextBox111.Text) <> 6 Then
            Return False
        End If
        ' SiteReg
        If Len(TextBox112.Text) <> 4 Then
            Return False
        End If
        ' Ansprechpartner
        If Len(TextBox122.Text) < 3 Then
            Return False
        End If
        ' Firma
        If Len(TextBox121.Text) < 3 Then
            Return False
        End If
        ' eMail
        If InStr(TextBox123.Text, "@") <> 0 Then
            If InStr(Mid(TextBox123.Text, InStr(TextBox123.Text, "@") + 1), ".") <> 0 Then
                If Len(TextBox123.Text) > 6 Then Return True Else Return False
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    Public Function CheckLicense() As Boolean
        ' Passes the licence number, company, contact and e-mail as Key1–Key4, the server and the
        ' three dv2kerio key fields as Key5–Key8, and the activation code.
        If LCheck(TextBox111.Text, TextBox121.Text, TextBox122.Text, TextBox123.Text, dv2kerio.TextBox211.Text, dv2kerio.TextBox213.Text, _
                  dv2kerio.TextBox214.Text, dv2kerio.TextBox215.Text, TextBox113.Text) Then
            ' The licence type is the last character of the licence number, compared
            ' case-insensitively; a letter other than L, S, M or T leaves the type label
            ' unchanged, and T also sets dv2kerio's title and Tester flag.
            Select Case UCase(Microsoft.VisualBasic.Right(TextBox111.Text, 1))
                Case "L"
                    Label131.Text = "Lizenz: Light <=10 User"
                Case "S"
                    Label131.Text = "Lizenz: Standard <=50 User"
                Case "M"
                    Label131.Text = "Lizenz: Max >50 User"
                Case "T"
                    Label131.Text = "Lizenz: Test"
                    dv2kerio.Text = dv2kerio.ProductName & " (Testversion)"
                    dv2kerio.Tester = True
            End Select
            Label132.Text = "Erfolgreich aktiviert"
            ' LValid decodes the code a second time to read the expiry date shown here.
            Label133.Text = "Gültig bis: " & LValid(TextBox113.Text)
            Return True
        Else
            Label131.Text = "Lizenz: Keine"
            Label132.Text = "Nicht aktiviert"
            Label133.Text = ""
            Return False
        End If
    End Function

    ' Lizensierung prüfen
    Public Function LCheck(ByVal Key1 As String, ByVal Key2 As String, ByVal Key3 As String, ByVal Key4 As String, ByVal Key5 As String, ByVal Key6 As String, ByVal Key7 As String, ByVal Key8 As String, ByVal Code As String) As Boolean
        ' Lizenz gültig
        Dim Pruef As String
        Dim nummer As String
        Dim Schild As String
        Dim Zahl As Double
        Dim Zahl2 As Double
        Dim DatumAkt, Datum2 As Date
        ' Aktuelles Datum
        DatumAkt = Today
        ' Gesamtuser
        Dim GesUser As Integer
        ' The user count to check is GesamtUser, plus GesamtUserDel when dv2kerio.CheckBox242 is
        ' checked.
        GesUser = dv2kerio.GesamtUser
        ' Abweichung
        If dv2kerio.CheckBox242.Checked = True Then GesUser = GesUser + dv2kerio.GesamtUserDel     'Summe
        ' Aktuelles Online Datum
        Try
            ' The current date is the later of the local date and a date string downloaded from
            ' the server; any download or conversion error is ignored and the local date is kept.
            Dim curl As New System.Net.WebClient()
            Datum2 = curl.DownloadString("http://www.vendor.example/checkdate.php")
            If Datum2 > DatumAkt Then DatumAkt = Datum2
        Catch e As Exception
        End Try

        Try
            ' The decoded code must have the form number|yymmdd|value; the middle part is
            ' reordered into a dd.mm.20yy string for Datum2, and any error while decoding or
            ' converting ends in the catch, which returns False.
            Pruef = ReadCode(Code)
            If InStr(Pruef, "|") <> 0 Then
                nummer = Microsoft.VisualBasic.Mid(Pruef, 1, InStr(Pruef, "|") - 1)
                Pruef = Microsoft.VisualBasic.Mid(Pruef, InStr(Pruef, "|") + 1)
                If InStr(Pruef, "|") <> 0 Then
                    Schild = Microsoft.VisualBasic.Mid(Pruef, 1, InStr(Pruef, "|") - 1)
                    Zahl = Microsoft.VisualBasic.Mid(Pruef, InStr(Pruef, "|") + 1)
                    Datum2 = Microsoft.VisualBasic.Mid(Schild, 5, 2) & "." & Mid(Schild, 3, 2) & ".20" & Microsoft.VisualBasic.Mid(Schild, 1, 2)
                    Dim Wert3 As String = "35"
                    ' The number in the code must match the entered licence number, ignoring case,
                    ' and a server value must be present; otherwise control falls through to
                    ' Return False.
                    If UCase(nummer) = UCase(Key1) Then
                        Dim Wert4 As String = "94"
                        If Key5 <> "" Then
                            Dim Wert9 As String = "27"
                            ' Ziffern löschen
                            Key6 = Microsoft.VisualBasic.Mid(Key6, 1, 5) & Microsoft.VisualBasic.Mid(Key6, 7, 5)
                            Key7 = Microsoft.VisualBasic.Mid(Key7, 1, 2) & Microsoft.VisualBasic.Mid(Key7, 4, 5)
                            ' Lizenz berechnen
                            Zahl2 = Microsoft.VisualBasic.Trim(Str(Microsoft.VisualBasic.Int(Math.Sqrt(CInt(Microsoft.VisualBasic.Mid(Key1, 1, 5)) * 512 + GetWert(UCase(Mid(Key1, 6, 1))) * 8192 + GetWert(LCase(Key5)) * 1024 + CInt(Microsoft.VisualBasic.Mid(Key6, 1, 5)) + CInt(Microsoft.VisualBasic.Mid(Key6, 6, 5)) * 128 + GetWert(LCase(Key7)) * 256 + GetWert(LCase(Key8)) * 2048 + CInt(Microsoft.VisualBasic.Trim(Str(CInt(Microsoft.VisualBasic.Mid(Schild, 1, 2)) * 4)) & Microsoft.VisualBasic.Trim(Str(CInt(Mid(Schild, 3, 2)) * 7)) & Microsoft.VisualBasic.Trim(Str(CInt(Mid(Schild, 5, 2)) * 3))) * 16) * CInt("1" & Wert9 & Wert3 & Wert4))))
                            If Zahl = Zahl2 Then
                                ' The code counts as expired only when the current date is
                                ' strictly after its date, so it is still valid on that day.
                                If DatumAkt > Datum2 Then
                                    MsgBox("Lizenz abgelaufen!", MsgBoxStyle.OkOnly, "Info")
                                    Return False
                                End If
                                ' Light licences allow at most 10 users and Standard at most 50; M
                                ' and T have no user limit here.
                                If (UCase(Mid(Key1, 6, 1)) = "L" And GesUser > 10) Or (UCase(Mid(Key1, 6, 1)) = "S" And GesUser > 50) Then
                                    MsgBox("Nicht ausreichend User lizensiert!", MsgBoxStyle.OkOnly, "Info")
                                    Return False
                                End If
                                Return True
                            End If
                        End If
                    End If
                    Return False
                End If
            End If
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    ' Gültigkeitsdatum auslesen
    Public Function LValid(ByVal Code As String) As String
        Dim nummer As String
        nummer = ReadCode(Code)
        ' Takes the text between the first and second "|" and reorders yymmdd into dd.mm.20yy; it
        ' is only called after LCheck has accepted the code, so both separators are present.
        nummer = Microsoft.VisualBasic.Mid(nummer, InStr(nummer, "|") + 1)
        nummer = Microsoft.VisualBasic.Mid(nummer, 1, InStr(nummer, "|") - 1)
        ' Output
        Return Mid(nummer, 5, 2) & "." & Mid(nummer, 3, 2) & ".20" & Microsoft.VisualBasic.Mid(nummer, 1, 2)
    End Function

    ' Sub GetWert
    Private Function GetWert(ByVal Wert As String) As Integer
        Dim Zahl As Integer
        ' A longer string maps to the sum of each character code plus its 1-based position, so
        ' "ab" gives (97+1)+(98+2)=198. A single character maps only for S, M, L, K, C and T, as
        ' its code plus a fixed offset ("S" gives 83+5=88); anything else, lowercase included,
        ' gives 0, and Asc throws on an empty string.
        If Len(Wert) > 1 Then
            For i = 1 To Len(Wert)
                Zahl = Zahl + Asc(Mid(Wert, i, 1)) + i
            Next
            Return Zahl
        Else
            If Asc(Wert) = Asc("S") Then
                Return Asc(Wert) + 5
            End If
            If Asc(Wert) = Asc("M") Then
                Return Asc(Wert) + 25
            End If
            If Asc(Wert) = Asc("L") Then
                Return Asc(Wert) + 50
            End If
            If Asc(Wert) = Asc("K") Then
                Return Asc(Wert) + 10
            End If
            If Asc(Wert) = Asc("C") Then
                Return Asc(Wert) + 15
            End If
            If Asc(Wert) = Asc("T") Then
                Return Asc(Wert) + 30
            End If
            Return 0
        End If
    End Function

    ' Base64
    Public Function ReadCode(ByVal str As String) As String
        ' The bytes are decoded with Encoding.Default; input that is not valid Base64 throws a
        ' FormatException, which LCheck's catch turns into False.
        Dim utf8 As System.Text.Encoding = System.Text.Encoding.Default
        Return utf8.GetString(System.Convert.FromBase64String(str))
    End Function

End Class
