' Stand-in for Tobit David's COM library DvApi32: the application, the account and the archives.
' The David site is a folder on this machine, named by the environment variable DAVID_ROOT.
' Its files (README, "David stand-in"):
'   site.inf          ProductName, MajorVersion, SiteID, SiteEnvironment, SiteReg, Company
'   categories.txt    the address categories, one a line
'   archive\...       one folder an archive, with archive.inf (DisplayName, DisplayType, Packed)
'                     and archive.dat (the item files in order, one a line)
'   packed\...        a packed archive's side files, in the folders of its archive below "archive"
' The .inf and item files are "Name: value" lines; an item's body follows the first empty line.

Public Interface IApplication
    ReadOnly Property MajorVersion As Integer
    Function Logon(Optional ByVal Server As String = "", Optional ByVal User As String = "", Optional ByVal Password As String = "", Optional ByVal Reserved1 As String = "", Optional ByVal Reserved2 As String = "", Optional ByVal Auth As String = "") As Account
End Interface

Public Interface ISiteInformation
    ReadOnly Property SiteID As String
    ReadOnly Property SiteEnvironment As String
    ReadOnly Property SiteReg As String
    ReadOnly Property Company As String
End Interface

<ProgId("DVOBJAPILib.DvISEAPI")>
Public Class DvISEAPI
    Implements IApplication

    Public ReadOnly Property MajorVersion As Integer Implements IApplication.MajorVersion
        Get
            Return CInt(Val(Logon().Info("MajorVersion")))
        End Get
    End Property

    ''' <summary>The site folder is DAVID_ROOT; without it there is no David to log on to.</summary>
    Public Function Logon(Optional ByVal Server As String = "", Optional ByVal User As String = "", Optional ByVal Password As String = "", Optional ByVal Reserved1 As String = "", Optional ByVal Reserved2 As String = "", Optional ByVal Auth As String = "") As Account Implements IApplication.Logon
        Dim root As String = Environment.GetEnvironmentVariable("DAVID_ROOT")
        If String.IsNullOrEmpty(root) OrElse Not Directory.Exists(root) Then
            Throw New COMException("David Server nicht erreichbar")
        End If
        Return New Account(root.TrimEnd("/"c))
    End Function
End Class

Public Class Account
    Friend ReadOnly Root As String
    Friend ReadOnly Info As Dictionary(Of String, String)

    Friend Sub New(ByVal root As String)
        Me.Root = root
        Info = ReadInfo(root & "/site.inf")
    End Sub

    ''' <summary>The root as the server share that David reports: /a/b gives \\a\b.</summary>
    Public ReadOnly Property DavidRoot As String
        Get
            Return "\\" & Root.TrimStart("/"c).Replace("/", "\")
        End Get
    End Property

    Public ReadOnly Property ProductName As String
        Get
            Return Info("ProductName")
        End Get
    End Property

    Public ReadOnly Property SiteInformation As Object
        Get
            Return New SiteInformation(Info)
        End Get
    End Property

    Public ReadOnly Property GlobalAddressBook As AddressBook
        Get
            Return New AddressBook(ArchiveFromID(DavidRoot & "\archive"))
        End Get
    End Property

    ''' <summary>An id is DavidRoot\archive\..., in any case; a missing folder is an empty archive.</summary>
    Public Function ArchiveFromID(ByVal ID As String) As Archive
        Dim rel As String = ID.ToLowerInvariant()
        Dim prefix As String = (DavidRoot & "\archive").ToLowerInvariant()
        If rel.StartsWith(prefix) Then rel = rel.Substring(prefix.Length)
        Return New Archive(Me, rel.Trim("\"c))
    End Function

    Friend Shared Function ReadInfo(ByVal path As String) As Dictionary(Of String, String)
        Dim values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        If File.Exists(path) Then
            For Each line As String In File.ReadAllLines(path)
                If line.Contains(":") Then values(line.Substring(0, line.IndexOf(":"c)).Trim()) = line.Substring(line.IndexOf(":"c) + 1).Trim()
            Next
        End If
        Return values
    End Function

    ''' <summary>The lines of a list file that aren't empty; none without the file.</summary>
    Friend Shared Function ReadList(ByVal path As String) As List(Of String)
        Dim lines As New List(Of String)
        If File.Exists(path) Then
            For Each line As String In File.ReadAllLines(path)
                If line.Trim() <> "" Then lines.Add(line.Trim())
            Next
        End If
        Return lines
    End Function
End Class

Public Class SiteInformation
    Implements ISiteInformation
    Private ReadOnly Info As Dictionary(Of String, String)

    Friend Sub New(ByVal info As Dictionary(Of String, String))
        Me.Info = info
    End Sub

    Private Function Value(ByVal name As String) As String
        Dim v As String = Nothing
        Info.TryGetValue(name, v)
        Return If(v, "")
    End Function

    Public ReadOnly Property SiteID As String Implements ISiteInformation.SiteID
        Get
            Return Value("SiteID")
        End Get
    End Property
    Public ReadOnly Property SiteEnvironment As String Implements ISiteInformation.SiteEnvironment
        Get
            Return Value("SiteEnvironment")
        End Get
    End Property
    Public ReadOnly Property SiteReg As String Implements ISiteInformation.SiteReg
        Get
            Return Value("SiteReg")
        End Get
    End Property
    Public ReadOnly Property Company As String Implements ISiteInformation.Company
        Get
            Return Value("Company")
        End Get
    End Property
End Class

Public Class Archive
    Friend ReadOnly Owner As Account
    Private ReadOnly Rel As String

    Friend Sub New(ByVal owner As Account, ByVal rel As String)
        Me.Owner = owner
        Me.Rel = rel
    End Sub

    Friend ReadOnly Property Folder As String
        Get
            Return Owner.Root & "/archive" & If(Rel = "", "", "/" & Rel.Replace("\", "/"))
        End Get
    End Property

    ''' <summary>Where the items' side files lie: beside them, or for a packed archive in the same
    ''' folders below "packed" at the site's root.</summary>
    Friend ReadOnly Property Parts As String
        Get
            Return If(Packed, Owner.Root & "/packed" & Folder.Substring((Owner.Root & "/archive").Length), Folder)
        End Get
    End Property

    Friend ReadOnly Property ID As String
        Get
            Return Owner.DavidRoot & "\archive" & If(Rel = "", "", "\" & Rel)
        End Get
    End Property

    Private Function Info(ByVal name As String) As String
        Dim v As String = Nothing
        Account.ReadInfo(Folder & "/archive.inf").TryGetValue(name, v)
        Return If(v, "")
    End Function

    Public ReadOnly Property DisplayName As String
        Get
            Return Info("DisplayName")
        End Get
    End Property

    Public ReadOnly Property DisplayType As Integer
        Get
            Return CInt(Val(Info("DisplayType")))
        End Get
    End Property

    Public ReadOnly Property Packed As Boolean
        Get
            Return Val(Info("Packed")) <> 0
        End Get
    End Property

    ''' <summary>The id below "archive", such as user\00000001\in.</summary>
    Public ReadOnly Property FullPath As String
        Get
            Return Rel
        End Get
    End Property

    Public ReadOnly Property AllItems As MessageItems
        Get
            Return New MessageItems(Me)
        End Get
    End Property

    Public ReadOnly Property AddressBook As AddressBook
        Get
            Return New AddressBook(Me)
        End Get
    End Property

    Friend Function ItemFiles() As List(Of String)
        Return Account.ReadList(Folder & "/archive.dat")
    End Function

    Public Function GetArchiveEntryByID(ByVal ID As String) As MessageItem2
        Return MessageItem2.Load(Me, ID)
    End Function

    ''' <summary>"name{display}" makes the folder name below this archive, shown as display.</summary>
    Public Function CreateArchive(ByVal Spec As String) As Archive
        Dim name As String = Spec.Split("{"c)(0)
        Dim child As New Archive(Owner, If(Rel = "", "", Rel & "\") & name.ToLowerInvariant())
        Directory.CreateDirectory(child.Folder)
        File.WriteAllText(child.Folder & "/archive.inf", "DisplayName: " & Spec.Substring(name.Length).Trim("{"c, "}"c) & vbLf)
        Return child
    End Function

    Public Sub Delete(ByVal Recursive As Boolean)
        Directory.Delete(Folder, Recursive)
    End Sub
End Class

Public Class MessageItems
    Private ReadOnly Owner As Archive
    Private ReadOnly Names As List(Of String)

    Friend Sub New(ByVal owner As Archive)
        Me.Owner = owner
        Names = owner.ItemFiles()
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return Names.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Index As Integer) As MessageItem2
        Get
            Return MessageItem2.Load(Owner, Names(Index))
        End Get
    End Property
End Class

''' <summary>An archive's entries seen as address items, in the order of AllItems.</summary>
Public Class AddressBook
    Private ReadOnly Owner As Archive

    Friend Sub New(ByVal owner As Archive)
        Me.Owner = owner
    End Sub

    Default Public ReadOnly Property Item(ByVal Index As Integer) As MessageItem2
        Get
            Return Owner.AllItems.Item(Index)
        End Get
    End Property

    Public ReadOnly Property AddressCategories As AddressCategories
        Get
            Return New AddressCategories(Owner.Owner.Root & "/categories.txt")
        End Get
    End Property
End Class

Public Class AddressCategories
    Private ReadOnly Names As List(Of String)

    Friend Sub New(ByVal path As String)
        Names = Account.ReadList(path)
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return Names.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Index As Integer) As AddressCategory
        Get
            Return New AddressCategory(Names(Index))
        End Get
    End Property
End Class

Public Class AddressCategory
    Public ReadOnly Property Name As String

    Friend Sub New(ByVal name As String)
        Me.Name = name
    End Sub
End Class
