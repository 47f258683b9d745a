''' <summary>
''' Runs the service's timer tick by hand for each lists folder it may use; creating the (x86)
''' parent folder makes it pick the second. While the user's list is held open unshared, a tick
''' leaves hosts unchanged and adds no changeon1. The next tick copies the list over hosts and the
''' user's proxy file to etc\proxy, turns bob's changeoff into changeon, skips All Users and adds
''' changeon1. A third swaps changeon for changeoff, and a later tick rewrites an emptied proxy
''' file.
''' </summary>
Public Class ServiceTests

    <Theory>
    <InlineData("c:\program files\solravo studios\web blocker\lists\")>
    <InlineData("c:\program files (x86)\solravo studios\web blocker\lists\")>
    Public Sub TickCopiesTheUsersListOverHostsThenMarksItDone(ByVal lists As String)
        Using New Machine()
            If lists.Contains("(x86)") Then Directory.CreateDirectory("c:\program files (x86)\solravo studios")
            Dim user As String = Environment.UserName
            Const Proxy As String = "c:\windows\system32\drivers\etc\proxy"
            File.WriteAllText(lists & user, "203.0.113.10 example.com" & vbCrLf)
            File.WriteAllText(lists & user & "proxy", "script")
            File.WriteAllLines(lists & "userfolder", {user, "bob", "All Users"})
            File.WriteAllText(lists & "bobchangeoff", "")
            File.WriteAllText(lists & user & "changeon", "")

            Using File.Open(lists & user, FileMode.Open, FileAccess.Read, FileShare.None)
                Machine.Tick()
            End Using
            Assert.Equal("127.0.0.1 localhost" & vbCrLf, File.ReadAllText(Machine.Hosts))
            Assert.False(File.Exists(lists & user & "changeon1"))

            Machine.Tick()
            Assert.Equal("203.0.113.10 example.com" & vbCrLf, File.ReadAllText(Machine.Hosts))
            Assert.Equal("script", File.ReadAllText(Proxy))
            Assert.True(File.Exists(lists & "bobchangeon"))
            Assert.False(File.Exists(lists & "bobchangeoff"))
            Assert.False(File.Exists(lists & "All Userschangeon"))
            Assert.True(File.Exists(lists & user & "changeon1"))

            Machine.Tick()
            Assert.True(File.Exists(lists & user & "changeoff"))
            Assert.False(File.Exists(lists & user & "changeon"))
            Assert.False(File.Exists(lists & user & "changeon1"))

            File.WriteAllText(Proxy, "")
            Machine.Tick()
            Assert.Equal("script", File.ReadAllText(Proxy))
        End Using
    End Sub

End Class
