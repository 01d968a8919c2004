' Helper routines for the form: settings are read from and written to the INI file named by
' INIFile through the Win32 private-profile API. Display names are first stripped of "#...#"
' segments and backslashes, then re-encoded character by character into folder-name or markup-safe
' text. Day-first dates such as "05.03.2021" are reshaped into a mail-style date or a compact
' timestamp, and further helpers flatten error text, stamp file times and produce Base64. No state
' is shared between the methods apart from INIFile.
Imports System.Text

Partial Public Class dv2kerio
    Inherits Form

#Region "Ini-Datei"
    Private Function LoadCfg(ByVal strSection As String, ByVal strKey As String) As String
        ' The 1024-space buffer caps a value at 1023 characters, because the API reserves one slot
        ' for its terminator.
        Dim strReturn As String = Space$(1024)
        ' The return value is the number of characters copied. A missing key yields the "" default
        ' and so n = 0.
        Dim n As Int32 = GetPrivateProfileString(strSection, strKey, "", strReturn, strReturn.Length, INIFile)
        Return strReturn.Substring(0, n)
    End Function

    ' Ini-Datei schreiben
    Private Function SaveCfg(ByVal strSection As String, ByVal strKey As String, ByVal strValue As String) As Boolean
        ' The API returns nonzero on success, so False means the write failed.
        Return WritePrivateProfileString(strSection, strKey, strValue, INIFile) <> 0
    End Function
#End Region
    ''' <summary>
    ''' Removes every CR and LF so that multi-line exception text fits on one line. Replace already
    ''' removes all occurrences, so each loop finishes after one pass.
    ''' </summary>
    Private Function Fehlermeldung(ByVal ErrText As String) As String
        Do While InStr(ErrText, vbCr) <> 0
            ErrText = Replace(ErrText, vbCr, "")
        Loop

        Do While InStr(ErrText, vbLf) <> 0
            ErrText = Replace(ErrText, vbLf, "")
        Loop
        Return ErrText
    End Function

    ''' <summary>
    ''' Sets both creation and last-write time to the same value. A file that does not exist is
    ''' silently skipped.
    ''' </summary>
    Private Sub ChangeFileDateTime(ByVal fileName As String, ByVal fileTime As DateTime)
        If IO.File.Exists(fileName) Then
            IO.File.SetCreationTime(fileName, fileTime)
            IO.File.SetLastWriteTime(fileName, fileTime)
        End If
    End Sub

    ''' <summary>
    ''' Each pass cuts the text from one "#" through the next "#". For example, "Inbox#12#Old"
    ''' becomes "InboxOld". A lone "#" has no partner, so InStr returns 0, Mid keeps the whole tail
    ''' and only that "#" disappears, which still ends the loop.
    ''' </summary>
    Private Function TrimShowname(ByVal DisplayName As String) As String
        Try
            While InStr(DisplayName, "#") <> 0
                Dim T_TrimBegin As String = Mid(DisplayName, 1, InStr(DisplayName, "#") - 1)
                Dim T_TrimEnd As String = Mid(DisplayName, InStr(DisplayName, "#") + 1)
                DisplayName = T_TrimBegin + Mid(T_TrimEnd, InStr(T_TrimEnd, "#") + 1)
            End While
        Catch ex As Exception

        End Try
        ' Backslashes are removed after the "#" segments, so a backslash inside a "#...#" segment
        ' has already gone with it.
        If InStr(DisplayName, "\") <> 0 Then
            DisplayName = Replace(DisplayName, "\", "")
        End If
        Return DisplayName
    End Function

    ''' <summary>
    ''' Uses the same "#...#" stripping as TrimShowname but keeps backslashes. The folder encoder
    ''' then drops them.
    ''' </summary>
    Private Function RebuildName(ByVal DisplayName As String) As String
        Try
            While InStr(DisplayName, "#") <> 0
                Dim T_TrimBegin As String = Mid(DisplayName, 1, InStr(DisplayName, "#") - 1)
                Dim T_TrimEnd As String = Mid(DisplayName, InStr(DisplayName, "#") + 1)
                DisplayName = T_TrimBegin + Mid(T_TrimEnd, InStr(T_TrimEnd, "#") + 1)
            End While
        Catch ex As Exception

        End Try
        ' If encoding throws, the stripped but unencoded name is returned.
        Try
            DisplayName = ImapUTF7Encode(DisplayName)
        Catch ex As Exception

        End Try
        Return DisplayName
    End Function


    ' Selbst programmierte Zeichencodierung (modifiziertes IMAP UTF7 nach RFC 3501)
    Private Function ImapUTF7Encode(ByVal Wert As String) As String

        ' The three lists act as a three-way classification. Characters in list pass through
        ' unchanged and those in list2 get a fixed replacement. Those in list3 are dropped, and
        ' anything else becomes "_". Matching is case-sensitive (Binary). Example: "Büro/Alt?"
        ' gives "B&APw-roAlt".
        Dim Zeichen, Name, list, list2, list3 As String

        list = " !#$%'()+,-.0123456789;=@ABCDEFGHIJKLMNOPQRSTUVWXYZ[]^_`abcdefghijklmnopqrstuvwxyz{}~"
        list2 = "°²§³&ß´€üÜöÖäÄ"
        list3 = "\/:*?<>|"""
        Name = ""

        For i = 1 To Len(Wert)
            Zeichen = Mid(Wert, i, 1)
            If InStr(list, Zeichen, CompareMethod.Binary) Then
                Name = Name & Zeichen
            ElseIf InStr(list2, Zeichen, CompareMethod.Binary) Then
                ' "&" is the shift character of this encoding, so a literal "&" has to be written
                ' as "&-".
                If Zeichen = "&" Then
                    Name = Name & "&-"
                ElseIf Zeichen = "°" Then
                    Name = Name & "&ALA-"
                ElseIf Zeichen = "²" Then
                    Name = Name & "&ALI-"
                ElseIf Zeichen = "§" Then
                    Name = Name & "&AKc-"
                ElseIf Zeichen = "³" Then
                    Name = Name & "&ALM-"
                ElseIf Zeichen = "ß" Then
                    Name = Name & "&AN8-"
                ElseIf Zeichen = "´" Then
                    Name = Name & "&ALQ-"
                ElseIf Zeichen = "€" Then
                    Name = Name & "&IKw-"
                ElseIf Zeichen = "ü" Then
                    Name = Name & "&APw-"
                ElseIf Zeichen = "Ü" Then
                    Name = Name & "&ANw-"
                ElseIf Zeichen = "ö" Then
                    Name = Name & "&APY-"
                ElseIf Zeichen = "Ö" Then
                    Name = Name & "&ANY-"
                ElseIf Zeichen = "ä" Then
                    Name = Name & "&AOQ-"
                ElseIf Zeichen = "Ä" Then
                    Name = Name & "&AMQ-"
                End If
            Else
                If InStr(list3, Zeichen, CompareMethod.Binary) Then
                    Name = Name & ""
                Else
                    Name = Name & "_"
                End If
            End If
        Next
        Return Name
    End Function

    ''' <summary>
    ''' Follows the same three-way scheme as ImapUTF7Encode with different lists. Here path
    ''' characters such as "\" and ":" pass through, while "&lt;", "&gt;", "@" and the quote are
    ''' dropped. Example: "A&amp;B&lt;x&gt;" gives "A&amp;amp;Bx".
    ''' </summary>
    Private Function Text2UTF8(ByVal Wert As String) As String

        Dim Zeichen, Name, list, list2, list3 As String

        list = " !#$%'()+,-.0123456789;=ABCDEFGHIJKLMNOPQRSTUVWXYZ[]^_`abcdefghijklmnopqrstuvwxyz{}~\/:*?|"
        list2 = "&€´°²§³ßüÜöÖäÄ"
        list3 = "<>@"""
        Name = ""

        For i = 1 To Len(Wert)
            Zeichen = Mid(Wert, i, 1)
            If InStr(list, Zeichen, CompareMethod.Binary) Then
                Name = Name & Zeichen
            ElseIf InStr(list2, Zeichen, CompareMethod.Binary) Then
                ' "&" becomes the XML/HTML entity so that it cannot start a markup reference.
                If Zeichen = "&" Then
                    Name = Name & "&amp;"
                ElseIf Zeichen = "€" Then
                    Name = Name & "â‚¬"
                ElseIf Zeichen = "´" Then
                    Name = Name & "Â´"
                ElseIf Zeichen = "°" Then
                    Name = Name & "Â°"
                ElseIf Zeichen = "²" Then
                    Name = Name & "Â²"
                ElseIf Zeichen = "§" Then
                    Name = Name & "Â§"
                ElseIf Zeichen = "³" Then
                    Name = Name & "Â³"
                ElseIf Zeichen = "ß" Then
                    Name = Name & "ÃŸ"
                ElseIf Zeichen = "ü" Then
                    Name = Name & "Ã¼"
                ElseIf Zeichen = "Ü" Then
                    Name = Name & "Ãœ"
                ElseIf Zeichen = "ö" Then
                    Name = Name & "Ã¶"
                ElseIf Zeichen = "Ö" Then
                    Name = Name & "Ã–"
                ElseIf Zeichen = "ä" Then
                    Name = Name & "Ã¤"
                ElseIf Zeichen = "Ä" Then
                    Name = Name & "Ã„"
                End If
            Else
                If InStr(list3, Zeichen, CompareMethod.Binary) Then
                    Name = Name & ""
                Else
                    Name = Name & "_"
                End If
            End If
        Next
        Return Name
    End Function
    ''' <summary>
    ''' Encodes to UTF-8 bytes and decodes them with the system default code page, so each non-ASCII
    ''' character turns into several characters. An empty or Nothing input (VB treats Nothing = ""
    ''' as True) returns String.Empty.
    ''' </summary>
    Public Function UTF8toAnsi(ByVal strData As String) As String
        Dim strReturnValue As String = String.Empty
        If Not (strData = String.Empty) Then
            Dim btData() As Byte = Encoding.UTF8.GetBytes(strData)
            strReturnValue = Encoding.Default.GetString(btData)
        End If
        Return strReturnValue
    End Function
    Private Function UserPfad(ByVal DvFullname As String, ByVal DvFullname2 As String) As String
        Dim MailFullName As String
        If DvFullname2 <> "" Then
            MailFullName = Mid(Mid(DvFullname, Len(DvFullname2) + 2), InStr(Mid(DvFullname, Len(DvFullname2) + 2), "\") + 1)
        Else
            MailFullName = DvFullname
        End If
        Return MailFullName
    End Function
    Private Function NewDate(ByVal AltDate As String) As String
        ' Characters 3 to 6 hold the month with its dots in the day-first form. Example:
        ' "05.03.2021 10:00" gives ".03." and returns "05 Mar 2021 10:00 +0200".
        Dim Monat As String = Mid(AltDate, 3, 4)
        Select Case Monat
            Case ".01."
                ' Replace substitutes every occurrence of the month token, not just the one at
                ' position 3.
                AltDate = Replace(AltDate, Monat, " Jan ")
            Case ".02."
                AltDate = Replace(AltDate, Monat, " Feb ")
            Case ".03."
                AltDate = Replace(AltDate, Monat, " Mar ")
            Case ".04."
                AltDate = Replace(AltDate, Monat, " Apr ")
            Case ".05."
                AltDate = Replace(AltDate, Monat, " May ")
            Case ".06."
                AltDate = Replace(AltDate, Monat, " Jun ")
            Case ".07."
                AltDate = Replace(AltDate, Monat, " Jul ")
            Case ".08."
                AltDate = Replace(AltDate, Monat, " Aug ")
            Case ".09."
                AltDate = Replace(AltDate, Monat, " Sep ")
            Case ".10."
                AltDate = Replace(AltDate, Monat, " Oct ")
            Case ".11."
                AltDate = Replace(AltDate, Monat, " Nov ")
            Case ".12."
                AltDate = Replace(AltDate, Monat, " Dec ")
        End Select
        ' A fixed +0200 offset is appended whatever the date. An unrecognised month leaves the
        ' text unchanged apart from this suffix.
        Return AltDate + " +0200"
    End Function

    Private Function emlDateTime(ByVal dvTimeDate As String) As String
        Dim emlTimeDate As String
        ' Only the dot and colon positions are checked. Example: "05.03.2021" gives "20210305",
        ' and "05.03.2021 14:30:15" gives "20210305T143015". Position 11 is not checked, and any
        ' other length yields "".
        If Len(dvTimeDate) = 10 And Mid(dvTimeDate, 3, 1) = "." And Mid(dvTimeDate, 6, 1) = "." Then
            emlTimeDate = Mid(dvTimeDate, 7, 4) + Mid(dvTimeDate, 4, 2) + Mid(dvTimeDate, 1, 2)
        ElseIf Len(dvTimeDate) = 19 And Mid(dvTimeDate, 3, 1) = "." And Mid(dvTimeDate, 6, 1) = "." And Mid(dvTimeDate, 14, 1) = ":" And Mid(dvTimeDate, 17, 1) = ":" Then
            emlTimeDate = Mid(dvTimeDate, 7, 4) + Mid(dvTimeDate, 4, 2) + Mid(dvTimeDate, 1, 2)
            emlTimeDate = emlTimeDate + "T" + Mid(dvTimeDate, 12, 2) + Mid(dvTimeDate, 15, 2) + Mid(dvTimeDate, 18, 2)
        Else
            emlTimeDate = ""
        End If
        Return emlTimeDate
    End Function

    'Kodierung nach Base64 durchfuehren
    Private Function ToBase64(ByVal data As Byte()) As String
        ' Fails fast on Nothing. An empty array gives "".
        If data Is Nothing Then Throw New ArgumentNullException("data")
        Return Convert.ToBase64String(data)
    End Function
End Class
