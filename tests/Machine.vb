Imports System.Reflection
Imports Microsoft.Win32

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A temporary working folder laid out as the stand-in Windows machine, as stubs/windows.sh lays
''' it out, and made the current folder while a test runs.
''' </summary>
Public Class Machine
    Implements IDisposable

    Public Const Hosts As String = "c:\windows\system32\drivers\etc\hosts"
    Public Const ProfileList As String = "Software\Microsoft\Windows NT\CurrentVersion\ProfileList"
    Friend Shared ReadOnly Property Forms As The_Web_Blocker.My.MyProject.MyForms = The_Web_Blocker.My.MyProject.Forms
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly before As String = Environment.CurrentDirectory

    Shared Sub New()
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Path.GetTempPath(), Path.GetRandomFileName()))
    End Sub

    ''' <summary>Lays out the folder with a profile and a ProfileList key for each user, and both services Running.</summary>
    Public Sub New(ParamArray users() As String)
        Dim program As String = AppDomain.CurrentDomain.BaseDirectory
        Directory.CreateDirectory(folder)
        Environment.CurrentDirectory = folder
        For Each file As String In Directory.GetFiles(Path.Combine(program, "lists")).Concat(Directory.GetFiles(program, "*.bat"))
            IO.File.Copy(file, If(file.EndsWith(".bat"), "", "lists\") & Path.GetFileName(file))
        Next
        File.WriteAllText(Hosts, "127.0.0.1 localhost" & vbCrLf)
        Directory.CreateDirectory("c:\users\public")
        Registry.LocalMachine.DeleteSubKeyTree(ProfileList, False)
        For index As Integer = 0 To users.Length - 1
            Registry.LocalMachine.CreateSubKey(ProfileList & "\S-1-5-21-" & (1001 + index)).SetValue("ProfileImagePath", "C:\Users\" & users(index))
        Next
        For Each profile As String In users.Concat({"Public", "Default", "Default User", "All Users"})
            Directory.CreateDirectory("C:\users/" & profile)
        Next
        Directory.CreateDirectory("services")
        File.WriteAllText("services/Web Blocker Service", "Running")
        File.WriteAllText("services/Web Blocker Service URL", "Running")
    End Sub

    ''' <summary>Shows a new Form2, which loads it, answering the load's message boxes.</summary>
    Friend Function Open(ParamArray buttons() As String) As The_Web_Blocker.Form2
        Dim form As The_Web_Blocker.Form2 = Forms.Form2
        Answer(AddressOf form.Show, buttons)
        Return form
    End Function

    ''' <summary>
    ''' Runs action, clicking the named button of each message box that it opens, in turn, and
    ''' gives the messages. A box beyond the buttons named gets its first button.
    ''' </summary>
    Public Shared Function Answer(ByVal action As Action, ParamArray buttons() As String) As List(Of String)
        Dim shown As New List(Of String)
        Dim answered As New HashSet(Of Form)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                For Each box As Form In Application.OpenForms.OfType(Of Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm" AndAlso answered.Add(f)).ToList()
                    shown.Add(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box))
                    Dim wanted As String = If(shown.Count <= buttons.Length, buttons(shown.Count - 1), Nothing)
                    box.Controls.OfType(Of Button)().First(Function(b) wanted Is Nothing OrElse b.Text = wanted).PerformClick()
                Next
            End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Dispose()
        End Try
        Return shown
    End Function

    ''' <summary>One tick of the service's 7-second timer.</summary>
    Public Shared Sub Tick()
        GetType(TWBService.TWBService).GetMethod("OnTimedEvent", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(New TWBService.TWBService, {Nothing})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each form As Form In Application.OpenForms.OfType(Of Form)().ToList()
            form.Dispose()
        Next
        Environment.CurrentDirectory = before
        Directory.Delete(folder, True)
    End Sub

End Class
