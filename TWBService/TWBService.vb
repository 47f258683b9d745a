Imports System.IO
Imports System.ServiceProcess
Imports System.Threading


Public Class TWBService

    ''' <summary>
    ''' Holds the only reference to the repeating timer; a System.Threading.Timer with no live
    ''' reference can be garbage collected and stop firing.
    ''' </summary>
    Private otimer As Timer

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    'This method starts the service.
    Protected Overrides Sub OnStart(ByVal args() As String)
        ' Set up a timer to trigger every seven seconds.  
        Dim callback As TimerCallback = _
        New TimerCallback(AddressOf Me.OnTimedEvent)
        ' The first tick comes 7000 ms after start and then every 7000 ms, on a thread pool thread
        ' rather than the service's own thread, so the tick code runs apart from OnStart and
        ' OnStop.
        otimer = New Timer(callback, Nothing, 7000, 7000)

    End Sub

    ''' <summary>
    ''' Each tick reads marker files for the signed-in user and moves that user through a two-tick
    ''' cycle: changeon alone, then changeon plus changeon1, then changeoff. Each step copies that
    ''' user's list file over the system hosts file.
    ''' </summary>
    Private Sub OnTimedEvent(ByVal state As Object)

        ' A file that is locked or in use ends this tick only. The markers stay as they were, so
        ' the next tick tries the same copy again.
        Try
            ' Picks which install root the lists folder sits under. The two branches are identical
            ' apart from the root path, so any change to one must be made to the other.
            If Directory.Exists("c:\program files (x86)\solravo studios") = True Then
                Dim accountName As String = ""
                Dim query As String = "select * from Win32_ComputerSystem"
                ' Win32_ComputerSystem gives one object per machine; only the first is read, and
                ' its UserName is the console user as DOMAIN\name.
                Using search As New System.Management.ManagementObjectSearcher(query), found As System.Management.ManagementObjectCollection = search.Get()
                    For Each mob As System.Management.ManagementObject In found
                        ' When no one is signed in, UserName comes back as Nothing. In Visual
                        ' Basic, Nothing compares equal to "", so the check below skips the whole
                        ' tick.
                        accountName = mob("username")
                        Exit For
                    Next
                End Using
                If accountName <> "" Then
                    Dim i As Integer = accountName.LastIndexOf("\")
                    ' Strips the domain part. For "PC01\alice", LastIndexOf gives 4 and
                    ' Substring(5) gives "alice". A name with no backslash gives -1, so
                    ' Substring(0) keeps the whole name.
                    Dim userfolder As String = accountName.Substring(i + 1)
                    ' First tick of a change: changeon is set and changeon1 is not yet. The user's
                    ' marker files are named by appending a suffix to the user name, such as
                    ' alicechangeon beside the list file alice.
                    If File.Exists("c:\program files (x86)\solravo studios\web blocker\lists\" & userfolder & "changeon") And Not File.Exists("c:\program files (x86)\solravo studios\web blocker\lists\" & userfolder & "changeon1") Then
                        ' The file named exactly after the user holds the hosts content for that
                        ' user. The copy only happens when a system hosts file already exists, and
                        ' it overwrites that file.
                        If File.Exists("c:\program files (x86)\solravo studios\web blocker\lists\" & userfolder) Then
                            If File.Exists("c:\windows\system32\drivers\etc\hosts") Then
                                File.Copy("c:\program files (x86)\solravo studios\web blocker\lists\" & userfolder, "c:\windows\system32\drivers\etc\hosts", True)
                            End If
                        End If
                        ' The proxy list is copied only on this first tick; the second tick below
                        ' leaves the proxy file alone.
                        If File.Exists("c:\program files (x86)\solravo studios\web blocker\lists\" & userfolder & "proxy") Then
                            File.Copy("c:\program files (x86)\solravo studios\web blocker\lists\" & userfolder & "proxy", "c:\windows\system32\drivers\etc\proxy", True)
                        End If
                        ' The lists folder has a file literally named userfolder, with one user
                        ' name per line. It is read here to flag every other listed user for a
                        ' change.
                        If File.Exists("c:\program files (x86)\solravo studios\web blocker\lists\userfolder") Then
                            Using objReader As New System.IO.StreamReader("c:\program files (x86)\solravo studios\web blocker\lists\userfolder")
                                Do While objReader.Peek() <> -1
                                    Dim files As String = objReader.ReadLine()
                                    ' Blank lines, the current user and the two shared profile
                                    ' names are passed over. Because And does not short-circuit,
                                    ' all four comparisons run on each line.
                                    If files <> "" And files <> userfolder And files <> "All Users" And files <> "Default Users" Then
                                        ' A user who already has a changeon marker is left as is.
                                        ' Otherwise any changeoff marker is removed, which
                                        ' File.Delete permits when the file is absent, and a fresh
                                        ' empty changeon is created, so that user's list is
                                        ' applied at their next sign-in.
                                        If Not File.Exists("c:\program files (x86)\solravo studios\web blocker\lists\" & files & "changeon") Then
                                            File.Delete("c:\program files (x86)\solravo studios\web blocker\lists\" & files & "changeoff")
                                            Dim otherMarker As System.IO.StreamWriter
                                            otherMarker = File.CreateText("c:\program files (x86)\solravo studios\web blocker\lists\" & files & "changeon")
                                            otherMarker.Close()
                                        End If
                                    End If
                                Loop
                            End Using
                        End If
                        ' Writing changeon1 last means a tick that fails partway leaves only
                        ' changeon, so the whole first step repeats on the next tick.
                        Dim markerFile As System.IO.StreamWriter
                        markerFile = File.CreateText("c:\program files (x86)\solravo studios\web blocker\lists\" & userfolder & "changeon1")
                        markerFile.Close()
                    ElseIf File.Exists("c:\program files (x86)\solravo studios\web blocker\lists\" & userfolder & "changeon1") And File.Exists("c:\program files (x86)\solravo studios\web blocker\lists\" & userfolder & "changeon") Then
                        If File.Exists("c:\program files (x86)\solravo studios\web blocker\lists\" & userfolder) Then
                            If File.Exists("c:\windows\system32\drivers\etc\hosts") Then
                                File.Copy("c:\program files (x86)\solravo studios\web blocker\lists\" & userfolder, "c:\windows\system32\drivers\etc\hosts", True)
                            End If
                        End If
                        If File.Exists("c:\program files (x86)\solravo studios\web blocker\lists\userfolder") Then
                            Using objReader As New System.IO.StreamReader("c:\program files (x86)\solravo studios\web blocker\lists\userfolder")
                                Do While objReader.Peek() <> -1
                                    Dim files As String = objReader.ReadLine()
                                    If files <> "" And files <> userfolder And files <> "All Users" And files <> "Default Users" Then
                                        If Not File.Exists("c:\program files (x86)\solravo studios\web blocker\lists\" & files & "changeon") Then
                                            File.Delete("c:\program files (x86)\solravo studios\web blocker\lists\" & files & "changeoff")
                                            Dim otherMarker As System.IO.StreamWriter
                                            otherMarker = File.CreateText("c:\program files (x86)\solravo studios\web blocker\lists\" & files & "changeon")
                                            otherMarker.Close()
                                        End If
                                    End If
                                Loop
                            End Using
                        End If
                        ' Both markers are removed before changeoff is written. After that,
                        ' neither condition above matches, so later ticks do nothing for this user
                        ' until a new changeon appears.
                        If File.Exists("c:\program files (x86)\solravo studios\web blocker\lists\" & userfolder & "changeon") Then
                            File.Delete("c:\program files (x86)\solravo studios\web blocker\lists\" & userfolder & "changeon")
                        End If
                        If File.Exists("c:\program files (x86)\solravo studios\web blocker\lists\" & userfolder & "changeon1") Then
                            File.Delete("c:\program files (x86)\solravo studios\web blocker\lists\" & userfolder & "changeon1")
                        End If
                        ' The empty changeoff file is the finished state. Other users' changeoff
                        ' markers are deleted when they are flagged again in the loops above.
                        Dim markerFile As System.IO.StreamWriter
                        markerFile = File.CreateText("c:\program files (x86)\solravo studios\web blocker\lists\" & userfolder & "changeoff")
                        markerFile.Close()
                    End If
                    ' Runs on every tick, whatever the marker state. An existing but empty proxy
                    ' file is refilled from the user's proxy list; a missing proxy file is not
                    ' created here.
                    If File.Exists("c:\windows\system32\drivers\etc\proxy") Then
                        Dim info As IO.FileInfo = My.Computer.FileSystem.GetFileInfo("c:\windows\system32\drivers\etc\proxy")
                        ' Only zero length triggers the refill; a proxy file with any content,
                        ' even different content, is left unchanged.
                        If info.Length = 0 Then
                            If File.Exists("c:\program files (x86)\solravo studios\web blocker\lists\" & userfolder & "proxy") Then
                                File.Copy("c:\program files (x86)\solravo studios\web blocker\lists\" & userfolder & "proxy", "c:\windows\system32\drivers\etc\proxy", True)
                            End If
                        End If
                    End If
                End If
            Else
                ' Same account lookup as in the other branch, done here for the plain Program
                ' Files root.
                Dim accountName As String = ""
                Dim query As String = "select * from Win32_ComputerSystem"
                Using search As New System.Management.ManagementObjectSearcher(query), found As System.Management.ManagementObjectCollection = search.Get()
                    For Each mob As System.Management.ManagementObject In found
                        accountName = mob("username")
                        Exit For
                    Next
                End Using
                If accountName <> "" Then
                    Dim i As Integer = accountName.LastIndexOf("\")
                    Dim userfolder As String = accountName.Substring(i + 1)
                    ' Mirror of the first-tick step under the Program Files root. The marker names
                    ' and their order match the other branch, so both roots follow the same cycle.
                    If File.Exists("c:\program files\solravo studios\web blocker\lists\" & userfolder & "changeon") And Not File.Exists("c:\program files\solravo studios\web blocker\lists\" & userfolder & "changeon1") Then
                        If File.Exists("c:\program files\solravo studios\web blocker\lists\" & userfolder) Then
                            If File.Exists("c:\windows\system32\drivers\etc\hosts") Then
                                File.Copy("c:\program files\solravo studios\web blocker\lists\" & userfolder, "c:\windows\system32\drivers\etc\hosts", True)
                            End If
                        End If
                        If File.Exists("c:\program files\solravo studios\web blocker\lists\" & userfolder & "proxy") Then
                            File.Copy("c:\program files\solravo studios\web blocker\lists\" & userfolder & "proxy", "c:\windows\system32\drivers\etc\proxy", True)
                        End If
                        ' The same userfolder listing is read from this root, with the same four
                        ' exclusions.
                        If File.Exists("c:\program files\solravo studios\web blocker\lists\userfolder") Then
                            Using objReader As New System.IO.StreamReader("c:\program files\solravo studios\web blocker\lists\userfolder")
                                Do While objReader.Peek() <> -1
                                    Dim files As String = objReader.ReadLine()
                                    If files <> "" And files <> userfolder And files <> "All Users" And files <> "Default Users" Then
                                        If Not File.Exists("c:\program files\solravo studios\web blocker\lists\" & files & "changeon") Then
                                            File.Delete("c:\program files\solravo studios\web blocker\lists\" & files & "changeoff")
                                            Dim otherMarker As System.IO.StreamWriter
                                            otherMarker = File.CreateText("c:\program files\solravo studios\web blocker\lists\" & files & "changeon")
                                            otherMarker.Close()
                                        End If
                                    End If
                                Loop
                            End Using
                        End If
                        ' As in the other root, changeon1 is written only after the copies and
                        ' flagging succeed.
                        Dim markerFile As System.IO.StreamWriter
                        markerFile = File.CreateText("c:\program files\solravo studios\web blocker\lists\" & userfolder & "changeon1")
                        markerFile.Close()
                    ElseIf File.Exists("c:\program files\solravo studios\web blocker\lists\" & userfolder & "changeon1") And File.Exists("c:\program files\solravo studios\web blocker\lists\" & userfolder & "changeon") Then
                        If File.Exists("c:\program files\solravo studios\web blocker\lists\" & userfolder) Then
                            If File.Exists("c:\windows\system32\drivers\etc\hosts") Then
                                File.Copy("c:\program files\solravo studios\web blocker\lists\" & userfolder, "c:\windows\system32\drivers\etc\hosts", True)
                            End If
                        End If
                        If File.Exists("c:\program files\solravo studios\web blocker\lists\userfolder") Then
                            Using objReader As New System.IO.StreamReader("c:\program files\solravo studios\web blocker\lists\userfolder")
                                Do While objReader.Peek() <> -1
                                    Dim files As String = objReader.ReadLine()
                                    If files <> "" And files <> userfolder And files <> "All Users" And files <> "Default Users" Then
                                        If Not File.Exists("c:\program files\solravo studios\web blocker\lists\" & files & "changeon") Then
                                            File.Delete("c:\program files\solravo studios\web blocker\lists\" & files & "changeoff")
                                            Dim otherMarker As System.IO.StreamWriter
                                            otherMarker = File.CreateText("c:\program files\solravo studios\web blocker\lists\" & files & "changeon")
                                            otherMarker.Close()
                                        End If
                                    End If
                                Loop
                            End Using
                        End If
                        ' The existence checks keep the deletes in step with the other branch; the
                        ' outer condition has already confirmed that both files exist.
                        If File.Exists("c:\program files\solravo studios\web blocker\lists\" & userfolder & "changeon") Then
                            File.Delete("c:\program files\solravo studios\web blocker\lists\" & userfolder & "changeon")
                        End If
                        If File.Exists("c:\program files\solravo studios\web blocker\lists\" & userfolder & "changeon1") Then
                            File.Delete("c:\program files\solravo studios\web blocker\lists\" & userfolder & "changeon1")
                        End If
                        ' The changeoff marker ends the cycle for this user under this root.
                        Dim markerFile As System.IO.StreamWriter
                        markerFile = File.CreateText("c:\program files\solravo studios\web blocker\lists\" & userfolder & "changeoff")
                        markerFile.Close()
                    End If
                    ' The same empty-proxy refill, using this root's proxy list for the current
                    ' user.
                    If File.Exists("c:\windows\system32\drivers\etc\proxy") Then
                        Dim info As IO.FileInfo = My.Computer.FileSystem.GetFileInfo("c:\windows\system32\drivers\etc\proxy")
                        If info.Length = 0 Then
                            If File.Exists("c:\program files\solravo studios\web blocker\lists\" & userfolder & "proxy") Then
                                File.Copy("c:\program files\solravo studios\web blocker\lists\" & userfolder & "proxy", "c:\windows\system32\drivers\etc\proxy", True)
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As IOException
        End Try
    End Sub

    'This method stops the service.
    Protected Overrides Sub OnStop()

    End Sub

End Class
