Imports System.Reflection
Imports System.Text
Imports Microsoft.Win32

''' <summary>
''' Each test gets a fresh copy of the sample David site from stubs/, its own working folder (the
''' program's .\ paths) and an empty Kerio folder, all in a temporary folder, and reaches the
''' program's forms as the program joins them: the My.Forms default instances.
''' </summary>
<Collection("Program")>
Public MustInherit Class ProgramTest
    Implements IDisposable

    ''' <summary>
    ''' Four levels up from the test binary's folder. It holds the sample site and tiff2pdf.exe.
    ''' </summary>
    Protected Shared ReadOnly Stubs As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs"))
    ''' <summary>
    ''' xUnit builds a new instance for each test, and the GUID in "N" form (32 hex digits) gives
    ''' each test its own tree below /tmp/dv2kerio-tests.
    ''' </summary>
    Protected ReadOnly Root As String = "/tmp/dv2kerio-tests/" & Guid.NewGuid.ToString("N")
    Protected ReadOnly Site As String = Root & "/david"
    Protected ReadOnly Work As String = Root & "/work"
    Protected ReadOnly Kerio As String = Root & "/kerio"
    ''' <summary>The ANSI code page of the program's own files (Windows-1252).</summary>
    Protected Shared ReadOnly Ansi As Encoding = Encoding.GetEncoding(1252)
    ''' <summary>
    ''' Field initialisers run before the constructor body, so this captures the directory before
    ''' the constructor changes it to Work.
    ''' </summary>
    Private ReadOnly OldDir As String = Environment.CurrentDirectory

    Shared Sub New()
        ' Runs once, before any Registry access in the tests. Mono then keeps its registry in one
        ' folder outside every Root, which is why the constructor deletes the keys a test may have
        ' left.
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", "/tmp/dv2kerio-tests/registry")
    End Sub

    Public Sub New()
        CopyFolder(Stubs & "/site", Site)
        Directory.CreateDirectory(Work & "/tmp")
        Directory.CreateDirectory(Work & "/log")
        Directory.CreateDirectory(Kerio & "/store/mail")
        ' The program finds the site through DAVID_ROOT; StartWithoutDavidAborts deletes that
        ' folder to make the lookup fail.
        Environment.SetEnvironmentVariable("DAVID_ROOT", Site)
        Environment.CurrentDirectory = Work
        ' With False as the second argument, a key that does not exist raises no error.
        Registry.LocalMachine.DeleteSubKeyTree("Software\Kerio", False)
        Registry.ClassesRoot.DeleteSubKeyTree("Wordpad.Document.1", False)
        ' The cfg and log folders beside the program binary are shared by all tests. They are
        ' removed so that OptionsComeFromTheIni can prove that Debug creates the log folder.
        For Each folder As String In {"cfg", "log"}
            If Directory.Exists(Application.StartupPath & "/" & folder) Then Directory.Delete(Application.StartupPath & "/" & folder, True)
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Global.dv2kerio.FileSystem.FileClose()
        ' Assigning Nothing to a My.Forms default instance disposes that form, and the next access
        ' creates a new one. Each test therefore starts with fresh forms, and the "Program"
        ' collection keeps such tests from running at the same time.
        Global.dv2kerio.My.MyProject.Forms.Match = Nothing
        Global.dv2kerio.My.MyProject.Forms.License = Nothing
        Global.dv2kerio.My.MyProject.Forms.dv2kerio = Nothing
        ' Lets messages of the disposed forms be handled before their files are deleted.
        Application.DoEvents()
        ' The current directory is restored first because Work lies inside Root, which the next
        ' line deletes recursively.
        Environment.CurrentDirectory = OldDir
        Directory.Delete(Root, True)
    End Sub

    ''' <summary>
    ''' Copies files and subfolders recursively. File.Copy does not overwrite, so the target is
    ''' expected to be new.
    ''' </summary>
    Protected Shared Sub CopyFolder(ByVal source As String, ByVal target As String)
        Directory.CreateDirectory(target)
        For Each f As String In Directory.GetFiles(source)
            File.Copy(f, target & "/" & Path.GetFileName(f))
        Next
        For Each d As String In Directory.GetDirectories(source)
            CopyFolder(d, target & "/" & Path.GetFileName(d))
        Next
    End Sub

    ''' <summary>The program's main form, its default instance.</summary>
    Protected ReadOnly Property Form As Global.dv2kerio.dv2kerio
        Get
            Return Global.dv2kerio.My.MyProject.Forms.dv2kerio
        End Get
    End Property

    Protected ReadOnly Property License As Global.dv2kerio.License
        Get
            Return Global.dv2kerio.My.MyProject.Forms.License
        End Get
    End Property

    Protected ReadOnly Property Match As Global.dv2kerio.Match
        Get
            Return Global.dv2kerio.My.MyProject.Forms.Match
        End Get
    End Property

    ''' <summary>Starts the program: showing the main form runs its Load, with AutoKonfig.</summary>
    Protected Function Start(ByVal ParamArray ini As String()) As Global.dv2kerio.dv2kerio
        ' Without lines, an ini already in Work is kept, as when Restart follows a hand-written
        ' ini.
        If ini.Length > 0 Then File.WriteAllLines(Work & "/dv2kerio.ini", ini)
        ' Showing the default instance creates it if needed and raises Load; DoEvents lets queued
        ' messages run before the test reads the controls.
        Form.Show()
        Application.DoEvents()
        Return Form
    End Function

    ''' <summary>A Kerio installation in Mono's registry, with mailserver.cfg and users.cfg.</summary>
    Protected Sub InstallKerio(ByVal mailserverCfg As String, Optional ByVal usersCfg As String = Nothing)
        Registry.LocalMachine.CreateSubKey("Software\Kerio\Mailserver").SetValue("InstallPath", Kerio)
        ' "@STORE@" in the config becomes the store folder below Kerio. users.cfg is written only
        ' when given.
        File.WriteAllText(Kerio & "/mailserver.cfg", mailserverCfg.Replace("@STORE@", Kerio & "/store"))
        If usersCfg IsNot Nothing Then File.WriteAllText(Kerio & "/users.cfg", usersCfg)
    End Sub

    ''' <summary>
    ''' publicPerDomain "1" is the default. StartFindsKerioThroughTheRegistry passes "0" and then
    ''' finds CheckBox231 ticked.
    ''' </summary>
    Protected Shared Function KerioCfg(ByVal domain As String, Optional ByVal publicPerDomain As String = "1") As String
        Return "<config>" & vbLf &
               "<table name=""Directories"">" & vbLf & "  <variable name=""StoreDir"">" & "@STORE@" & "</variable>" & vbLf & "</table>" & vbLf &
               "<table name=""Domain"">" & vbLf & "  <variable name=""Domain"">" & domain & "</variable>" & vbLf & "</table>" & vbLf &
               "<table name=""Misc"">" & vbLf & "  <variable name=""PublicFoldersPerDomain"">" & publicPerDomain & "</variable>" & vbLf & "</table>" & vbLf &
               "<table name=""Administration"">" & vbLf & "  <variable name=""BuiltInAdminEnabled"">0</variable>" & vbLf & "  <variable name=""AdminPort"">4040</variable>" & vbLf & "</table>" & vbLf &
               "<list name=""Pop3"">" & vbLf & "  <listitem>old pop3</listitem>" & vbLf & "</list>" & vbLf &
               "<list name=""Domain"">" & vbLf & "  <listitem>old domain</listitem>" & vbLf & "</list>" & vbLf &
               "<list name=""Scheduler"">" & vbLf & "  <listitem>old task</listitem>" & vbLf & "</list>" & vbLf &
               "<table name=""Relay"">" & vbLf & "  <variable name=""ServerName"">old.relay</variable>" & vbLf & "</table>" & vbLf &
               "<table name=""Other"">" & vbLf & "  <variable name=""Kept"">1</variable>" & vbLf & "</table>" & vbLf &
               "</config>" & vbLf
    End Function

    ''' <summary>Calls a method of the main form that the program keeps private.</summary>
    Protected Function Run(ByVal name As String, ByVal ParamArray args As Object()) As Object
        Return RunOn(Form, name, args)
    End Function

    Protected Shared Function RunOn(ByVal target As Object, ByVal name As String, ByVal ParamArray args As Object()) As Object
        Try
            ' Finds the first public or non-public instance method of that name. An unknown name
            ' gives Nothing and a NullReferenceException; overloads of the name make GetMethod
            ' throw.
            Return target.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(target, args)
        Catch ex As TargetInvocationException
            ' Invoke wraps what the method throws. Rethrowing the inner exception makes a failing
            ' test report the program's own exception type.
            Throw ex.InnerException
        End Try
    End Function

    ''' <summary>Ends the program's forms, as a new start of the program would find them.</summary>
    Protected Sub Restart()
        ' Only the main form and License are disposed; Start then creates and loads a new main
        ' form, which rereads dv2kerio.ini.
        Global.dv2kerio.My.MyProject.Forms.License = Nothing
        Global.dv2kerio.My.MyProject.Forms.dv2kerio = Nothing
        Start()
    End Sub

    Protected ReadOnly Property Ini As String
        Get
            Return File.ReadAllText(Work & "/dv2kerio.ini")
        End Get
    End Property

    Protected Function Member(ByVal name As String) As Object
        ' Looks for a field first, then a non-public instance property. A name that is neither
        ' gives a NullReferenceException.
        Dim f = GetType(Global.dv2kerio.dv2kerio).GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
        If f Is Nothing Then Return GetType(Global.dv2kerio.dv2kerio).GetProperty(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(Form)
        Return f.GetValue(Form)
    End Function

    Protected Sub SetMember(ByVal name As String, ByVal value As Object)
        ' Fields only: unlike Member, a property name gives a NullReferenceException here.
        GetType(Global.dv2kerio.dv2kerio).GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).SetValue(Form, value)
    End Sub

    Protected ReadOnly Property Log As String
        Get
            Return Form.RichTextBox501.Text
        End Get
    End Property

    ''' <summary>The id of an archive path below the site, as the program builds it.</summary>
    Protected ReadOnly Property DvRoot As String
        Get
            ' For example, a Site of "/tmp/dv2kerio-tests/abc/david" becomes
            ' "\\tmp\dv2kerio-tests\abc\david".
            Return "\\" & Site.TrimStart("/"c).Replace("/", "\")
        End Get
    End Property

    ''' <summary>A record of David's binary files: text in Windows-1252, padded with NULs.</summary>
    Protected Shared Function Record(ByVal size As Integer, ByVal ParamArray parts As String()) As Byte()
        ' The array starts as all NUL bytes, and the text is copied into its front. Record(8,
        ' "ab", "c") gives three text bytes and five NULs; text longer than size makes Array.Copy
        ' throw.
        Dim data(size - 1) As Byte
        Dim bytes As Byte() = Encoding.GetEncoding(1252).GetBytes(String.Concat(parts))
        Array.Copy(bytes, data, bytes.Length)
        Return data
    End Function

    ''' <summary>Waits for the program's background scan, letting its events reach the form.</summary>
    Protected Sub WaitForScan()
        Dim worker = CType(Member("bgwScan"), ComponentModel.BackgroundWorker)
        ' Polls every 10 ms for at most 30 seconds. On timeout it returns without failing, and the
        ' test's own asserts then show the state.
        Dim deadline As Date = Now.AddSeconds(30)
        Do While worker.IsBusy AndAlso Now < deadline
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        ' Handles messages still queued when the loop ends, such as the scan's last events on the
        ' form.
        Application.DoEvents()
    End Sub
End Class
