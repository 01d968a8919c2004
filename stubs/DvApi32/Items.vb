' Stand-in for Tobit David's COM library DvApi32: the archive items.
' An item is a text file in its archive folder: "Name: value" lines (Type among them), an empty
' line, then the body, which is the field Content. Fields ending in "Time", Birthday and EndDate
' are dates written dd.MM.yyyy HH:mm:ss. Attachments: lists the attachment names, comma-separated;
' attachment n is the file beside the item named item.$0n. Fields that the file lacks are empty.
' An archive.dat line with "\" names a file below "archive" in another folder (a link, an errlog entry).
' The side files (item.001, item.0tn, item.$00 ...) of a packed archive lie below "packed" instead.

''' <summary>The native DvApi32 part reads the first two fields: the item file's path on this machine
''' and the path of its side files without their endings.</summary>
<StructLayout(LayoutKind.Sequential)>
Public Class MailItem
    Public FilePath As String
    Friend Parts As String
    Friend Entry As String
    Friend Owner As Object
    Friend Values As Object

    Friend ReadOnly Property Data As Dictionary(Of String, Object)
        Get
            Return CType(Values, Dictionary(Of String, Object))
        End Get
    End Property
End Class

<StructLayout(LayoutKind.Sequential)>
Public Class ArchiveEntry
    Inherits MailItem
End Class

Public Interface IMessageItem2
    ReadOnly Property Fields As Fields
    ReadOnly Property Type As Integer
End Interface

<StructLayout(LayoutKind.Sequential)>
Public Class MessageItem2
    Inherits ArchiveEntry
    Implements IMessageItem2

    Friend Shared Function Load(ByVal owner As Archive, ByVal name As String) As MessageItem2
        Dim home As Archive = If(name.Contains("\"), New Archive(owner.Owner, name.Substring(0, name.LastIndexOf("\"c))), owner)
        Dim leaf As String = name.Substring(name.LastIndexOf("\"c) + 1)
        Dim path As String = home.Folder & "/" & leaf
        Dim text As String = File.ReadAllText(path).Replace(vbCrLf, vbLf)
        Dim split As Integer = text.IndexOf(vbLf & vbLf)
        Dim data As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        For Each line As String In If(split < 0, text, text.Substring(0, split)).Split(CChar(vbLf))
            If line.Contains(":") Then
                Dim key As String = line.Substring(0, line.IndexOf(":"c)).Trim()
                Dim value As String = line.Substring(line.IndexOf(":"c) + 1).Trim()
                Dim time As Date
                If (key.EndsWith("Time") OrElse key = "Birthday" OrElse key = "EndDate") AndAlso
                   Date.TryParseExact(value, {"dd.MM.yyyy HH:mm:ss", "dd.MM.yyyy"}, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, time) Then
                    data(key) = time
                Else
                    data(key) = value
                End If
            End If
        Next
        data("Content") = If(split < 0, "", text.Substring(split + 2).Replace(vbLf, vbCrLf))
        data("FileName") = If(name.Contains("\"), owner.Owner.DavidRoot & "\archive\" & name, owner.ID & "\" & name)
        Dim item As MessageItem2
        Select Case CInt(Val(CStr(If(data.ContainsKey("Type"), data("Type"), ""))))
            Case 1 : item = New AddressItem
            Case 3 : item = New FaxItem
            Case 7 : item = New CalendarItem
            Case Else : item = New MessageItem2
        End Select
        item.FilePath = path
        item.Parts = home.Parts & "/" & leaf
        item.Entry = name
        item.Owner = owner
        item.Values = data
        Return item
    End Function

    Public ReadOnly Property _ID As String
        Get
            Return Entry
        End Get
    End Property

    Public ReadOnly Property Type As Integer Implements IMessageItem2.Type
        Get
            Return CInt(Val(Fields.Item("Type").Value))
        End Get
    End Property

    Public ReadOnly Property Fields As Fields Implements IMessageItem2.Fields
        Get
            Return New Fields(Data)
        End Get
    End Property

    Public ReadOnly Property Attachments As Attachments
        Get
            Return New Attachments(Me)
        End Get
    End Property

    ''' <summary>The entry as an address item; Nothing for an entry that is not one.</summary>
    Public ReadOnly Property AddressItem As AddressItem
        Get
            Return TryCast(Me, AddressItem)
        End Get
    End Property
End Class

Public Class Fields
    Private ReadOnly Data As Dictionary(Of String, Object)

    Friend Sub New(ByVal data As Dictionary(Of String, Object))
        Me.Data = data
    End Sub

    Default Public ReadOnly Property Item(ByVal Name As String) As Field
        Get
            Return New Field(Data, Name)
        End Get
    End Property
End Class

Public Class Field
    Private ReadOnly Data As Dictionary(Of String, Object)
    Private ReadOnly Name As String

    Friend Sub New(ByVal data As Dictionary(Of String, Object), ByVal name As String)
        Me.Data = data
        Me.Name = name
    End Sub

    Public Property Value As Object
        Get
            Return If(Data.ContainsKey(Name), Data(Name), "")
        End Get
        Set(ByVal v As Object)
            Data(Name) = v
        End Set
    End Property
End Class

Public Class Attachments
    Private ReadOnly Owner As MessageItem2
    Private ReadOnly Names As String()

    Friend Sub New(ByVal owner As MessageItem2)
        Me.Owner = owner
        Names = CStr(owner.Fields.Item("Attachments").Value).Split({","c}, StringSplitOptions.RemoveEmptyEntries)
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return Names.Length
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Index As Integer) As Attachment
        Get
            Return New Attachment(Names(Index).Trim(), Owner.Fields.Item("FileName").Value & ".$" & Index.ToString("X2"), Owner.Parts & ".$" & Index.ToString("X2"))
        End Get
    End Property
End Class

Public Class Attachment
    Public ReadOnly Property FileName As String
    Public ReadOnly Property _Path As String
    ''' <summary>Where the file lies: at _Path, or packed away in a packed archive.</summary>
    Private ReadOnly Stored As String

    Friend Sub New(ByVal name As String, ByVal path As String, ByVal stored As String)
        FileName = name
        _Path = path
        Me.Stored = stored
    End Sub

    Public Sub CopyOut(ByVal Folder As String, ByVal Name As String)
        File.Copy(Stored, Folder & "\" & Name, True)
    End Sub
End Class

<StructLayout(LayoutKind.Sequential)>
Public Class FaxItem
    Inherits MessageItem2

    ''' <summary>Copies the item and its side files (item.*) into the archive, the side files where
    ''' that archive keeps them, and lists it there.</summary>
    Public Sub Copy(ByVal Target As Archive)
        Dim name As String = IO.Path.GetFileName(FilePath)
        File.Copy(FilePath, Target.Folder & "/" & name, True)
        For Each f As String In Directory.GetFiles(IO.Path.GetDirectoryName(Parts), name & "*")
            If f.StartsWith(Parts & ".") Then File.Copy(f, Target.Parts & "/" & IO.Path.GetFileName(f), True)
        Next
        File.AppendAllText(Target.Folder & "/archive.dat", name & vbLf)
    End Sub
End Class

<StructLayout(LayoutKind.Sequential)>
Public Class CalendarItem
    Inherits MessageItem2

    Public ReadOnly Property IsRecurring As Boolean
        Get
            Return Val(Fields.Item("IsRecurring").Value) <> 0
        End Get
    End Property

    Public ReadOnly Property LabelIndex As Integer
        Get
            Return CInt(Val(Fields.Item("LabelIndex").Value))
        End Get
    End Property

    ''' <summary>Minutes before the start.</summary>
    Public ReadOnly Property Reminder As Integer
        Get
            Return CInt(Val(Fields.Item("Reminder").Value))
        End Get
    End Property

    Public ReadOnly Property RecurrencePattern As RecurrencePattern
        Get
            Return New RecurrencePattern(Fields)
        End Get
    End Property
End Class

Public Class RecurrencePattern
    Private ReadOnly Fields As Fields

    Friend Sub New(ByVal fields As Fields)
        Me.Fields = fields
    End Sub

    Private Function Number(ByVal name As String) As Integer
        Return CInt(Val(Fields.Item(name).Value))
    End Function

    Public ReadOnly Property NoEndDate As Boolean
        Get
            Return Not TypeOf Fields.Item("EndDate").Value Is Date
        End Get
    End Property
    Public ReadOnly Property EndDate As Object
        Get
            Return Fields.Item("EndDate").Value
        End Get
    End Property
    Public ReadOnly Property RecurrenceType As Integer
        Get
            Return Number("RecurrenceType")
        End Get
    End Property
    Public ReadOnly Property RecurrenceSubType As Integer
        Get
            Return Number("RecurrenceSubType")
        End Get
    End Property
    Public ReadOnly Property Instance As Integer
        Get
            Return Number("Instance")
        End Get
    End Property
    Public ReadOnly Property DayOfWeek As Integer
        Get
            Return Number("DayOfWeek")
        End Get
    End Property
    Public ReadOnly Property MonthOfYear As Integer
        Get
            Return Number("MonthOfYear")
        End Get
    End Property
    Public ReadOnly Property DayOfMonth As Integer
        Get
            Return Number("DayOfMonth")
        End Get
    End Property
    Public ReadOnly Property Interval As Integer
        Get
            Return Number("Interval")
        End Get
    End Property
    Public ReadOnly Property DayOfWeekMask As Integer
        Get
            Return Number("DayOfWeekMask")
        End Get
    End Property
End Class

<StructLayout(LayoutKind.Sequential)>
Public Class AddressItem
    Inherits MessageItem2

    Public Function GetField(ByVal Name As String) As String
        Return CStr(Fields.Item(Name).Value)
    End Function

    Public ReadOnly Property StatusTime As Object
        Get
            Return Fields.Item("StatusTime").Value
        End Get
    End Property
    Public ReadOnly Property Birthday As Object
        Get
            Return Fields.Item("Birthday").Value
        End Get
    End Property
    Public ReadOnly Property Category As Integer
        Get
            Return CInt(Val(GetField("Category")))
        End Get
    End Property
    Public ReadOnly Property Title As String
        Get
            Return GetField("Title")
        End Get
    End Property
    Public ReadOnly Property FirstName As String
        Get
            Return GetField("FirstName")
        End Get
    End Property
    Public ReadOnly Property MiddleInitial As String
        Get
            Return GetField("MiddleInitial")
        End Get
    End Property
    Public ReadOnly Property LastName As String
        Get
            Return GetField("LastName")
        End Get
    End Property
    Public ReadOnly Property Company As String
        Get
            Return GetField("Company")
        End Get
    End Property
    Public ReadOnly Property Street As String
        Get
            Return GetField("Street")
        End Get
    End Property
    Public ReadOnly Property City As String
        Get
            Return GetField("City")
        End Get
    End Property
    Public ReadOnly Property State As String
        Get
            Return GetField("State")
        End Get
    End Property
    Public ReadOnly Property ZipCode As String
        Get
            Return GetField("ZipCode")
        End Get
    End Property
    Public ReadOnly Property Country As String
        Get
            Return GetField("Country")
        End Get
    End Property
    Public ReadOnly Property PhoneOffice As String
        Get
            Return GetField("PhoneOffice")
        End Get
    End Property
    Public ReadOnly Property PhonePrivate As String
        Get
            Return GetField("PhonePrivate")
        End Get
    End Property
    Public ReadOnly Property FaxNumber As String
        Get
            Return GetField("FaxNumber")
        End Get
    End Property
    Public ReadOnly Property AltFaxNumber As String
        Get
            Return GetField("AltFaxNumber")
        End Get
    End Property
    Public ReadOnly Property PhoneMobile As String
        Get
            Return GetField("PhoneMobile")
        End Get
    End Property
    Public ReadOnly Property EMail As String
        Get
            Return GetField("EMail")
        End Get
    End Property
    Public ReadOnly Property AltEMail As String
        Get
            Return GetField("AltEMail")
        End Get
    End Property
    Public ReadOnly Property WebSite As String
        Get
            Return GetField("WebSite")
        End Get
    End Property
    Public ReadOnly Property PDACategory As String
        Get
            Return GetField("PDACategory")
        End Get
    End Property
    Public ReadOnly Property Notes As String
        Get
            Return GetField("Notes")
        End Get
    End Property
End Class
