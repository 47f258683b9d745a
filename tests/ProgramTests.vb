Imports The_Web_Blocker

''' <summary>
''' Each test builds a fresh Machine and opens Form2. It then checks the results through the files
''' under lists, hosts, the Firefox prefs and the Chrome shortcut rather than through the form's
''' internal state.
''' </summary>
Public Class ProgramTests

    ''' <summary>
    ''' Firefox prefs lines that point automatic proxy config at etc\proxy; filter on must append
    ''' exactly these and filter off must strip them.
    ''' </summary>
    Private Shared ReadOnly FirefoxLines As String() = {
        "user_pref(""network.proxy.autoconfig_url"", ""file:///C:/Windows/system32/drivers/etc/proxy"");",
        "user_pref(""network.proxy.type"", 2);"}
    ''' <summary>
    ''' Replacing p1 with p2 or p3 gives sibling Firefox profiles under the same Profiles folder,
    ''' for the test that needs several.
    ''' </summary>
    Private Const Profile As String = "C:\Documents and Settings\alice\Application Data\Mozilla\Firefox\Profiles\/p1"
    Private Const Shortcut As String = "c:\users\alice\desktop\Google Chrome.lnk"

    Private Shared Function Entries(ParamArray sites() As String) As String()
        Return sites.SelectMany(Function(site) {"203.0.113.10 " & site, "203.0.113.10 www." & site}).ToArray()
    End Function

    Private Shared Function Shown(ByVal list As ListBox) As String()
        Return list.Items.Cast(Of String)().ToArray()
    End Function

    ''' <summary>Lays out alice's Firefox profile and Chrome shortcut, then opens Form2 on alice.</summary>
    Private Shared Function OpenWithBrowsers(ByVal machine As Machine, ByVal prefs As IEnumerable(Of String), ByVal link As String()) As Form2
        ' The profile folder must exist before prefs.js can be written into it.
        Directory.CreateDirectory(Profile)
        File.WriteAllLines(Profile & "\prefs.js", prefs)
        ' An empty link array still creates the shortcut file, just with no Arguments= line.
        File.WriteAllLines(Shortcut, link)
        ' No buttons named, so each box the load opens gets its first button.
        Dim form As Form2 = machine.Open()
        ' Selecting after the load lets Form2 fill alice's controls from the files just written.
        form.ListBox1.SelectedItem = "alice"
        Return form
    End Function

    <Fact>
    Public Sub LoadListsUsersInstallsServicesAndPreparesFiles()
        Using machine As New Machine("alice", "bob")
            Directory.Delete("services", True)
            ' Folders for both security products; their forms' OK buttons are clicked below, and
            ' the reload at the end must not show those forms again.
            Directory.CreateDirectory("c:\program files\trend micro")
            Directory.CreateDirectory("c:\program files\mcafee")
            File.WriteAllLines("lists\alice", Entries("example.com"))

            ' Two OK answers for the load's first boxes; any later box gets its first button.
            Dim form As Form2 = machine.Open("OK", "OK")
            Assert.Equal("All Users", Shown(form.ListBox1).Last())
            ' The order of the real users isn't fixed, so they are sorted before comparing.
            Assert.Equal({"alice", "bob"}, Shown(form.ListBox1).Take(2).OrderBy(Function(u) u))
            ' Blank lines are dropped, and All Users must not appear in userfolder.
            Assert.Equal({"alice", "bob"}, File.ReadAllLines("lists\userfolder").Where(Function(u) u <> "").OrderBy(Function(u) u))
            Dim sid As String() = File.ReadAllLines("lists\sid")
            ' lists\sid alternates a name line and a SID line: indexes 0 and 1 give "alice
            ' s-1-5-21-1001", 2 and 3 give bob's, with the SID lowercased so its letter case is
            ' not checked.
            Assert.Equal({"alice s-1-5-21-1001", "bob s-1-5-21-1002"}, {0, 2}.Select(Function(i) sid(i) & " " & sid(i + 1).ToLower()).OrderBy(Function(p) p))
            ' The load copies hosts to hostsbak beside it.
            Assert.Equal(File.ReadAllText(Machine.Hosts), File.ReadAllText(Machine.Hosts & "bak"))
            Assert.Equal(Entries("example.com"), File.ReadAllLines("lists\alice"))
            ' A user with no list gets an empty one.
            Assert.Equal("", File.ReadAllText("lists\bob"))
            Assert.Equal("Running", File.ReadAllText("services/Web Blocker Service"))
            Assert.Equal("Running", File.ReadAllText("services/Web Blocker Service URL"))
            ' Clicking each OK leaves the trend and mcafee markers.
            Machine.Forms.Form28.Button1.PerformClick()
            Machine.Forms.Form29.Button1.PerformClick()
            Assert.True(File.Exists("lists\trend"))
            Assert.True(File.Exists("lists\mcafee"))

            ' After hosts changes and proxy12 is removed, a second load must still raise no box,
            ' keep hostsbak from the first load and list no user twice.
            File.WriteAllText(Machine.Hosts, "changed")
            File.Delete("lists\proxy12")
            ' Disposing lets My.Forms hand Open a new Form2 instead of the one already shown.
            form.Dispose()
            Assert.Empty(Machine.Answer(Sub() form = machine.Open()))
            ' Two users plus All Users, none doubled.
            Assert.Equal(3, form.ListBox1.Items.Count)
            Assert.NotEqual("changed", File.ReadAllText(Machine.Hosts & "bak"))
            Assert.DoesNotContain(Application.OpenForms.OfType(Of Form)(), Function(f) TypeOf f Is Form28 OrElse TypeOf f Is Form29)
        End Using
    End Sub

    <Fact>
    Public Sub SelectingAUserShowsTheirListAndFilter()
        Using machine As New Machine("alice", "bob")
            File.WriteAllLines("lists\alice", Entries("example.com", "example.com", "other.org"))
            ' Marker files drive the status label and the category boxes; alice4 must check boxes
            ' 1 and 3, the same pair that produces alice4 in the filter-on test.
            File.WriteAllText("lists\alicecontenton", "")
            File.WriteAllText("lists\alice4", "")
            ' Each history line becomes an item of ListBox3.
            File.WriteAllText("lists\alicehistory", "example.com" & vbCrLf & "news.test" & vbCrLf)
            Dim form As Form2 = machine.Open()

            form.ListBox1.SelectedItem = "alice"
            Assert.Equal({"example.com", "other.org"}, Shown(form.ListBox2))
            Assert.Equal({"example.com", "news.test"}, Shown(form.ListBox3))
            Assert.Equal("Content filtering is ON for alice", form.Label20.Text)
            Assert.Equal({True, False, True, False}, {form.CheckBox1.Checked, form.CheckBox2.Checked, form.CheckBox3.Checked, form.CheckBox4.Checked})

            ' bob has no files, so every per-user view comes back empty or off.
            form.ListBox1.SelectedItem = "bob"
            Assert.Empty(form.ListBox2.Items)
            Assert.Empty(form.ListBox3.Items)
            Assert.Equal("Content filtering is OFF for bob", form.Label20.Text)
            Assert.False(form.CheckBox1.Checked Or form.CheckBox3.Checked)

            ' All Users disables editing and filtering, and Label22 must sit fully left of Label16
            ' without overlapping it.
            form.ListBox1.SelectedItem = "All Users"
            Assert.False(form.Button5.Enabled Or form.Button6.Enabled Or form.RadioButton1.Enabled Or form.CheckBox1.Enabled)
            Assert.Equal("Content filtering can not be applied to All Users.", form.Label20.Text)
            Assert.True(form.Label22.Visible And form.Label22.Right <= form.Label16.Left)
        End Using
    End Sub

    <Fact>
    Public Sub AddingAnAddressAppendsItsHostsLinesAndMarksTheChange()
        Using machine As New Machine("alice")
            ' A blank line and a comment hold no hosts entry, so ListBox2 starts empty, and both
            ' lines must survive the append.
            File.WriteAllLines("lists\alice", {"", "# block list"})
            ' A prior changeoff marker, which the add must remove when it sets changeon.
            File.WriteAllText("lists\alicechangeoff", "")
            File.WriteAllLines("lists\alicehistory", {"example.com", "news.test"})
            Dim form As Form2 = machine.Open()
            form.ListBox1.SelectedItem = "alice"
            Assert.Empty(form.ListBox2.Items)
            ' Button5 takes the address to add from the history selection.
            form.ListBox3.SelectedItem = "example.com"

            ' Success raises no message box; the confirmation goes to Form21's label instead.
            Assert.Empty(Machine.Answer(AddressOf form.Button5.PerformClick))
            Assert.Equal({"", "# block list"}.Concat(Entries("example.com")), File.ReadAllLines("lists\alice"))
            Assert.Equal({"example.com"}, Shown(form.ListBox2))
            Assert.True(File.Exists("lists\alicechangeon"))
            Assert.False(File.Exists("lists\alicechangeoff"))
            Assert.StartsWith("'example.com' was successfully added to alice's block list.", Machine.Forms.Form21.Label1.Text)
        End Using
    End Sub

    <Fact>
    Public Sub AddingIsRefusedForAListedOrMissingAddressAndAFullList()
        Using machine As New Machine("alice")
            File.WriteAllLines("lists\alice", Entries("example.com"))
            File.WriteAllLines("lists\alicehistory", {"example.com", "new.org"})
            Dim form As Form2 = machine.Open()
            form.ListBox1.SelectedItem = "alice"

            ' An address already listed is refused, as is an empty selection, and in both cases
            ' the file stays as it was.
            form.ListBox3.SelectedItem = "example.com"
            Assert.Equal({"Error: example.com already in user's block list."}, Machine.Answer(AddressOf form.Button5.PerformClick))
            form.ListBox3.ClearSelected()
            Assert.Equal({"Please enter website address."}, Machine.Answer(AddressOf form.Button5.PerformClick))
            Assert.Equal(Entries("example.com"), File.ReadAllLines("lists\alice"))

            ' One 210,000-character host name makes the list big enough to trigger the size
            ' refusal; the file must be left unchanged.
            Dim full As String() = {"203.0.113.10 " & New String("a"c, 210000), "203.0.113.10 b"}
            File.WriteAllLines("lists\alice", full)
            form.ListBox3.SelectedItem = "new.org"
            Assert.StartsWith("The size of the user's block list is too large.", Machine.Answer(AddressOf form.Button5.PerformClick).Single())
            Assert.Equal(full, File.ReadAllLines("lists\alice"))
        End Using
    End Sub

    <Fact>
    Public Sub DeletingAnAddressKeepsTheOtherEntries()
        Using machine As New Machine("alice")
            File.WriteAllLines("lists\alice", {"# block list"}.Concat(Entries("example.com", "other.org")))
            Dim form As Form2 = machine.Open()
            form.ListBox1.SelectedItem = "alice"

            form.ListBox2.SelectedItem = "example.com"
            ' Answering No leaves every line in place, the comment included.
            Assert.Equal({"Delete 'example.com' from alice's block list?"}, Machine.Answer(AddressOf form.Button3.PerformClick, "No"))
            Assert.Equal({"# block list"}.Concat(Entries("example.com", "other.org")), File.ReadAllLines("lists\alice"))

            form.ListBox2.SelectedItem = "example.com"
            Machine.Answer(AddressOf form.Button3.PerformClick, "Yes")
            Assert.Equal(Entries("other.org"), File.ReadAllLines("lists\alice"))
            Assert.Equal({"other.org"}, Shown(form.ListBox2))
            ' A changeoff marker is put back so Form24's OK can be seen swapping it for changeon.
            File.WriteAllText("lists\alicechangeoff", "")
            Machine.Forms.Form24.Button1.PerformClick()
            Assert.True(File.Exists("lists\alicechangeon"))
            Assert.False(File.Exists("lists\alicechangeoff"))
        End Using
    End Sub

    <Fact>
    Public Sub ClearingAListEmptiesItAndMarksTheChange()
        Using machine As New Machine("alice")
            File.WriteAllLines("lists\alice", Entries("example.com"))
            File.WriteAllText("lists\alicechangeoff", "")
            Dim form As Form2 = machine.Open()
            form.ListBox1.SelectedItem = "alice"

            ' Yes empties the file to zero bytes and marks the change.
            Machine.Answer(AddressOf form.Button2.PerformClick, "Yes")
            Assert.Equal("", File.ReadAllText("lists\alice"))
            Assert.True(File.Exists("lists\alicechangeon"))
            Assert.False(File.Exists("lists\alicechangeoff"))
            ' Clearing again is refused, since the list now has no added addresses.
            Assert.Equal({"Error: alice's block list has no added addresses."}, Machine.Answer(AddressOf form.Button2.PerformClick))
        End Using
    End Sub

    <Fact>
    Public Sub FilterOnWritesTheTemplateWithTheAllowedSites()
        Using machine As New Machine("alice")
            ' Allowed sites that the filter must write into the proxy script.
            File.WriteAllLines("lists\alicesites", {"kids.org", "school.edu"})
            File.WriteAllText("lists\alicecontentoff", "")
            ' allsiteson makes Button6 refuse first; the marker is removed afterwards.
            File.WriteAllText("lists\aliceallsiteson", "")
            Dim form As Form2 = OpenWithBrowsers(machine, {"user_pref(""a"", 1);"}, {})
            ' RadioButton1 turns filtering on; boxes 1 and 3 are the categories chosen.
            form.RadioButton1.Checked = True
            form.CheckBox1.Checked = True
            form.CheckBox3.Checked = True

            Assert.Equal({"alice's 'White List Only' option is on. Content Filtering is not needed."}, Machine.Answer(AddressOf form.Button6.PerformClick))
            File.Delete("lists\aliceallsiteson")
            ' With no category checked, Button6 refuses and leaves no contenton marker.
            form.CheckBox1.Checked = False
            form.CheckBox3.Checked = False
            Assert.Equal({"You must check at least one category to apply the Content Filter."}, Machine.Answer(AddressOf form.Button6.PerformClick))
            Assert.False(File.Exists("lists\alicecontenton"))

            form.CheckBox1.Checked = True
            form.CheckBox3.Checked = True
            Assert.Empty(Machine.Answer(AddressOf form.Button6.PerformClick))
            Assert.True(File.Exists("lists\alice4"))
            Assert.True(File.Exists("lists\alicecontenton"))
            Assert.False(File.Exists("lists\alicecontentoff"))
            ' lists\proxy4 is the template for boxes 1 and 3; the output is that template with one
            ' GoodDomains line per allowed site inserted after its first 166 lines, in reverse of
            ' alicesites' order: school.edu before kids.org.
            Dim template As String() = File.ReadAllLines("lists\proxy4")
            Dim allowed As String() = {"GoodDomains[i++] = ""school.edu"";", "GoodDomains[i++] = ""kids.org"";"}
            Assert.Equal(template.Take(166).Concat(allowed).Concat(template.Skip(166)), File.ReadAllLines("lists\aliceproxy"))
            ' prefs.js keeps its own line and gains the two Firefox lines at the end.
            Assert.Equal({"user_pref(""a"", 1);"}.Concat(FirefoxLines), File.ReadAllLines(Profile & "\prefs.js"))
            ' The Chrome shortcut gains the resolver argument.
            Assert.Contains("Arguments=--v8-proxy-resolver", File.ReadAllLines(Shortcut))
            Machine.Forms.Form25.Button1.PerformClick()
            Assert.True(File.Exists("lists\alicechangeon"))
        End Using
    End Sub

    <Fact>
    Public Sub FilterOffRestoresTheBlankTemplateAndBrowsers()
        Using machine As New Machine("alice")
            ' A non-blank aliceproxy that filter off must overwrite with blankproxy.
            File.WriteAllText("lists\aliceproxy", "filtered")
            ' On-state markers that filter off must all remove.
            For Each marker As String In {"contenton", "changeoff", "4"}
                File.WriteAllText("lists\alice" & marker, "")
            Next
            ' p3 has no prefs.js and must not get one; p2 holds only the proxy lines, so stripping
            ' them leaves it empty.
            Directory.CreateDirectory(Profile.Replace("p1", "p3"))
            Directory.CreateDirectory(Profile.Replace("p1", "p2"))
            File.WriteAllLines(Profile.Replace("p1", "p2") & "\prefs.js", FirefoxLines)
            ' p1 mixes a user line with the proxy lines, so only the proxy lines should go.
            Dim form As Form2 = OpenWithBrowsers(machine, {"user_pref(""a"", 1);"}.Concat(FirefoxLines), {"Arguments=--v8-proxy-resolver"})
            ' RadioButton2 turns filtering off.
            form.RadioButton2.Checked = True

            Assert.Empty(Machine.Answer(AddressOf form.Button6.PerformClick))
            Assert.Equal(File.ReadAllText("lists\blankproxy"), File.ReadAllText("lists\aliceproxy"))
            Assert.True(File.Exists("lists\alicecontentoff"))
            Assert.False(File.Exists("lists\alicecontenton") Or File.Exists("lists\alicechangeoff") Or File.Exists("lists\alice4"))
            ' Filter off marks the change without Form26's OK being clicked.
            Assert.True(File.Exists("lists\alicechangeon"))
            Assert.Equal({"user_pref(""a"", 1);"}, File.ReadAllLines(Profile & "\prefs.js"))
            Assert.Equal("", File.ReadAllText(Profile.Replace("p1", "p2") & "\prefs.js"))
            Assert.False(File.Exists(Profile.Replace("p1", "p3") & "\prefs.js"))
            Assert.Contains("Arguments=", File.ReadAllLines(Shortcut))

            ' With the folder holding the profiles gone, filter off must still run without a
            ' message and still clear the Chrome argument.
            Directory.Delete(Path.GetDirectoryName(Profile), True)
            File.WriteAllLines(Shortcut, {"Arguments=--v8-proxy-resolver"})
            Assert.Empty(Machine.Answer(AddressOf form.Button6.PerformClick))
            Assert.Contains("Arguments=", File.ReadAllLines(Shortcut))
            ' changeon is removed so Form26's OK can be seen recreating it.
            File.Delete("lists\alicechangeon")
            Machine.Forms.Form26.Button1.PerformClick()
            Assert.True(File.Exists("lists\alicechangeon"))
        End Using
    End Sub

End Class
