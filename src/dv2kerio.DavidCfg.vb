Imports System.Text
Imports System.IO

Partial Public Class dv2kerio
    Inherits System.Windows.Forms.Form

    Private Sub ReadDvCfg()

        ' The COM object is created by ProgID and logged on with TextBox211's text and the stored
        ' credentials; objAccount resolves archives by path later, both for user folders without a
        ' david.usr entry and for the dvgrab archive.
        Dim objDvApp As DvApi32.IApplication = CreateObject("DVOBJAPILib.DvISEAPI")
        Dim objAccount As DvApi32.Account = objDvApp.Logon(TextBox211.Text, dvUsername, dvPassword, "", "", dvAuthStr)
        Dim objDvArch As DvApi32.Archive
        Dim objDvArchItm As DvApi32.MessageItems
        Dim objMsgItm As DvApi32.IMessageItem2

        Dim Feld As String
        Dim Datensatz As String
        ' Every record offset below counts characters of the decoded string, so offsets equal byte
        ' positions only while this encoding turns each byte into one character.
        Dim ArchiveEncoding As Encoding = Encoding.Default
        Dim sBuf As String
        Dim sTmp As String
        Dim toaddress As String
        Dim fromdomain As String
        Dim DomainList As String
        Dim Content As String
        Dim Geloescht As String
        Dim PortNr As Integer
        Dim UserAdr As String
        Dim NewAdr As String
        Dim UserID As String
        Dim UserName As String
        Dim Loginname As String
        Dim UserMailadr As String
        Dim BName As String
        Dim BKuerzel As String
        Dim BTitel As String
        Dim BFax As String
        Dim BTel As String
        Dim BSMS As String
        Dim BZusatz1 As String
        Dim BZusatz2 As String
        Dim BZusatz3 As String
        Dim BZusatz4 As String
        Dim sGrabName As String

        Dim Server As String
        Dim Port As String
        Dim POP3Auth As String
        Dim SMTPto As String
        Dim Inactive As String

        Dim SMTPSrv As String
        Dim SMTPPrt As String
        Dim SMTPusr As String

        Dim Status As String
        Dim UserFound As Boolean = False

        sGrabName = ""
        UserID = ""
        DomainList = ""
        Server = ""
        Port = ""
        POP3Auth = ""
        SMTPto = ""
        Inactive = ""
        toaddress = ""
        UserName = ""
        Loginname = ""
        UserMailadr = ""

        ' GesamtUser counts "U" users from david.usr; GesamtUserDel counts "D" users from both
        ' david.usr and the folder scan. "S" is not counted.
        GesamtUser = 0
        GesamtUserDel = 0
        ' Reset drops the tables that a Debug run added to this set at the end of a previous call,
        ' so they can be added again. Each table below is also Reset, which removes rows and
        ' columns, before its columns are added anew.
        dsDvCfg.Reset()

        dtUser.Reset()
        dtUser.Columns.Add("UserID", GetType(System.String))
        dtUser.Columns.Add("UserName", GetType(System.String))
        dtUser.Columns.Add("LoginName", GetType(System.String))
        dtUser.Columns.Add("MailAdr", GetType(System.String))
        dtUser.Columns.Add("BName", GetType(System.String))
        dtUser.Columns.Add("BKuerzel", GetType(System.String))
        dtUser.Columns.Add("BTitel", GetType(System.String))
        dtUser.Columns.Add("BFax", GetType(System.String))
        dtUser.Columns.Add("BTel", GetType(System.String))
        dtUser.Columns.Add("BSMS", GetType(System.String))
        dtUser.Columns.Add("BZusatz1", GetType(System.String))
        dtUser.Columns.Add("BZusatz2", GetType(System.String))
        dtUser.Columns.Add("BZusatz3", GetType(System.String))
        dtUser.Columns.Add("BZusatz4", GetType(System.String))
        dtUser.Columns.Add("Status", GetType(System.String))

        dtDomain.Reset()
        dtDomain.Columns.Add("Domains", GetType(System.String))

        dtGrab.Reset()
        dtGrab.Columns.Add("Server", GetType(System.String))
        dtGrab.Columns.Add("Port", GetType(System.String))
        dtGrab.Columns.Add("POP3Auth", GetType(System.String))
        dtGrab.Columns.Add("SMTPto", GetType(System.String))
        dtGrab.Columns.Add("Username", GetType(System.String))
        dtGrab.Columns.Add("UserID", GetType(System.String))
        dtGrab.Columns.Add("Inactive", GetType(System.String))

        dtAlias.Reset()
        dtAlias.Columns.Add("Bezeichnung", GetType(System.String))
        dtAlias.Columns.Add("Verteilkennung", GetType(System.String))
        dtAlias.Columns.Add("Zielordner", GetType(System.String))

        dtSMTPRelay.Reset()
        dtSMTPRelay.Columns.Add("Server", GetType(System.String))
        dtSMTPRelay.Columns.Add("Port", GetType(System.String))
        dtSMTPRelay.Columns.Add("Username", GetType(System.String))

        dtSMTPSender.Reset()
        dtSMTPSender.Columns.Add("IPAddress", GetType(System.String))

        ' lesen david.usr
        Try
            ' An exception stops parsing the rest of that file, and its Catch block says so in
            ' the log. Rows added before it are kept.
            If System.IO.File.Exists(DvRoot & "\code\david.usr") Then
                ' Each source is copied to .\tmp\david.tmp and read from the copy; every section
                ' reuses that path, and it is deleted near the end.
                FileCopy(DvRoot & "\code\david.usr", ".\tmp\david.tmp")

                Content = ArchiveEncoding.GetString(File.ReadAllBytes(".\tmp\david.tmp"))

                ' Records are 2048 characters long and only the first 800 are parsed. A
                ' 4096-character file gives Len/2048 = 2, so m runs 0 and 1, starting at
                ' characters 1 and 2049.
                For m = 0 To CInt(Len(Content) / 2048) - 1
                    Datensatz = Mid(Mid(Content, m * 2048 + 1, m * 2048 + 2048), 1, 800)

                    ' A NUL first character marks an active user ("U"); anything else gives "D".
                    If Mid(Datensatz, 1, 1) = Chr(0) Then
                        Status = "U"
                    Else
                        Status = "D"
                    End If

                    ' The ID is characters 7 to 10 read in reverse, each as two hex digits.
                    ' Character codes 0x0A, 0x00, 0x00, 0x00 at positions 7..10 give "0000000A".
                    UserID = Microsoft.VisualBasic.Right("00" & Hex(Microsoft.VisualBasic.Asc(Mid(Datensatz, 10, 1))), 2) + Microsoft.VisualBasic.Right("00" & Hex(Microsoft.VisualBasic.Asc(Mid(Datensatz, 9, 1))), 2) + Microsoft.VisualBasic.Right("00" & Hex(Microsoft.VisualBasic.Asc(Mid(Datensatz, 8, 1))), 2) + Microsoft.VisualBasic.Right("00" & Hex(Microsoft.VisualBasic.Asc(Mid(Datensatz, 7, 1))), 2)

                    ' The field list starts at character 131. Trailing NULs are stripped so
                    ' that an empty Datensatz means every field has been read.
                    Datensatz = Mid(Datensatz, 131)

                    While Microsoft.VisualBasic.Right(Datensatz, 1) = Chr(0)
                        Datensatz = Mid(Datensatz, 1, Len(Datensatz) - 1)
                    End While

                    ' A record whose field list contains "(User Template)" never enters this loop,
                    ' so it adds no row.
                    While InStr(Datensatz, "(User Template)") = 0
                        If Datensatz = "" Then
                            ' A row is added only when the user's archive folder exists; otherwise
                            ' the collected values are still cleared below.
                            If System.IO.Directory.Exists(DvRoot & "\archive\user\" & UserID) Then
                                ' Display name falls back to the login name, then to the ID, so
                                ' the UserName column is never empty for these rows.
                                If UserName = "" And Loginname <> "" Then
                                    UserName = Loginname
                                ElseIf UserName = "" And Loginname = "" Then
                                    UserName = UserID
                                End If
                                dtUser.Rows.Add(UserID, UserName, Loginname, UserMailadr, BName, BKuerzel, BTitel, BFax, BTel, BSMS, BZusatz1, BZusatz2, BZusatz3, BZusatz4, Status)
                                If Status = "U" Then
                                    GesamtUser = GesamtUser + 1
                                ElseIf Status = "D" Then
                                    GesamtUserDel = GesamtUserDel + 1
                                End If
                            End If
                            ' Clearing here ensures that the next record does not inherit any
                            ' field its own list lacks.
                            UserID = ""
                            UserName = ""
                            Loginname = ""
                            UserMailadr = ""
                            Status = ""
                            BName = Nothing
                            BKuerzel = Nothing
                            BTitel = Nothing
                            BFax = Nothing
                            BTel = Nothing
                            BSMS = Nothing
                            BZusatz1 = Nothing
                            BZusatz2 = Nothing
                            BZusatz3 = Nothing
                            BZusatz4 = Nothing
                            Exit While
                        Else
                            ' A field runs from the second character up to the next NUL. Datensatz
                            ' then restarts at that NUL, which the Mid(Datensatz, 2) on the next
                            ' pass skips.
                            If InStr(Mid(Datensatz, 2), Chr(0)) <> 0 Then
                                ' For Datensatz = NUL, Chr(1), "abc", NUL, Chr(21), "Bob": the NUL
                                ' in Mid(Datensatz, 2) is at 5, so Feld = Chr(1) & "abc" and
                                ' Datensatz restarts at character 6, the NUL before Chr(21).
                                Feld = Mid(Datensatz, 2, InStr(Mid(Datensatz, 2), Chr(0)) - 1)
                                Datensatz = Mid(Datensatz, InStr(Mid(Datensatz, 2), Chr(0)) + 1)
                            Else
                                Feld = Mid(Datensatz, 2)
                                Datensatz = ""
                            End If

                            ' The first character of Feld is the field tag and the rest is its
                            ' value; tags not listed are ignored.
                            Select Case Mid(Feld, 1, 1)
                                Case Chr(1)
                                    ' The value is turned back into bytes and decoded again as
                                    ' code page 850.
                                    Loginname = Encoding.GetEncoding(850).GetString(System.Text.Encoding.Default.GetBytes(Mid(Feld, 2)))
                                Case Chr(13)   'email adressen
                                    UserAdr = Mid(Feld, 2)
                                    While InStr(UserAdr, ",") <> 0
                                        NewAdr = Mid(UserAdr, 1, InStr(UserAdr, ",") - 1)
                                        If InStr(NewAdr, "@") <> 0 Then
                                            If UserMailadr = "" Then
                                                UserMailadr = NewAdr
                                            Else
                                                UserMailadr = UserMailadr + ";" + NewAdr
                                            End If
                                            UserAdr = Mid(UserAdr, InStr(UserAdr, ",") + 1)

                                            fromdomain = Mid(NewAdr, InStr(NewAdr, "@") + 1)
                                            ' DomainList stores each domain wrapped in "!" so that
                                            ' one InStr checks for an exact match. With "!x.de!"
                                            ' stored, "y.de" is new and is added to dtDomain, the
                                            ' combo box and the list, while "x.de" is skipped.
                                            If Not (InStr(DomainList, "!" & fromdomain & "!") > 0 Or fromdomain = vbNullString) Then
                                                dtDomain.Rows.Add(fromdomain)
                                                Me.ComboBox221.Items.Add(fromdomain)
                                                DomainList = DomainList & "!" & fromdomain & "!"
                                            End If
                                        Else
                                            UserAdr = Mid(UserAdr, InStr(UserAdr, ",") + 1)
                                        End If
                                    End While

                                    ' The text after the last comma, or the whole value when there
                                    ' is no comma, is handled here.
                                    If InStr(UserAdr, "@") <> 0 Then
                                        If UserMailadr = "" Then
                                            UserMailadr = UserAdr
                                        Else
                                            UserMailadr = UserMailadr + ";" + UserAdr
                                        End If
                                        fromdomain = Mid(UserAdr, InStr(UserAdr, "@") + 1)
                                        If Not (InStr(DomainList, "!" & fromdomain & "!") > 0 Or fromdomain = vbNullString) Then
                                            dtDomain.Rows.Add(fromdomain)
                                            Me.ComboBox221.Items.Add(fromdomain)
                                            DomainList = DomainList & "!" & fromdomain & "!"
                                        End If
                                    End If
                                Case Chr(21)
                                    'username
                                    UserName = Encoding.GetEncoding(850).GetString(System.Text.Encoding.Default.GetBytes(Mid(Feld, 2)))
                                    ' Only the part before the first tab is kept as the user name.
                                    If InStr(UserName, vbTab) > 0 Then
                                        UserName = Mid(UserName, 1, InStr(UserName, vbTab) - 1)
                                    End If
                                Case Chr(9)
                                    'BName
                                    BName = Mid(Feld, 2)
                                Case Chr(3)
                                    'BKuerzel
                                    BKuerzel = Mid(Feld, 2)
                                Case Chr(10)
                                    'BTitel
                                    BTitel = Mid(Feld, 2)
                                Case Chr(11)
                                    'BFax
                                    BFax = Mid(Feld, 2)
                                Case Chr(12)
                                    'BTel
                                    BTel = Mid(Feld, 2)
                                Case Chr(14)
                                    'zusatztext 1
                                    BZusatz1 = Mid(Feld, 2)
                                Case Chr(15)
                                    'zusatztext 2
                                    BZusatz2 = Mid(Feld, 2)
                                Case Chr(16)
                                    'zusatztext 3
                                    BZusatz3 = Mid(Feld, 2)
                                Case Chr(17)
                                    'zusatztext 4
                                    BZusatz4 = Mid(Feld, 2)
                                Case Chr(18)
                                    'bsms
                                    BSMS = Mid(Feld, 2)
                            End Select
                        End If
                    End While
                Next m
            End If
        Catch ex As Exception
            RichTextBox501.Text = RichTextBox501.Text & "Fehler beim Lesen von DAVID.USR" & vbLf
        End Try


        ' Resetting dtFolder after the folder loop removes this column again, so the next call can
        ' add it without a duplicate name.
        dtFolder.Columns.Add("Folder", GetType(System.String))

        Scanwahl = "dir"
        ScanDir(DvRoot & "\archive\user")

        ' Each folder row without a dtUser row of the same ID gets a new row; UserFound is set
        ' back to False only after a match, because a miss leaves it False already.
        For Each UserFolder In dtFolder.Rows
            For Each Row In dtUser.Rows
                If Row(0) = UserFolder(0) Then
                    UserFound = True
                    Exit For
                End If
            Next
            If UserFound = False Then
                UserID = UserFolder(0)
                ' The name of a user found only as a folder comes from the archive's DisplayName
                ' after TrimShowname.
                sGrabName = TrimShowname(objAccount.ArchiveFromID(DvRoot & "\archive\user\" & UserID).DisplayName)
                ' Folder "00000000" is marked "S"; every other unmatched folder is "D".
                If UserID = "00000000" Then
                    Status = "S"
                Else
                    Status = "D"
                End If

                dtUser.Rows.Add(UserID, sGrabName, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Status)

                If Status = "D" Then
                    GesamtUserDel = GesamtUserDel + 1
                End If
            Else
                UserFound = False
            End If
        Next

        dtFolder.Reset()


        'Grabbingserver untersuchen
        objDvArch = objAccount.ArchiveFromID(DvRoot & "\archive\system\david\dvgrab")
        ' Each entry of the dvgrab archive is fetched by ID and its "Content" field is parsed as
        ' key=value lines.
        objDvArchItm = objDvArch.AllItems

        If objDvArch.AllItems.Count > 0 Then
            For n = 0 To objDvArch.AllItems.Count - 1
                objMsgItm = objDvArch.GetArchiveEntryByID(objDvArchItm.Item(n)._ID)
                sBuf = objMsgItm.Fields.Item("Content").Value

                ' Entries whose content contains ", STARTUP=" are skipped and add no row.
                If InStr(sBuf, ", STARTUP=") = 0 Then
                    ' Each entry starts without the user that the folder loop above or the entry
                    ' before left in these two.
                    sGrabName = ""
                    UserID = ""
                    While InStr(sBuf, vbCrLf) <> 0
                        ' Lines are trimmed and lowercased, so stored values are lowercase; a
                        ' final line with no CrLf after it is not read. Each Mid start is the key
                        ' length plus one, e.g. "servername=" has 11 characters, so the value
                        ' begins at 12.
                        sTmp = Trim(LCase(Mid(sBuf, 1, InStr(sBuf, vbCrLf) - 1)))
                        sBuf = Mid(sBuf, InStr(sBuf, vbCrLf) + 2)

                        ' The other values are not cleared between entries, so a key missing
                        ' from one entry keeps the value from the one before it.
                        Select Case True
                            Case sTmp.StartsWith("servername=")
                                Server = Mid(sTmp, 12)
                            Case sTmp.StartsWith("port=")
                                Port = Mid(sTmp, 6)
                                ' A port of "0" is stored as "110".
                                If Port = "0" Then
                                    Port = "110"
                                End If
                            Case sTmp.StartsWith("pop3auth=")
                                POP3Auth = Mid(sTmp, 10)
                            Case sTmp.StartsWith("smtptofield=")
                                SMTPto = Mid(sTmp, 13)
                            Case sTmp.StartsWith("username=")
                                sGrabName = Mid(sTmp, 10)
                            Case sTmp.StartsWith("daviduserid=")
                                UserID = Mid(sTmp, 13)
                            Case sTmp.StartsWith("inactive=")
                                Inactive = Mid(sTmp, 10)
                            Case sTmp.StartsWith("toaddress=")
                                toaddress = Mid(sTmp, 11)
                        End Select

                    End While
                    dtGrab.Rows.Add(Server, Port, POP3Auth, SMTPto, sGrabName, UserID, Inactive)
                    ' An alias row is added only for user "00000000" with a non-empty toaddress
                    ' and a POP3Auth value containing "@".
                    If UserID = "00000000" And toaddress <> "" And InStr(POP3Auth, "@") <> 0 Then
                        dtAlias.Rows.Add("Grabbingserver", POP3Auth, toaddress)
                    End If
                End If
            Next n
        End If

        ' When any domain was found, the first one is preselected.
        If ComboBox221.Items.Count > 0 Then
            ComboBox221.SelectedIndex = 0
        End If

        Try
            If System.IO.File.Exists(DvRoot & "\code\david.rdf") Then
                FileCopy(DvRoot & "\code\david.rdf", ".\tmp\david.tmp")

                Content = ArchiveEncoding.GetString(File.ReadAllBytes(".\tmp\david.tmp"))

                ' Records are 900 characters, of which the first 275 are used; a record starting
                ' with Chr(1) is skipped, and the others go from character 26 to ReadDvVerteil.
                For m = 0 To CInt(Len(Content) / 900) - 1
                    Datensatz = Mid(Mid(Content, m * 900 + 1, m * 900 + 900), 1, 275)
                    Select Case Mid(Datensatz, 1, 1)
                        Case Chr(1)
                        Case Else
                            ReadDvVerteil(Mid(Datensatz, 26))
                    End Select
                Next m
            End If

        Catch ex As Exception
            RichTextBox501.Text = RichTextBox501.Text & "Fehler beim Lesen von DAVID.RDF" & vbLf
        End Try

        Try
            If System.IO.File.Exists(DvRoot & "\code\database\distrib.dat") Then
                FileCopy(DvRoot & "\code\database\distrib.dat", ".\tmp\david.tmp")

                Content = ArchiveEncoding.GetString(File.ReadAllBytes(".\tmp\david.tmp"))

                If System.IO.File.Exists(DvRoot & "\code\database\distrib.del") Then
                    FileCopy(DvRoot & "\code\database\distrib.del", ".\tmp\david.tmp")
                    Geloescht = ArchiveEncoding.GetString(File.ReadAllBytes(".\tmp\david.tmp"))
                Else
                    Geloescht = ""
                End If

                For m = 0 To CInt(Len(Content) / 900) - 1
                    ' Characters 26 to 275 of each 900-character record are passed on.
                    Datensatz = Mid(Mid(Content, m * 900 + 1, m * 900 + 900), 26, 250)
                    ' Character m+1 of distrib.del flags record m: Chr(1) skips it. When
                    ' distrib.del is missing or empty, every record is read, and when it is
                    ' shorter than m+1, Mid returns "" and the record is read too.
                    If Geloescht <> "" And Mid(Geloescht, m + 1, 1) <> Chr(1) Then
                        ReadDvVerteil(Datensatz)
                    ElseIf Geloescht = "" Then
                        ReadDvVerteil(Datensatz)
                    End If
                Next m

            End If
        Catch ex As Exception
            RichTextBox501.Text = RichTextBox501.Text & "Fehler beim Lesen von DISTRIB.DAT" & vbLf
        End Try

        'Archive von einschlägigen Usern auswerten
        Try
            If System.IO.File.Exists(DvRoot & "\archive\common\archive.urt") Then
                FileCopy(DvRoot & "\archive\common\archive.urt", ".\tmp\david.tmp")

                Content = ArchiveEncoding.GetString(File.ReadAllBytes(".\tmp\david.tmp"))

                ' Records are 725 characters; only those starting with two NULs go to
                ' ReadDvVerteilArc, with their first 275 characters.
                For m = 0 To CInt(Len(Content) / 725) - 1
                    Datensatz = Mid(Mid(Content, m * 725 + 1, m * 725 + 725), 1, 275)
                    Select Case Mid(Datensatz, 1, 2)
                        Case Chr(0) + Chr(0)
                            ReadDvVerteilArc(Datensatz)
                    End Select
                Next m
            End If

        Catch ex As Exception
            RichTextBox501.Text = RichTextBox501.Text & "Fehler beim Lesen von ARCHIVE.URT" & vbLf
        End Try

        Try
            If System.IO.File.Exists(DvRoot & "\apps\postman\code\postman.dat") Then
                FileCopy(DvRoot & "\apps\postman\code\postman.dat", ".\tmp\david.tmp")

                Content = ArchiveEncoding.GetString(File.ReadAllBytes(".\tmp\david.tmp"))

                ' The server name is characters 15 to 79, cut at the first NUL. Without a NUL,
                ' InStr gives 0 and Mid gets length -1, which throws, so this section only logs an
                ' error.
                SMTPSrv = Mid(Content, 15, 65)
                SMTPSrv = Mid(SMTPSrv, 1, InStr(SMTPSrv, Chr(0)) - 1)
                ' The port is two bytes, 943 as the high byte and 942 as the low byte, built into
                ' an "&H" string and converted. 0x02 and 0x1A give "&H021A", which is 538.
                PortNr = "&H" & Microsoft.VisualBasic.Right("00" & Hex(Microsoft.VisualBasic.Asc(Mid(Content, 943, 1))), 2) + Microsoft.VisualBasic.Right("00" & Hex(Microsoft.VisualBasic.Asc(Mid(Content, 942, 1))), 2)
                SMTPPrt = PortNr.ToString()
                ' The user name is the text after the first NUL and Chr(4) pair, up to the next
                ' NUL.
                SMTPusr = Mid(Content, InStr(Content, Chr(0) & Chr(4)) + 2)
                SMTPusr = Mid(SMTPusr, 1, InStr(SMTPusr, Chr(0)) - 1)
                ' A relay row is added only when a server name was found.
                If SMTPSrv <> "" Then
                    dtSMTPRelay.Rows.Add(SMTPSrv, SMTPPrt, SMTPusr)
                End If
            End If
        Catch ex As System.Exception
            RichTextBox501.Text = RichTextBox501.Text & "Fehler beim Lesen von POSTMAN.DAT" & vbLf
        End Try

        Try
            If System.IO.File.Exists(DvRoot & "\apps\postman\code\postman.fwd") Then
                FileCopy(DvRoot & "\apps\postman\code\postman.fwd", ".\tmp\david.tmp")
                Content = ArchiveEncoding.GetString(File.ReadAllBytes(".\tmp\david.tmp"))
                For m = 0 To CInt(Len(Content) / 128) - 1
                    ' Records are 128 characters; one starting with two NULs holds a value from
                    ' character 3 up to the next NUL within the first 20. Without a NUL there, Mid
                    ' throws and the remaining records are not read.
                    Datensatz = Mid(Mid(Content, m * 128 + 1, m * 128 + 128), 1, 20)
                    If Mid(Datensatz, 1, 2) = Chr(0) + Chr(0) Then
                        Datensatz = Mid(Datensatz, 3)
                        Datensatz = Mid(Datensatz, 1, InStr(Datensatz, Chr(0)) - 1)
                        dtSMTPSender.Rows.Add(Datensatz)
                    End If
                Next m
            End If
        Catch ex As Exception
            RichTextBox501.Text = RichTextBox501.Text & "Fehler beim Lesen von POSTMAN.FWD" & vbLf
        End Try

        Try
            ' Errors are ignored here, so a run where no source file was copied still finishes.
            Kill(".\tmp\david.tmp")
        Catch ex As Exception
        End Try

        ' Adding the tables to dsDvCfg is what puts them into the written XML; the Reset at the
        ' start of the next call removes them from the set again.
        If Debug = True Then
            dsDvCfg.Tables.Add(dtUser)
            dsDvCfg.Tables.Add(dtDomain)
            dsDvCfg.Tables.Add(dtGrab)
            dsDvCfg.Tables.Add(dtAlias)
            dsDvCfg.Tables.Add(dtSMTPRelay)
            dsDvCfg.Tables.Add(dtSMTPSender)
            dsDvCfg.WriteXml(".\log\dv2kerio_cfg.xml")
        End If
    End Sub

End Class
