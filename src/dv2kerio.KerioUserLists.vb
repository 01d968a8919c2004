' Converts the loaded user and alias tables into list sections of a Kerio configuration written to
' file number 2. It also creates a mailbox folder with a vCard ".personal" file for each converted
' user. SaveKerioUser must run before SaveKerioUserAdd and SaveKerioUserAlert, because it rebuilds
' dtKerioUser, which those two read for names, domains and the per-user GUIDs. SaveKerioAlias
' works from dtAlias and maps each target folder through dtMigrate using KerioPublic. File 2 must
' already be open, and each method writes one complete list element, opening and closing tags
' included.
Option Explicit On

Partial Public Class dv2kerio

    Inherits System.Windows.Forms.Form
#Region "Kerio-Sichern"

    ''' <summary>
    ''' A row becomes a user only when its column 3 holds an "@" and its column 14 is not "D". The
    ''' first address of the list decides the user name and domain, and later addresses count only
    ''' when they share that domain.
    ''' </summary>
    Private Sub SaveKerioUser()
        RichTextBox501.Text = RichTextBox501.Text & "Lege Benutzerdaten an" & vbLf
        Dim User As String = ""
        Dim Domain As String = ""
        Dim sMailList As String = ""
        Dim sMail As String = ""
        Dim sAllMail As String = Nothing
        Dim sPath As String
        Dim sGuid As String = ""
        PrintLine(2, "<list name=" & Chr(34) & "User" & Chr(34) & ">")
        ' Reset drops both rows and columns, so the table is rebuilt from scratch on each call and
        ' earlier results are discarded.
        dtKerioUser.Reset()
        dtKerioUser.Columns.Add("Name", Type.GetType("System.String"))
        dtKerioUser.Columns.Add("Domain", Type.GetType("System.String"))
        dtKerioUser.Columns.Add("Fullname", Type.GetType("System.String"))
        dtKerioUser.Columns.Add("MailAdr", Type.GetType("System.String"))
        dtKerioUser.Columns.Add("Guid", Type.GetType("System.String"))
        Dim sFullname As String
        ' Counts every row with a non-null column 3, including rows skipped for lacking "@" or
        ' being marked "D"; starting at 1 means test mode stops after the first such row.
        Dim i As Int32 = 1
        For Each row In dtUser.Rows
            If row(3).GetType().ToString() <> "System.DBNull" Then
                If InStr(row(3), "@") <> 0 AndAlso row(14) <> "D" Then
                    dtMailTemp.Reset()
                    dtMailTemp.Columns.Add("Name", Type.GetType("System.String"))
                    sMailList = row(3)
                    Do While InStr(sMailList, ";") <> 0
                        sMail = Mid(sMailList, 1, InStr(sMailList, ";") - 1)
                        ' Domain is empty only for the first address of a row, because it is
                        ' cleared after each converted row; addresses in another domain are
                        ' dropped.
                        If Domain = "" Then
                            User = Mid(sMail, 1, InStr(sMail, "@") - 1)
                            Domain = Mid(sMail, InStr(sMail, "@") + 1)
                        ElseIf Domain = Mid(sMail, InStr(sMail, "@") + 1) Then
                            dtMailTemp.Rows.Add(Mid(sMail, 1, InStr(sMail, "@") - 1))
                            If sAllMail = Nothing Then
                                sAllMail = Mid(sMail, 1, InStr(sMail, "@") - 1)
                            Else
                                sAllMail = sAllMail & ";" & Mid(sMail, 1, InStr(sMail, "@") - 1)
                            End If
                        End If
                        sMailList = Mid(sMailList, InStr(sMailList, ";") + 1)
                    Loop
                    If Domain = "" Then
                        User = Mid(sMailList, 1, InStr(sMailList, "@") - 1)
                        Domain = Mid(sMailList, InStr(sMailList, "@") + 1)
                    ElseIf Domain = Mid(sMailList, InStr(sMailList, "@") + 1) Then
                        dtMailTemp.Rows.Add(Mid(sMailList, 1, InStr(sMailList, "@") - 1))
                        If sAllMail = Nothing Then
                            sAllMail = Mid(sMailList, 1, InStr(sMailList, "@") - 1)
                        Else
                            sAllMail = sAllMail & ";" & Mid(sMailList, 1, InStr(sMailList, "@") - 1)
                        End If
                    End If
                    ' The same GUID goes into the User list and into dtKerioUser, and
                    ' SaveKerioUserAlert repeats it from there, so both lists refer to the same
                    ' user.
                    sGuid = System.Guid.NewGuid.ToString
                    PrintLine(2, "  <listitem>")
                    PrintLine(2, "    <variable name=" & Chr(34) & "Name" & Chr(34) & ">" & User & "</variable>")
                    PrintLine(2, "    <variable name=" & Chr(34) & "Domain" & Chr(34) & ">" & Domain & "</variable>")
                    PrintLine(2, "    <variable name=" & Chr(34) & "Account_enabled" & Chr(34) & ">1</variable>")
                    PrintLine(2, "    <variable name=" & Chr(34) & "Guid" & Chr(34) & ">" & sGuid & "</variable>")
                    PrintLine(2, "    <variable name=" & Chr(34) & "Auth_type" & Chr(34) & ">0</variable>")
                    PrintLine(2, "    <variable name=" & Chr(34) & "Password" & Chr(34) & "></variable>")
                    PrintLine(2, "    <variable name=" & Chr(34) & "PIN" & Chr(34) & "></variable>")
                    PrintLine(2, "    <variable name=" & Chr(34) & "Rights" & Chr(34) & ">0</variable>")
                    ' Only the extra same-domain local parts become MailAddress entries; the
                    ' primary address is carried by Name and Domain.
                    For Each rowMail In dtMailTemp.Rows
                        PrintLine(2, "    <variable name=" + Chr(34) + "MailAddress" + Chr(34) + ">" + rowMail(0) + "</variable>")
                    Next
                    PrintLine(2, "    <variable name=" & Chr(34) & "ForwardMode" & Chr(34) & ">0</variable>")
                    PrintLine(2, "    <variable name=" & Chr(34) & "HomeServer" & Chr(34) & "></variable>")
                    PrintLine(2, "    <variable name=" & Chr(34) & "MailboxLocation" & Chr(34) & "></variable>")
                    PrintLine(2, "    <variable name=" & Chr(34) & "Qstorage" & Chr(34) & ">0</variable>")
                    PrintLine(2, "    <variable name=" & Chr(34) & "Qmessage" & Chr(34) & ">0</variable>")
                    PrintLine(2, "    <variable name=" & Chr(34) & "MaxOutgoingMessageSize" & Chr(34) & ">0</variable>")
                    PrintLine(2, "    <variable name=" & Chr(34) & "DefSpamFilter" & Chr(34) & ">1</variable>")
                    PrintLine(2, "    <variable name=" & Chr(34) & "PreferredAddress" & Chr(34) & "></variable>")
                    PrintLine(2, "    <variable name=" & Chr(34) & "ReplyToAddress" & Chr(34) & "></variable>")
                    PrintLine(2, "    <variable name=" & Chr(34) & "Fullname" & Chr(34) & ">" & Text2UTF8(row(1)) & "</variable>")
                    PrintLine(2, "    <variable name=" + Chr(34) + "Description" + Chr(34) + ">Windows User: " + Text2UTF8(row(2)) + ", David User: " + row(0) + "</variable>")
                    PrintLine(2, "    <variable name=" & Chr(34) & "KrbUserPrincipalName" & Chr(34) & "></variable>")
                    PrintLine(2, "  </listitem>")
                    ' MailAdr holds the extra local parts joined by ";", or Nothing when there are
                    ' none.
                    dtKerioUser.Rows.Add(User, Domain, row(1), sAllMail, sGuid)
                    ' The mailbox folder is KerioMail\mail\<domain>\<user>; CreateDirectory also
                    ' creates any missing parent folders.
                    sPath = KerioMail & "\mail\" & Domain & "\" & User
                    If Not System.IO.Directory.Exists(sPath) Then
                        System.IO.Directory.CreateDirectory(sPath)
                    End If
                    ' A non-empty column 4 overrides the converted column 1 name for the vCard,
                    ' but the User list's Fullname always uses column 1.
                    If row(4).ToString = "" Then
                        sFullname = Text2UTF8(row(1))
                    Else
                        sFullname = row(4)
                    End If
                    ' File number 3 is opened for output, so an existing .personal is overwritten;
                    ' it is closed before the next row reuses the number.
                    FileOpen(3, sPath & "\.personal", OpenMode.Output)
                    PrintLine(3, "Subject: " & sFullname)
                    PrintLine(3, "Date: " & NewDate(Now))
                    PrintLine(3, "Content-Type: text/vcard; charset=" & Chr(34) & "utf-8" & Chr(34))
                    PrintLine(3, "Content-Transfer-Encoding: 8bit")
                    PrintLine(3, "")
                    PrintLine(3, "BEGIN:VCARD")
                    PrintLine(3, "EMAIL;TYPE=PREF,WORK:" & User & "@" & Domain)
                    PrintLine(3, "FN:" & sFullname)
                    PrintLine(3, "NOTE:Windows User: " + Text2UTF8(row(2)) + ", David User: " + row(0))
                    PrintLine(3, "X-JABBER:" + User + "@" + Domain)
                    PrintLine(3, "N:" & sFullname & ";;;;")
                    ' The phone, mobile, fax and title lines come from columns 8, 9, 7 and 6, and
                    ' each is written only when its column is non-empty.
                    If row(8).ToString <> "" Then PrintLine(3, "TEL;TYPE=VOICE,WORK,PREF:" + row(8))
                    If row(9).ToString <> "" Then PrintLine(3, "TEL;TYPE=CELL:" + row(9))
                    If row(7).ToString <> "" Then PrintLine(3, "TEL;TYPE=FAX,WORK:" + row(7))
                    If row(6).ToString <> "" Then PrintLine(3, "TITLE:" + row(6))
                    PrintLine(3, "END:VCARD")
                    FileClose(3)
                    ' Clearing User and Domain lets the next row's first address set them anew,
                    ' and resetting sAllMail to Nothing restarts the join.
                    User = ""
                    Domain = ""
                    sMailList = ""
                    sAllMail = Nothing
                End If
                i += 1
                ' In test mode only the first row with a non-null column 3 is examined before the
                ' loop ends.
                If Tester = True And i >= 2 Then Exit For
            End If
        Next
        PrintLine(2, "</list>")
        ' In debug mode the built user table is dumped to a log folder relative to the current
        ' directory.
        If Debug = True Then dtKerioUser.WriteXml(".\log\KerioUser(T).xml")
    End Sub
    ''' <summary>
    ''' Emits one Alias entry per dtAlias row whose column 2 is non-empty and whose folder is found
    ''' in dtMigrate; unmapped rows are skipped.
    ''' </summary>
    Private Sub SaveKerioAlias()
        Dim sRhs As String
        RichTextBox501.Text = RichTextBox501.Text & "Lege Alias Einträge an" & vbLf
        PrintLine(2, "<list name=" & Chr(34) & "Alias" & Chr(34) & ">")

        For Each Row In dtAlias.Rows
            If Row(2) <> "" And Row(2) <> Nothing Then
                ' Drops the first Len(DvRoot)+9 characters of column 2 and looks up the remainder.
                sRhs = KerioPublic(Mid(Row(2), Len(DvRoot) + 10))
                If sRhs <> "" Then
                    If InStr(sRhs, "#public") > 1 Then
                        sRhs = "#public@" & Mid(sRhs, 1, InStr(sRhs, "#public") - 2) & "/" & Replace(Mid(sRhs, InStr(sRhs, "#public") + 8), "\", "/")
                    Else
                        sRhs = Replace(sRhs, "\", "/")
                    End If
                    PrintLine(2, "  <listitem>")
                    ' Lhs and Domain are the local part and the domain of column 1, split at its
                    ' first "@".
                    PrintLine(2, "  <variable name=" & Chr(34) & "Lhs" & Chr(34) & ">" & Mid(Row(1), 1, InStr(Row(1), "@") - 1) & "</variable>")
                    PrintLine(2, "  <variable name=" & Chr(34) & "Rhs" & Chr(34) & ">" & sRhs & "</variable>")
                    PrintLine(2, "  <variable name=" & Chr(34) & "Domain" & Chr(34) & ">" & Mid(Row(1), InStr(Row(1), "@") + 1) & "</variable>")
                    PrintLine(2, "  <variable name=" & Chr(34) & "Description" & Chr(34) & ">" & Text2UTF8(Row(0)) & "</variable>")
                    PrintLine(2, "  <variable name=" & Chr(34) & "Guid" & Chr(34) & ">" & System.Guid.NewGuid.ToString & "</variable>")
                    PrintLine(2, "  </listitem>")
                End If
            End If
        Next
        PrintLine(2, "</list>")
    End Sub
    ''' <summary>
    ''' Writes one UserAdditionalData item per dtKerioUser row, marking each user as held in the
    ''' internal database with an empty password change time.
    ''' </summary>
    Private Sub SaveKerioUserAdd()
        RichTextBox501.Text = RichTextBox501.Text & "Lege UserAdditionalData Einträge an" & vbLf
        PrintLine(2, "<list name=" & Chr(34) & "UserAdditionalData" & Chr(34) & ">")
        For Each Row In dtKerioUser.Rows
            PrintLine(2, "  <listitem>")
            PrintLine(2, "  <variable name=" + Chr(34) + "Name" + Chr(34) + ">" + Row(0) + "</variable>")
            PrintLine(2, "  <variable name=" + Chr(34) + "Domain" + Chr(34) + ">" + Row(1) + "</variable>")
            PrintLine(2, "  <variable name=" & Chr(34) & "InternalDb" & Chr(34) & ">1</variable>")
            PrintLine(2, "  <variable name=" & Chr(34) & "LastPasswordChange" & Chr(34) & "></variable>")
            PrintLine(2, "  </listitem>")
        Next
        PrintLine(2, "</list>")
    End Sub
    ''' <summary>
    ''' Writes one fixed leading item, then one item per dtKerioUser row, keyed by the GUID
    ''' generated in SaveKerioUser and with an empty Time.
    ''' </summary>
    Private Sub SaveKerioUserAlert()
        RichTextBox501.Text = RichTextBox501.Text & "Lege LastAlertsShown Einträge an" & vbLf
        PrintLine(2, "<list name=" & Chr(34) & "LastAlertsShown" & Chr(34) & ">")
        PrintLine(2, "  <listitem>")
        PrintLine(2, "  <variable name=" & Chr(34) & "UserGuid" & Chr(34) & ">00000000-0000-0000-0000-000000000000</variable>")
        PrintLine(2, "  <variable name=" & Chr(34) & "Time" & Chr(34) & "></variable>")
        PrintLine(2, "  </listitem>")
        For Each Row In dtKerioUser.Rows
            PrintLine(2, "  <listitem>")
            PrintLine(2, "  <variable name=" + Chr(34) + "UserGuid" + Chr(34) + ">" + Row(4) + "</variable>")
            PrintLine(2, "  <variable name=" & Chr(34) & "Time" & Chr(34) & "></variable>")
            PrintLine(2, "  </listitem>")
        Next
        PrintLine(2, "</list>")
    End Sub
    ''' <summary>
    ''' Linear search of dtMigrate: returns column 1 of the first row whose column 0 equals the
    ''' folder exactly, or "" when none matches, which SaveKerioAlias treats as no mapping.
    ''' </summary>
    Private Function KerioPublic(ByVal DvFolder As String) As String
        For Each Row In dtMigrate.Rows
            If DvFolder = Row(0) Then
                Return Row(1)
            End If
        Next
        Return ""
    End Function
#End Region
End Class
