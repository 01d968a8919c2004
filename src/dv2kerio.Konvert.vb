' Converts calendar values into short text codes for export, saves license and connection settings
' through SaveCfg, and builds the version and license state shown by the form. CalWeekMask relies
' on CalDay to name each set bit. SaveKonfig and CheckLicense both read the same text boxes on the
' License form. CheckLicense can switch on the shared Tester flag and turn off CheckBox237, which
' changes what SaveKonfig later stores as CreateDomainFooter.
Option Explicit On

Partial Public Class dv2kerio
    Inherits System.Windows.Forms.Form

#Region "Konvert"

    ''' <summary>
    ''' Day numbers run from Sunday at 0 to Saturday at 6; any other value gives an empty string.
    ''' </summary>
    Private Function CalDay(ByVal Tag As Integer) As String
        Select Case Tag
            Case 0 : CalDay = "SU"
            Case 1 : CalDay = "MO"
            Case 2 : CalDay = "TU"
            Case 3 : CalDay = "WE"
            Case 4 : CalDay = "TH"
            Case 5 : CalDay = "FR"
            Case 6 : CalDay = "SA"
            Case Else : CalDay = ""
        End Select
    End Function
    ''' <summary>
    ''' The loop writes binary digits lowest bit first, so character k stands for day k. For
    ''' example, 5 becomes "101", is padded to "1010000" and returns "SU,TU"; 0 returns an empty
    ''' string.
    ''' </summary>
    Private Function CalWeekMask(ByVal IntNum As Integer) As String
        Dim Bits, Days As String
        Dim Bit As Integer
        Bits = ""
        Days = ""
        Do
            Bit = IntNum Mod 2
            Bits = Bits & CStr(Bit)
            IntNum = IntNum \ 2
        Loop While IntNum <> 0
        ' Padding and then cutting to seven characters drops every bit above 6.
        Bits = Strings.Left(Bits & "0000000", 7)
        For Bit = 0 To 6
            If Mid(Bits, Bit + 1, 1) = "1" Then
                If Days = "" Then
                    Days = CalDay(Bit)
                Else
                    Days = Days & "," & CalDay(Bit)
                End If
            End If
        Next
        Return Days
    End Function
    ''' <summary>
    ''' Splits a minute count into days, hours and whole minutes, leaving out zero parts. For
    ''' example, 1530 gives D=1 with 90 left, then H=1 with 30 left, so the result is "1D1H30M".
    ''' Zero or negative input returns an empty string.
    ''' </summary>
    Private Function CalAlarm(ByVal Wert As Double) As String
        Dim D, H, M As Integer
        Dim St As String = ""
        Try
            If Wert >= 1440 Then
                D = Int(Wert / 1440)
                Wert -= D * 1440
            End If
            If Wert >= 60 Then
                H = Int(Wert / 60)
                Wert -= H * 60
            End If
            If Wert > 0 Then
                M = Int(Wert)
            End If
            If D > 0 Then
                St &= LTrim$(Str$(D)) & "D"
            End If
            If H > 0 Then
                St &= LTrim$(Str$(H)) & "H"
            End If
            If M > 0 Then
                St &= LTrim$(Str$(M)) & "M"
            End If
        Catch ex As Exception
            ' If an error occurs, such as a quotient too large for Integer, the result falls back
            ' to fifteen minutes.
            St = "15M"
        End Try
        Return St
    End Function

    Private Function FLDStatus(ByVal Status As String) As String
        ' Skips the first five characters before matching; a shorter or unmatched value is
        ' returned unchanged.
        Dim ts As String = Mid(Status, 6)
        Select Case ts
            Case "Note" : Status = "T0"
            Case "Contact" : Status = "T1"
            Case "Appointment" : Status = "T2"
            Case "Task" : Status = "T3"
            Case "Journal" : Status = "T4"
            Case "StickyNote" : Status = "T5"
            Case Else
        End Select
        Return Status
    End Function
#End Region

#Region "Main"
    Public Sub SaveKonfig()
        ' The license number is uppercased in the box itself, so the shown value and the stored
        ' value match.
        License.TextBox111.Text = UCase(License.TextBox111.Text)
        SaveCfg("Lizenz", "LizenzNr", License.TextBox111.Text)
        SaveCfg("Lizenz", "LizenzPIN", License.TextBox112.Text)
        SaveCfg("Lizenz", "Aktivierungscode", License.TextBox113.Text)
        SaveCfg("User", "Firma", License.TextBox121.Text)
        SaveCfg("User", "Name", License.TextBox122.Text)
        SaveCfg("User", "eMail", License.TextBox123.Text)
        If KerioPrg = "" Then SaveCfg("Connect", "Mailstore", KerioMail)
        ' Checkbox states are stored as the strings "True" or "False".
        SaveCfg("Connect", "EmptyMailstore", CheckBox232.Checked.ToString)
        SaveCfg("Connect", "CreateUserCfg", CheckBox233.Checked.ToString)
        SaveCfg("Connect", "CreateAlias", CheckBox234.Checked.ToString)
        SaveCfg("Connect", "CreateUserRegeln", CheckBox235.Checked.ToString)
        SaveCfg("Connect", "CreateSMTPRelay", CheckBox236.Checked.ToString)
        SaveCfg("Connect", "CreateDomainFooter", CheckBox237.Checked.ToString)
    End Sub

#Region "Generic"
    Public Function Version() As String
        Dim myFileVersionInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(Application.ExecutablePath)
        ' Trims one trailing ".0" from ProductVersion, but the Beta or RC suffix comes from the
        ' file's minor version, a separate source.
        Version = Me.ProductVersion
        If Strings.Right(Version, 2) = ".0" Then
            Version = Mid(Version, 1, Len(Version) - 2)
        End If
        If myFileVersionInfo.FileMinorPart = 8 Then
            Version = Version & " Beta"
        ElseIf myFileVersionInfo.FileMinorPart = 9 Then
            Version = Version & " RC"
        End If
    End Function

    Private Function CheckLicense() As Boolean
        If LicActivate.LCheck(License.TextBox111.Text, License.TextBox121.Text, License.TextBox122.Text, License.TextBox123.Text, TextBox211.Text, TextBox213.Text, TextBox214.Text, TextBox215.Text, License.TextBox113.Text) = True Then
            ' When the check succeeds, the sixth character of the license number sets the mode:
            ' "T" marks a trial, and "L" clears and locks CheckBox237.
            If UCase(Mid(License.TextBox111.Text, 6, 1)) = "T" Then
                Me.Text = Me.ProductName & " (Testversion)"
                Tester = True
            End If
            If UCase(Mid(License.TextBox111.Text, 6, 1)) = "L" Then
                CheckBox237.Checked = False
                CheckBox237.Enabled = False
            End If
            Return True
        Else
            Return False
        End If
    End Function
#End Region
#End Region

End Class
