Imports System.IO
Imports System.ServiceProcess
Imports IWshRuntimeLibrary
Partial Public Class Form2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Turns the content filter on (RadioButton1) or off (RadioButton2) for the user selected in
    ''' ListBox1. All "lists\" paths are relative, so they resolve against the process's current
    ''' directory. Per-user state is kept as empty marker files named by the user name plus a
    ''' suffix, such as "contenton", "contentoff" or a category number.
    ''' </summary>
    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        ' A user with the "allsiteson" marker is in White List Only mode. The handler stops here
        ' for either radio button, before any browser check or file change.
        If File.Exists("lists\" & ListBox1.SelectedItem & "allsiteson") Then
            ' The test is a plain existence check, so an empty file named by the user plus
            ' "allsiteson" is enough to stop the handler. The user name comes from
            ' ListBox1.SelectedItem, the same value every path below is built from.
            MsgBox(ListBox1.SelectedItem & "'s 'White List Only' option is on. Content Filtering is not needed.")
            ' Leaving here skips the cftemp cleanup that follows, so any flag file a previous
            ' click left in place stays on disk.
            Exit Sub
        End If
        ' cftemp flags that a browser was found running. Clearing it first makes each click start
        ' unflagged, so a flag left by an earlier refusal does not block this run.
        If File.Exists("lists\cftemp") Then
            File.Delete("lists\cftemp")
        End If
        'browser code start

        Dim firefoxProcess As String = "firefox"
        ' The three names below follow the same rule: each is compared with = against ProcessName
        ' exactly as written, so a browser running under any other process name is not detected.
        Dim ieProcess As String = "iexplore"
        Dim chromeProcess As String = "chrome"
        ' Each name must match the whole process name, not a prefix, so a helper process whose
        ' name merely starts with one of these does not count.
        Dim safariProcess As String = "Safari"
        ' Process.GetProcesses lists processes from every session, so a browser left open by
        ' another logged-in user also blocks the change, as the message says. ProcessName never
        ' includes ".exe", which is why the bare names are compared. This check runs before any
        ' write because Firefox saves its preferences back to prefs.js and could undo the edits
        ' below.
        For Each pr As Process In Process.GetProcesses
            ' Or evaluates all four comparisons for every process. The first process that matches
            ' any one of them triggers the message, the flag and the exit, so at most one message
            ' is shown per click.
            If (pr.ProcessName = firefoxProcess) Or (pr.ProcessName = ieProcess) Or (pr.ProcessName = chromeProcess) Or (pr.ProcessName = safariProcess) Then
                ' MsgBox is modal, so the flag below is written only after the user dismisses the
                ' message.
                MsgBox("Please CLOSE your internet browser before applying the Content Filter and then reapply the Content Filter. The browser may take a few moments to unload even after you close the browser. This error may also occurr if another user is logged in with a web browser still open.")
                ' cftemp was deleted at the start of the click, so this test normally finds it
                ' missing and the flag is created.
                If File.Exists("lists\cftemp") = False Then
                    Dim browserFlag As StreamWriter
                    ' The flag stays in place after this exit. The cftemp checks further down skip
                    ' both the on and off branches while it exists.
                    browserFlag = File.CreateText("lists\cftemp")
                    ' Closing the writer at once releases the handle, leaving an empty marker that
                    ' the next click's delete can remove.
                    browserFlag.Close()
                End If
                ' Leaves on the first matching process. Nothing has been written for the user yet,
                ' so a refused run changes no marker, preference or shortcut.
                Exit Sub
            End If

        Next pr

        'browser code end
        If File.Exists("lists\cftemp") Then
        Else
            ' Neither branch runs when both radio buttons are unchecked. Such a click only clears
            ' cftemp and scans the processes.
            If RadioButton1.Checked = True Then
                ' SelectedItem is an Object and is Nothing when nothing is selected. Visual
                ' Basic's late-bound comparison treats Nothing as an empty string, so this test
                ' catches no selection as well as an empty entry.
                Dim noUser As Boolean = (ListBox1.SelectedItem = "")
                ' The check comes before any file is touched, so a missing selection leaves every
                ' marker, preference and shortcut as it was.
                If noUser Then
                    ' After the message, control passes to the off-branch test, which does
                    ' anything only if RadioButton2.Checked is True.
                    MsgBox("Please select a user name.")
                Else
                    ' An empty category set is refused here, which guarantees that exactly one of
                    ' the fifteen combination blocks below matches.
                    Dim noCategory As Boolean = ((CheckBox1.Checked = False) And (CheckBox2.Checked = False) And (CheckBox3.Checked = False) And (CheckBox4.Checked = False))
                    ' Example: with only CheckBox3 checked, noCategory is False, and later only
                    ' violenceOnly is True, which produces marker "9" and template "proxy9".
                    If noCategory Then
                        ' Nothing is written on this path, so the previous category marker and
                        ' proxy file stay as they were.
                        MsgBox("You must check at least one category to apply the Content Filter.")
                    Else

                        'all set
                        Dim sw2 As StreamWriter
                        ' Append mode creates an empty proxy file for the user when none exists
                        ' and leaves an existing one untouched. The category blocks below copy a
                        ' template only over an existing file, so this line is what lets that copy
                        ' happen on a user's first run.
                        sw2 = New StreamWriter("lists\" & ListBox1.SelectedItem & "proxy", True)
                        ' The writer is closed at once. Opening it has no effect beyond possibly
                        ' creating the empty file.
                        sw2.Close()
                        If File.Exists("lists\" & ListBox1.SelectedItem & "unload") Then
                            ' For a user "bob" this deletes "lists\bobunload". Every per-user
                            ' marker path is the plain concatenation of "lists\", the name and a
                            ' suffix, with no separator.
                            File.Delete("lists\" & ListBox1.SelectedItem & "unload")
                        End If
                        ' Swaps the "contentoff" marker for "contenton". Appending empty text
                        ' creates the marker when it is missing and leaves it unchanged when it
                        ' exists. The repeat below is therefore harmless, and the user always ends
                        ' with "contenton".
                        If File.Exists("lists\" & ListBox1.SelectedItem & "contentoff") Then
                            File.Delete("lists\" & ListBox1.SelectedItem & "contentoff")
                            File.AppendAllText("lists\" & ListBox1.SelectedItem & "contenton", "")
                        End If
                        File.AppendAllText("lists\" & ListBox1.SelectedItem & "contenton", "")
                        'begin function
                        ' Only the profile root under "Documents and Settings" is searched. A
                        ' Firefox profile stored anywhere else gets no proxy settings.
                        If Directory.Exists("C:\Documents and Settings\" & ListBox1.SelectedItem & "\Application Data\Mozilla\Firefox\Profiles\") Then
                            ' Every top-level folder under Profiles is treated as a profile. A
                            ' folder without prefs.js gets a new one holding only these two lines,
                            ' because the writer opens in append mode.
                            Dim subdirectoryEntries As String() = Directory.GetDirectories("C:\Documents and Settings\" & ListBox1.SelectedItem & "\Application Data\Mozilla\Firefox\Profiles\", "*.*", _
                                             SearchOption.TopDirectoryOnly)
                            Dim subdirectory As String
                            ' GetDirectories returns full paths that already include the Profiles
                            ' folder, which is why only "\prefs.js" is appended below. A user with
                            ' several profiles has every one of them edited.
                            For Each subdirectory In subdirectoryEntries
                                ' Append mode keeps every existing preference and adds the two
                                ' lines after them. The file is opened and closed once per
                                ' profile.
                                Dim sw As New StreamWriter("" & subdirectory & "\" & "prefs.js", True)
                                ' quoteMark holds a single double-quote character, because a
                                ' doubled quote inside a Visual Basic string literal stands for
                                ' one quote.
                                Dim quoteMark As String = """"
                                ' These two lines must match, character for character, the strings
                                ' the off branch compares against, because removal there matches
                                ' whole lines exactly. Because the writer appends, repeated runs
                                ' add duplicate copies, and the off branch drops every copy.
                                ' network.proxy.type 2 makes Firefox use the auto-config URL on
                                ' the line above. That URL is a fixed file under
                                ' system32\drivers\etc, not the per-user proxy file under lists.
                                sw.WriteLine("user_pref(" & quoteMark & "network.proxy.autoconfig_url" & quoteMark & ", " & quoteMark & "file:///C:/Windows/system32/drivers/etc/proxy" & quoteMark & ");")
                                ' The written line is user_pref("network.proxy.type", 2); where
                                ' the 2 is an unquoted number. Like the line above, it ends with
                                ' the CRLF that WriteLine adds.
                                sw.WriteLine("user_pref(" & quoteMark & "network.proxy.type" & quoteMark & ", 2);")
                                ' Closing flushes both lines before the next profile is opened. An
                                ' exception in a later profile propagates out of the handler, and
                                ' the profiles already written keep their new lines.
                                sw.Close()
                            Next

                        End If
                        'end function 
                        '/////////////////////////////////////chrome//////////////////////////////////////////////// 
                        Dim xpDesktopShortcut As Boolean = File.Exists("c:\documents and settings\" & ListBox1.SelectedItem & "\desktop\Google Chrome.lnk") And (Not (Directory.Exists("c:\users\public")))

                        If xpDesktopShortcut Then
                            ' Deleting first means the saved shortcut carries only the target,
                            ' arguments and icon set here. Any other settings the old shortcut
                            ' held are gone.
                            File.Delete("c:\documents and settings\" & ListBox1.SelectedItem & "\desktop\Google Chrome.lnk")

                            ' WshShell comes from the IWshRuntimeLibrary COM interop. A new shell
                            ' object is made inside each shortcut block, and its variables are
                            ' local to that If.
                            Dim wsh As New WshShell
                            Dim wst As WshShortcut
                            ' CreateShortcut only builds the shortcut object for this path. The
                            ' .lnk file is written by Save, so between the delete above and Save
                            ' there is no shortcut at this path.
                            wst = wsh.CreateShortcut("c:\documents and settings\" & ListBox1.SelectedItem & "\desktop\Google Chrome.lnk")
                            ' The Chrome path under Local Settings is built from the selected
                            ' name, the same value used for the Documents and Settings folder in
                            ' the shortcut path.
                            wst.TargetPath = "C:\Documents and Settings\" & ListBox1.SelectedItem & "\Local Settings\Application Data\Google\Chrome\Application\chrome.exe"
                            ' The off branch rebuilds the same four shortcuts with no arguments.
                            ' The target path assumes a per-user Chrome install under the user's
                            ' local application data.
                            wst.Arguments = "--v8-proxy-resolver"
                            ' This is the same executable path as TargetPath, so the icon is taken
                            ' from chrome.exe itself.
                            wst.IconLocation = "C:\Documents and Settings\" & ListBox1.SelectedItem & "\Local Settings\Application Data\Google\Chrome\Application\chrome.exe"
                            ' Save recreates the .lnk. If it throws, the old shortcut has already
                            ' been deleted and none is left at this path.
                            wst.Save()
                        End If
                        Dim xpStartMenuShortcut As Boolean = File.Exists("c:\documents and settings\" & ListBox1.SelectedItem & "\Start Menu\Programs\Google Chrome\Google Chrome.lnk") And (Not (Directory.Exists("c:\users\public")))

                        If xpStartMenuShortcut Then
                            ' It uses the same delete-then-rebuild order as the desktop block, so
                            ' this shortcut also ends up with only the target, arguments and icon
                            ' set below.
                            File.Delete("c:\documents and settings\" & ListBox1.SelectedItem & "\Start Menu\Programs\Google Chrome\Google Chrome.lnk")

                            Dim wsh As New WshShell
                            Dim wst As WshShortcut
                            wst = wsh.CreateShortcut("c:\documents and settings\" & ListBox1.SelectedItem & "\Start Menu\Programs\Google Chrome\Google Chrome.lnk")
                            wst.TargetPath = "C:\Documents and Settings\" & ListBox1.SelectedItem & "\Local Settings\Application Data\Google\Chrome\Application\chrome.exe"
                            ' All four blocks use the same argument string, so each rebuilt
                            ' shortcut launches Chrome with the same flag.
                            wst.Arguments = "--v8-proxy-resolver"
                            wst.IconLocation = "C:\Documents and Settings\" & ListBox1.SelectedItem & "\Local Settings\Application Data\Google\Chrome\Application\chrome.exe"
                            wst.Save()
                        End If

                        '//////////////////////////////////////////////////////////////////////////////////////////////////

                        If File.Exists("c:\users\" & ListBox1.SelectedItem & "\desktop\Google Chrome.lnk") Then
                            File.Delete("c:\users\" & ListBox1.SelectedItem & "\desktop\Google Chrome.lnk")

                            Dim wsh As New WshShell
                            Dim wst As WshShortcut
                            wst = wsh.CreateShortcut("c:\users\" & ListBox1.SelectedItem & "\desktop\Google Chrome.lnk")
                            ' Target and icon point to chrome.exe under AppData\Local in the
                            ' selected user's folder.
                            wst.TargetPath = "C:\users\" & ListBox1.SelectedItem & "\AppData\Local\Google\Chrome\Application\chrome.exe"
                            wst.Arguments = "--v8-proxy-resolver"
                            wst.IconLocation = "C:\users\" & ListBox1.SelectedItem & "\AppData\Local\Google\Chrome\Application\chrome.exe"
                            wst.Save()
                        End If

                        '////////////////////////////////////////////////////////////////////////////////////////////

                        If File.Exists("c:\users\" & ListBox1.SelectedItem & "\AppData\Roaming\Microsoft\Windows\Start Menu\Programs\Google Chrome\Google Chrome.lnk") Then
                            ' The Start Menu shortcut under the roaming profile is handled the
                            ' same way, so up to four shortcuts can be rebuilt in one click, two
                            ' per folder layout.
                            File.Delete("c:\users\" & ListBox1.SelectedItem & "\AppData\Roaming\Microsoft\Windows\Start Menu\Programs\Google Chrome\Google Chrome.lnk")

                            Dim wsh As New WshShell
                            Dim wst As WshShortcut
                            wst = wsh.CreateShortcut("c:\users\" & ListBox1.SelectedItem & "\AppData\Roaming\Microsoft\Windows\Start Menu\Programs\Google Chrome\Google Chrome.lnk")
                            wst.TargetPath = "C:\users\" & ListBox1.SelectedItem & "\AppData\Local\Google\Chrome\Application\chrome.exe"
                            wst.Arguments = "--v8-proxy-resolver"
                            wst.IconLocation = "C:\users\" & ListBox1.SelectedItem & "\AppData\Local\Google\Chrome\Application\chrome.exe"
                            wst.Save()
                        End If


                        ' Show returns at once, so the confirmation form is already open while the
                        ' category markers and proxy file below are still being written.
                        Form25.Show()
                        ' Label1 is set after Show, on the form that is already visible.
                        Form25.Label1.Text = "Internet Filter turned on for user: " & ListBox1.SelectedItem & ". DO NOT OPEN YOUR BROWSER FOR 20 SECONDS! HIT OKAY FOR CHANGES TO BE MADE!"
                        ' Label20 on this form holds the status line. The off branch writes its
                        ' own text into the same label.
                        Label20.Text = "Content filtering is ON for " & ListBox1.SelectedItem
                        '''''delete categories
                        ' Clears any category marker left from a previous run, so only the one
                        ' created below remains. There is no marker 12; the numbers in use are 0
                        ' to 11 and 13 to 15.
                        If File.Exists("lists\" & ListBox1.SelectedItem & "0") Then
                            ' Example: a user who had only CheckBox1 (marker "1") and now checks
                            ' only CheckBox3 ends with marker "9" alone, because "1" is removed
                            ' here before "9" is created.
                            File.Delete("lists\" & ListBox1.SelectedItem & "0")
                        End If
                        If File.Exists("lists\" & ListBox1.SelectedItem & "1") Then
                            File.Delete("lists\" & ListBox1.SelectedItem & "1")
                        End If
                        If File.Exists("lists\" & ListBox1.SelectedItem & "2") Then
                            File.Delete("lists\" & ListBox1.SelectedItem & "2")
                        End If
                        If File.Exists("lists\" & ListBox1.SelectedItem & "3") Then
                            File.Delete("lists\" & ListBox1.SelectedItem & "3")
                        End If
                        If File.Exists("lists\" & ListBox1.SelectedItem & "4") Then
                            File.Delete("lists\" & ListBox1.SelectedItem & "4")
                        End If
                        If File.Exists("lists\" & ListBox1.SelectedItem & "5") Then
                            File.Delete("lists\" & ListBox1.SelectedItem & "5")
                        End If
                        If File.Exists("lists\" & ListBox1.SelectedItem & "6") Then
                            File.Delete("lists\" & ListBox1.SelectedItem & "6")
                        End If
                        If File.Exists("lists\" & ListBox1.SelectedItem & "7") Then
                            File.Delete("lists\" & ListBox1.SelectedItem & "7")
                        End If
                        If File.Exists("lists\" & ListBox1.SelectedItem & "8") Then
                            File.Delete("lists\" & ListBox1.SelectedItem & "8")
                        End If
                        If File.Exists("lists\" & ListBox1.SelectedItem & "9") Then
                            File.Delete("lists\" & ListBox1.SelectedItem & "9")
                        End If
                        If File.Exists("lists\" & ListBox1.SelectedItem & "10") Then
                            ' Two-digit suffixes are appended the same way, so marker "10" is the
                            ' user name followed by the characters 1 and 0.
                            File.Delete("lists\" & ListBox1.SelectedItem & "10")
                        End If
                        If File.Exists("lists\" & ListBox1.SelectedItem & "11") Then
                            File.Delete("lists\" & ListBox1.SelectedItem & "11")
                        End If
                        If File.Exists("lists\" & ListBox1.SelectedItem & "13") Then
                            File.Delete("lists\" & ListBox1.SelectedItem & "13")
                        End If
                        If File.Exists("lists\" & ListBox1.SelectedItem & "14") Then
                            File.Delete("lists\" & ListBox1.SelectedItem & "14")
                        End If
                        If File.Exists("lists\" & ListBox1.SelectedItem & "15") Then
                            File.Delete("lists\" & ListBox1.SelectedItem & "15")
                        End If
                        '''''delete categories end
                        '1111111111111111111111111111111111//////////////////////////
                        Dim allFour As Boolean = (CheckBox1.Checked And (CheckBox2.Checked And (CheckBox3.Checked And CheckBox4.Checked)))
                        ' With all four boxes checked, allFour is the only one of the fifteen
                        ' conditions that is True. It writes marker "0" and uses the unnumbered
                        ' template "lists\proxy".
                        If allFour Then
                            Dim markerFile As StreamWriter
                            ' The marker is written before the proxy file is rebuilt, so it stays
                            ' in place even if the copy or the merge below throws.
                            markerFile = File.CreateText("lists\" & ListBox1.SelectedItem & "0")
                            markerFile.Close()
                            ' userName copies the selection once for the merge loop, while the
                            ' lines around it still read ListBox1.SelectedItem directly. Both give
                            ' the same string as long as the selection does not change during the
                            ' click.
                            Dim userName As String = ListBox1.SelectedItem
                            ' This holds because the file was created above, so the user's proxy
                            ' file is replaced with a fresh template copy before any site is
                            ' merged in. The delete comes first because File.Copy without
                            ' overwrite fails when the target exists.
                            If File.Exists("lists\" & ListBox1.SelectedItem & "proxy") Then
                                File.Delete("lists\" & ListBox1.SelectedItem & "proxy")

                                ' The template must exist in the lists folder. If it does not,
                                ' File.Copy throws, and by then the user's own proxy file has
                                ' already been deleted.
                                File.Copy("lists\proxy", "lists\" & ListBox1.SelectedItem & "proxy")
                            End If
                            ' The user's "sites" list must exist, or StreamReader throws after the
                            ' marker and template copy are already in place. An empty list leaves
                            ' the template unchanged.
                            Dim allowedSites As StreamReader = New StreamReader("lists\" & userName & "sites")

                            ' ReadLine strips each line end, so a sites file holding "a.com" and
                            ' "b.com" on two lines gives two passes, with allowedSite "a.com" and
                            ' then "b.com".
                            Do While allowedSites.Peek <> -1
                                Dim allowedSite As String = allowedSites.ReadLine()

                                ' The whole proxy file is read and rewritten once per site line.
                                ' After every pass the file on disk already holds all sites merged
                                ' so far.
                                Dim proxyText As String = File.ReadAllText("lists\" & userName & "proxy")
                                ' Collapsing CRLF to LF before the split makes each line break
                                ' give exactly one array element. Splitting on CR as well also
                                ' breaks the text at any lone CR.
                                proxyText = proxyText.Replace(vbCrLf, vbLf)

                                ' The array must have at least 166 elements, because indexes 164
                                ' and 165 are written next. A shorter template throws
                                ' IndexOutOfRangeException on the first site.
                                Dim proxyLines() As String = proxyText.Split(New Char() {ControlChars.Lf, ControlChars.Cr})
                                ' Setting element 164 to a CRLF makes the join emit three line
                                ' breaks in a row, so the next split returns two empty elements
                                ' there and every later line moves down one index. That shift
                                ' frees index 165 for the next site; without it, each pass would
                                ' overwrite the site written by the pass before.
                                proxyLines(164) = vbCrLf
                                ' Each site line goes between double quotes verbatim. A line
                                ' containing a quote or backslash changes the generated script,
                                ' not just the string.
                                proxyLines(165) = "GoodDomains[i++] = " & Chr(34) & allowedSite & Chr(34) & ";"
                                File.WriteAllText("lists\" & userName & "proxy", String.Join(vbCrLf, proxyLines))
                            Loop
                            ' The sites reader stays open across all passes. The proxy file is a
                            ' different path, so reading one and rewriting the other do not
                            ' conflict.
                            allowedSites.Close()

                        End If
                        '2///////////////////////////////////////////////////////
                        Dim adultOnly As Boolean = ((CheckBox1.Checked) And ((CheckBox2.Checked = False) And ((CheckBox3.Checked = False) And (CheckBox4.Checked = False))))
                        ' CheckBox1 alone gives marker "1" and template "lists\proxy1". The merge
                        ' steps below are the same as in the allFour block.
                        If adultOnly Then
                            Dim markerFile As StreamWriter
                            markerFile = File.CreateText("lists\" & ListBox1.SelectedItem & "1")
                            markerFile.Close()
                            Dim userName As String = ListBox1.SelectedItem
                            If File.Exists("lists\" & ListBox1.SelectedItem & "proxy") Then
                                File.Delete("lists\" & ListBox1.SelectedItem & "proxy")

                                ' Only the template name differs from the block above. The
                                ' per-user file keeps the plain "proxy" suffix for every category.
                                File.Copy("lists\proxy1", "lists\" & ListBox1.SelectedItem & "proxy")
                            End If
                            Dim allowedSites As StreamReader = New StreamReader("lists\" & userName & "sites")

                            Do While allowedSites.Peek <> -1
                                Dim allowedSite As String = allowedSites.ReadLine()

                                Dim proxyText As String = File.ReadAllText("lists\" & userName & "proxy")
                                proxyText = proxyText.Replace(vbCrLf, vbLf)

                                Dim proxyLines() As String = proxyText.Split(New Char() {ControlChars.Lf, ControlChars.Cr})
                                ' This is the same index 164 and 165 insertion as above, so this
                                ' template also needs at least 166 lines.
                                proxyLines(164) = vbCrLf
                                proxyLines(165) = "GoodDomains[i++] = " & Chr(34) & allowedSite & Chr(34) & ";"
                                File.WriteAllText("lists\" & userName & "proxy", String.Join(vbCrLf, proxyLines))
                            Loop
                            allowedSites.Close()

                        End If
                        '3//////////////////////////////////////////////////////////////////////////////////
                        Dim adultGambling As Boolean = ((CheckBox1.Checked) And ((CheckBox2.Checked) And ((CheckBox3.Checked = False) And (CheckBox4.Checked = False))))
                        ' CheckBox1 and CheckBox2 without 3 and 4 give marker "2" and template
                        ' "proxy2".
                        If adultGambling Then
                            Dim markerFile As StreamWriter
                            markerFile = File.CreateText("lists\" & ListBox1.SelectedItem & "2")
                            markerFile.Close()
                            Dim userName As String = ListBox1.SelectedItem
                            If File.Exists("lists\" & ListBox1.SelectedItem & "proxy") Then
                                File.Delete("lists\" & ListBox1.SelectedItem & "proxy")

                                File.Copy("lists\proxy2", "lists\" & ListBox1.SelectedItem & "proxy")
                            End If
                            Dim allowedSites As StreamReader = New StreamReader("lists\" & userName & "sites")

                            Do While allowedSites.Peek <> -1
                                Dim allowedSite As String = allowedSites.ReadLine()

                                ' As in the first block, each pass rereads the file the previous
                                ' pass wrote, so the work grows with both the number of sites and
                                ' the template length.
                                Dim proxyText As String = File.ReadAllText("lists\" & userName & "proxy")
                                proxyText = proxyText.Replace(vbCrLf, vbLf)

                                Dim proxyLines() As String = proxyText.Split(New Char() {ControlChars.Lf, ControlChars.Cr})
                                proxyLines(164) = vbCrLf
                                proxyLines(165) = "GoodDomains[i++] = " & Chr(34) & allowedSite & Chr(34) & ";"
                                File.WriteAllText("lists\" & userName & "proxy", String.Join(vbCrLf, proxyLines))
                            Loop
                            allowedSites.Close()
                        End If
                        '4/////////////////////////////////////////////////////////////////////////////////


                        Dim adultGamblingViolence As Boolean = ((CheckBox1.Checked) And ((CheckBox2.Checked) And ((CheckBox3.Checked) And (CheckBox4.Checked = False))))
                        ' CheckBox1 to CheckBox3 without CheckBox4 give marker "3" and template
                        ' "proxy3". Comparing the Boolean with True gives the same result as
                        ' testing it directly.
                        If adultGamblingViolence = True Then
                            Dim markerFile As StreamWriter
                            markerFile = File.CreateText("lists\" & ListBox1.SelectedItem & "3")
                            markerFile.Close()
                            Dim userName As String = ListBox1.SelectedItem
                            If File.Exists("lists\" & ListBox1.SelectedItem & "proxy") Then
                                File.Delete("lists\" & ListBox1.SelectedItem & "proxy")

                                File.Copy("lists\proxy3", "lists\" & ListBox1.SelectedItem & "proxy")
                            End If
                            Dim allowedSites As StreamReader = New StreamReader("lists\" & userName & "sites")

                            Do While allowedSites.Peek <> -1
                                Dim allowedSite As String = allowedSites.ReadLine()

                                Dim proxyText As String = File.ReadAllText("lists\" & userName & "proxy")
                                proxyText = proxyText.Replace(vbCrLf, vbLf)

                                Dim proxyLines() As String = proxyText.Split(New Char() {ControlChars.Lf, ControlChars.Cr})
                                proxyLines(164) = vbCrLf
                                proxyLines(165) = "GoodDomains[i++] = " & Chr(34) & allowedSite & Chr(34) & ";"
                                File.WriteAllText("lists\" & userName & "proxy", String.Join(vbCrLf, proxyLines))
                            Loop
                            allowedSites.Close()
                        End If
                        '5//////////////////////////////////////////////////////////////////////////////////////////////

                        Dim adultViolence As Boolean = ((CheckBox1.Checked) And (((CheckBox2.Checked = False) And (CheckBox3.Checked) And (CheckBox4.Checked = False))))
                        ' CheckBox1 and CheckBox3 without 2 and 4 give marker "4" and template
                        ' "proxy4".
                        If adultViolence Then
                            Dim markerFile As StreamWriter
                            markerFile = File.CreateText("lists\" & ListBox1.SelectedItem & "4")
                            markerFile.Close()
                            Dim userName As String = ListBox1.SelectedItem
                            If File.Exists("lists\" & ListBox1.SelectedItem & "proxy") Then
                                File.Delete("lists\" & ListBox1.SelectedItem & "proxy")

                                File.Copy("lists\proxy4", "lists\" & ListBox1.SelectedItem & "proxy")
                            End If
                            Dim allowedSites As StreamReader = New StreamReader("lists\" & userName & "sites")

                            Do While allowedSites.Peek <> -1
                                Dim allowedSite As String = allowedSites.ReadLine()

                                Dim proxyText As String = File.ReadAllText("lists\" & userName & "proxy")
                                proxyText = proxyText.Replace(vbCrLf, vbLf)

                                Dim proxyLines() As String = proxyText.Split(New Char() {ControlChars.Lf, ControlChars.Cr})
                                proxyLines(164) = vbCrLf
                                proxyLines(165) = "GoodDomains[i++] = " & Chr(34) & allowedSite & Chr(34) & ";"
                                File.WriteAllText("lists\" & userName & "proxy", String.Join(vbCrLf, proxyLines))
                            Loop
                            allowedSites.Close()
                        End If
                        '6//////////////////////////////////////////////////////////////////////////
                        Dim adultDrugs As Boolean = ((CheckBox1.Checked) And ((CheckBox2.Checked = False) And ((CheckBox3.Checked = False) And (CheckBox4.Checked))))
                        ' CheckBox1 and CheckBox4 only give marker "5" and template "proxy5".
                        If adultDrugs Then
                            Dim markerFile As StreamWriter
                            markerFile = File.CreateText("lists\" & ListBox1.SelectedItem & "5")
                            markerFile.Close()
                            Dim userName As String = ListBox1.SelectedItem
                            If File.Exists("lists\" & ListBox1.SelectedItem & "proxy") Then
                                File.Delete("lists\" & ListBox1.SelectedItem & "proxy")

                                File.Copy("lists\proxy5", "lists\" & ListBox1.SelectedItem & "proxy")
                            End If
                            Dim allowedSites As StreamReader = New StreamReader("lists\" & userName & "sites")

                            Do While allowedSites.Peek <> -1
                                Dim allowedSite As String = allowedSites.ReadLine()

                                Dim proxyText As String = File.ReadAllText("lists\" & userName & "proxy")
                                proxyText = proxyText.Replace(vbCrLf, vbLf)

                                Dim proxyLines() As String = proxyText.Split(New Char() {ControlChars.Lf, ControlChars.Cr})
                                ' With three sites x, y and z, the finished file lists z, y, x in
                                ' that order after the two blank lines, because each pass puts its
                                ' site at index 165 ahead of the earlier ones.
                                proxyLines(164) = vbCrLf
                                proxyLines(165) = "GoodDomains[i++] = " & Chr(34) & allowedSite & Chr(34) & ";"
                                File.WriteAllText("lists\" & userName & "proxy", String.Join(vbCrLf, proxyLines))
                            Loop
                            allowedSites.Close()

                        End If
                        '7/////////////////////////////////////////////////////////////////////////////
                        Dim gamblingOnly As Boolean = ((CheckBox1.Checked = False) And ((CheckBox2.Checked) And ((CheckBox3.Checked = False) And (CheckBox4.Checked = False))))
                        ' CheckBox2 alone gives marker "6" and template "proxy6". This and the
                        ' blocks after it up to marker 11 require CheckBox1 unchecked, so none of
                        ' them can overlap the blocks above.
                        If gamblingOnly Then
                            Dim markerFile As StreamWriter
                            markerFile = File.CreateText("lists\" & ListBox1.SelectedItem & "6")
                            markerFile.Close()
                            Dim userName As String = ListBox1.SelectedItem
                            If File.Exists("lists\" & ListBox1.SelectedItem & "proxy") Then
                                File.Delete("lists\" & ListBox1.SelectedItem & "proxy")

                                File.Copy("lists\proxy6", "lists\" & ListBox1.SelectedItem & "proxy")
                            End If
                            Dim allowedSites As StreamReader = New StreamReader("lists\" & userName & "sites")

                            Do While allowedSites.Peek <> -1
                                Dim allowedSite As String = allowedSites.ReadLine()

                                Dim proxyText As String = File.ReadAllText("lists\" & userName & "proxy")
                                proxyText = proxyText.Replace(vbCrLf, vbLf)

                                Dim proxyLines() As String = proxyText.Split(New Char() {ControlChars.Lf, ControlChars.Cr})
                                proxyLines(164) = vbCrLf
                                proxyLines(165) = "GoodDomains[i++] = " & Chr(34) & allowedSite & Chr(34) & ";"
                                File.WriteAllText("lists\" & userName & "proxy", String.Join(vbCrLf, proxyLines))
                            Loop
                            allowedSites.Close()

                        End If
                        '8///////////////////////////////////////////////////////////////////////////////////////
                        Dim gamblingViolence As Boolean = ((CheckBox1.Checked = False) And ((CheckBox2.Checked) And ((CheckBox3.Checked) And (CheckBox4.Checked = False))))
                        ' CheckBox2 and CheckBox3 only give marker "7" and template "proxy7".
                        If gamblingViolence Then
                            Dim markerFile As StreamWriter
                            markerFile = File.CreateText("lists\" & ListBox1.SelectedItem & "7")
                            markerFile.Close()
                            Dim userName As String = ListBox1.SelectedItem
                            If File.Exists("lists\" & ListBox1.SelectedItem & "proxy") Then
                                File.Delete("lists\" & ListBox1.SelectedItem & "proxy")

                                File.Copy("lists\proxy7", "lists\" & ListBox1.SelectedItem & "proxy")
                            End If
                            Dim allowedSites As StreamReader = New StreamReader("lists\" & userName & "sites")

                            Do While allowedSites.Peek <> -1
                                Dim allowedSite As String = allowedSites.ReadLine()

                                Dim proxyText As String = File.ReadAllText("lists\" & userName & "proxy")
                                proxyText = proxyText.Replace(vbCrLf, vbLf)

                                Dim proxyLines() As String = proxyText.Split(New Char() {ControlChars.Lf, ControlChars.Cr})
                                proxyLines(164) = vbCrLf
                                proxyLines(165) = "GoodDomains[i++] = " & Chr(34) & allowedSite & Chr(34) & ";"
                                File.WriteAllText("lists\" & userName & "proxy", String.Join(vbCrLf, proxyLines))
                            Loop
                            allowedSites.Close()
                        End If
                        '9////////////////////////////////////////////////////////////////////////////
                        Dim gamblingDrugs As Boolean = ((CheckBox1.Checked = False) And ((CheckBox2.Checked) And ((CheckBox3.Checked = False) And (CheckBox4.Checked))))
                        ' CheckBox2 and CheckBox4 only give marker "8" and template "proxy8".
                        If gamblingDrugs Then
                            Dim markerFile As StreamWriter
                            markerFile = File.CreateText("lists\" & ListBox1.SelectedItem & "8")
                            markerFile.Close()
                            Dim userName As String = ListBox1.SelectedItem
                            If File.Exists("lists\" & ListBox1.SelectedItem & "proxy") Then
                                File.Delete("lists\" & ListBox1.SelectedItem & "proxy")

                                File.Copy("lists\proxy8", "lists\" & ListBox1.SelectedItem & "proxy")
                            End If
                            Dim allowedSites As StreamReader = New StreamReader("lists\" & userName & "sites")

                            Do While allowedSites.Peek <> -1
                                Dim allowedSite As String = allowedSites.ReadLine()

                                Dim proxyText As String = File.ReadAllText("lists\" & userName & "proxy")
                                proxyText = proxyText.Replace(vbCrLf, vbLf)

                                Dim proxyLines() As String = proxyText.Split(New Char() {ControlChars.Lf, ControlChars.Cr})
                                proxyLines(164) = vbCrLf
                                proxyLines(165) = "GoodDomains[i++] = " & Chr(34) & allowedSite & Chr(34) & ";"
                                File.WriteAllText("lists\" & userName & "proxy", String.Join(vbCrLf, proxyLines))
                            Loop
                            allowedSites.Close()

                        End If
                        'a////////////////////////////////////////////////
                        Dim violenceOnly As Boolean = ((CheckBox1.Checked = False) And ((CheckBox2.Checked = False) And ((CheckBox3.Checked) And (CheckBox4.Checked = False))))
                        ' CheckBox3 alone gives marker "9" and template "proxy9".
                        If violenceOnly Then
                            Dim markerFile As StreamWriter
                            markerFile = File.CreateText("lists\" & ListBox1.SelectedItem & "9")
                            markerFile.Close()
                            Dim userName As String = ListBox1.SelectedItem
                            If File.Exists("lists\" & ListBox1.SelectedItem & "proxy") Then
                                File.Delete("lists\" & ListBox1.SelectedItem & "proxy")

                                File.Copy("lists\proxy9", "lists\" & ListBox1.SelectedItem & "proxy")
                            End If
                            Dim allowedSites As StreamReader = New StreamReader("lists\" & userName & "sites")

                            Do While allowedSites.Peek <> -1
                                Dim allowedSite As String = allowedSites.ReadLine()

                                Dim proxyText As String = File.ReadAllText("lists\" & userName & "proxy")
                                proxyText = proxyText.Replace(vbCrLf, vbLf)

                                Dim proxyLines() As String = proxyText.Split(New Char() {ControlChars.Lf, ControlChars.Cr})
                                proxyLines(164) = vbCrLf
                                proxyLines(165) = "GoodDomains[i++] = " & Chr(34) & allowedSite & Chr(34) & ";"
                                File.WriteAllText("lists\" & userName & "proxy", String.Join(vbCrLf, proxyLines))
                            Loop
                            allowedSites.Close()

                        End If
                        'b////////////////////////////////////////////////////////////////////////////////
                        Dim violenceDrugs As Boolean = ((CheckBox1.Checked = False) And ((CheckBox2.Checked = False) And ((CheckBox3.Checked) And (CheckBox4.Checked))))
                        ' CheckBox3 and CheckBox4 only give marker "10" and template "proxy10".
                        If violenceDrugs Then
                            Dim markerFile As StreamWriter
                            markerFile = File.CreateText("lists\" & ListBox1.SelectedItem & "10")
                            markerFile.Close()
                            Dim userName As String = ListBox1.SelectedItem
                            If File.Exists("lists\" & ListBox1.SelectedItem & "proxy") Then
                                File.Delete("lists\" & ListBox1.SelectedItem & "proxy")

                                File.Copy("lists\proxy10", "lists\" & ListBox1.SelectedItem & "proxy")
                            End If
                            Dim allowedSites As StreamReader = New StreamReader("lists\" & userName & "sites")

                            Do While allowedSites.Peek <> -1
                                Dim allowedSite As String = allowedSites.ReadLine()

                                Dim proxyText As String = File.ReadAllText("lists\" & userName & "proxy")
                                proxyText = proxyText.Replace(vbCrLf, vbLf)

                                Dim proxyLines() As String = proxyText.Split(New Char() {ControlChars.Lf, ControlChars.Cr})
                                proxyLines(164) = vbCrLf
                                proxyLines(165) = "GoodDomains[i++] = " & Chr(34) & allowedSite & Chr(34) & ";"
                                File.WriteAllText("lists\" & userName & "proxy", String.Join(vbCrLf, proxyLines))
                            Loop
                            allowedSites.Close()

                        End If
                        'c/////////////////////////////////////////////////////////////////////////
                        Dim drugsOnly As Boolean = ((CheckBox1.Checked = False) And ((CheckBox2.Checked = False) And ((CheckBox3.Checked = False) And (CheckBox4.Checked))))
                        ' CheckBox4 alone gives marker "11" and template "proxy11". The remaining
                        ' three-box combinations follow as 13, 14 and 15.
                        If drugsOnly Then
                            Dim markerFile As StreamWriter
                            markerFile = File.CreateText("lists\" & ListBox1.SelectedItem & "11")
                            markerFile.Close()
                            Dim userName As String = ListBox1.SelectedItem
                            If File.Exists("lists\" & ListBox1.SelectedItem & "proxy") Then
                                File.Delete("lists\" & ListBox1.SelectedItem & "proxy")

                                File.Copy("lists\proxy11", "lists\" & ListBox1.SelectedItem & "proxy")
                            End If
                            Dim allowedSites As StreamReader = New StreamReader("lists\" & userName & "sites")

                            Do While allowedSites.Peek <> -1
                                Dim allowedSite As String = allowedSites.ReadLine()

                                Dim proxyText As String = File.ReadAllText("lists\" & userName & "proxy")
                                proxyText = proxyText.Replace(vbCrLf, vbLf)

                                Dim proxyLines() As String = proxyText.Split(New Char() {ControlChars.Lf, ControlChars.Cr})
                                proxyLines(164) = vbCrLf
                                proxyLines(165) = "GoodDomains[i++] = " & Chr(34) & allowedSite & Chr(34) & ";"
                                File.WriteAllText("lists\" & userName & "proxy", String.Join(vbCrLf, proxyLines))
                            Loop
                            allowedSites.Close()

                        End If
                        '13/////////////////////////////////////////////////////////////////////////////////////////////////
                        Dim adultGamblingDrugs As Boolean = (CheckBox1.Checked And (CheckBox2.Checked And ((CheckBox3.Checked = False) And (CheckBox4.Checked))))
                        ' CheckBox1, 2 and 4 without 3 give marker "13" and template "proxy13".
                        ' The numbering skips 12.
                        If adultGamblingDrugs Then
                            Dim markerFile As StreamWriter
                            markerFile = File.CreateText("lists\" & ListBox1.SelectedItem & "13")
                            markerFile.Close()
                            Dim userName As String = ListBox1.SelectedItem
                            If File.Exists("lists\" & ListBox1.SelectedItem & "proxy") Then
                                File.Delete("lists\" & ListBox1.SelectedItem & "proxy")

                                File.Copy("lists\proxy13", "lists\" & ListBox1.SelectedItem & "proxy")
                            End If
                            Dim allowedSites As StreamReader = New StreamReader("lists\" & userName & "sites")

                            Do While allowedSites.Peek <> -1
                                Dim allowedSite As String = allowedSites.ReadLine()

                                Dim proxyText As String = File.ReadAllText("lists\" & userName & "proxy")
                                proxyText = proxyText.Replace(vbCrLf, vbLf)

                                Dim proxyLines() As String = proxyText.Split(New Char() {ControlChars.Lf, ControlChars.Cr})
                                proxyLines(164) = vbCrLf
                                proxyLines(165) = "GoodDomains[i++] = " & Chr(34) & allowedSite & Chr(34) & ";"
                                File.WriteAllText("lists\" & userName & "proxy", String.Join(vbCrLf, proxyLines))
                            Loop
                            allowedSites.Close()

                        End If

                        '14 ///////////////////////////////////////////////////////////////////////
                        Dim adultViolenceDrugs As Boolean = (CheckBox1.Checked And ((CheckBox2.Checked = False) And (CheckBox3.Checked And CheckBox4.Checked)))
                        ' CheckBox1, 3 and 4 without 2 give marker "14" and template "proxy14".
                        If adultViolenceDrugs Then
                            Dim markerFile As StreamWriter
                            markerFile = File.CreateText("lists\" & ListBox1.SelectedItem & "14")
                            markerFile.Close()
                            Dim userName As String = ListBox1.SelectedItem
                            If File.Exists("lists\" & ListBox1.SelectedItem & "proxy") Then
                                File.Delete("lists\" & ListBox1.SelectedItem & "proxy")

                                File.Copy("lists\proxy14", "lists\" & ListBox1.SelectedItem & "proxy")
                            End If
                            Dim allowedSites As StreamReader = New StreamReader("lists\" & userName & "sites")

                            Do While allowedSites.Peek <> -1
                                Dim allowedSite As String = allowedSites.ReadLine()

                                Dim proxyText As String = File.ReadAllText("lists\" & userName & "proxy")
                                proxyText = proxyText.Replace(vbCrLf, vbLf)

                                Dim proxyLines() As String = proxyText.Split(New Char() {ControlChars.Lf, ControlChars.Cr})
                                proxyLines(164) = vbCrLf
                                proxyLines(165) = "GoodDomains[i++] = " & Chr(34) & allowedSite & Chr(34) & ";"
                                File.WriteAllText("lists\" & userName & "proxy", String.Join(vbCrLf, proxyLines))
                            Loop
                            allowedSites.Close()

                        End If

                        '15//////////////////////////////////////////
                        Dim gamblingViolenceDrugs As Boolean = ((CheckBox1.Checked = False) And (CheckBox2.Checked And (CheckBox3.Checked And CheckBox4.Checked)))
                        ' CheckBox2, 3 and 4 without 1 give marker "15" and template "proxy15".
                        ' Together the blocks cover the fifteen non-empty combinations of four
                        ' boxes, each mapped to its own marker and template.
                        If gamblingViolenceDrugs Then
                            Dim markerFile As StreamWriter
                            markerFile = File.CreateText("lists\" & ListBox1.SelectedItem & "15")
                            markerFile.Close()
                            Dim userName As String = ListBox1.SelectedItem
                            If File.Exists("lists\" & ListBox1.SelectedItem & "proxy") Then
                                File.Delete("lists\" & ListBox1.SelectedItem & "proxy")

                                File.Copy("lists\proxy15", "lists\" & ListBox1.SelectedItem & "proxy")
                            End If
                            Dim allowedSites As StreamReader = New StreamReader("lists\" & userName & "sites")

                            Do While allowedSites.Peek <> -1
                                Dim allowedSite As String = allowedSites.ReadLine()

                                Dim proxyText As String = File.ReadAllText("lists\" & userName & "proxy")
                                proxyText = proxyText.Replace(vbCrLf, vbLf)

                                Dim proxyLines() As String = proxyText.Split(New Char() {ControlChars.Lf, ControlChars.Cr})
                                proxyLines(164) = vbCrLf
                                proxyLines(165) = "GoodDomains[i++] = " & Chr(34) & allowedSite & Chr(34) & ";"
                                File.WriteAllText("lists\" & userName & "proxy", String.Join(vbCrLf, proxyLines))
                            Loop
                            allowedSites.Close()
                        End If
                    End If

                End If
            End If
        End If
        ' When cftemp exists, the off branch is skipped as well, matching the check before the on
        ' branch.
        If File.Exists("lists\cftemp") Then
            Exit Sub
        End If
        ' The off branch restores the blank template, swaps the markers back, removes the two
        ' Firefox lines the on branch added, and rebuilds the Chrome shortcuts without arguments.
        If RadioButton2.Checked = True Then
            ' This is the same selection test as the on branch. Nothing or an empty entry shows a
            ' message and changes no file.
            Dim noUser As Boolean = (ListBox1.SelectedItem = "")
            If noUser Then
                MsgBox("Please select a user name.")
            Else

                ' As in the on branch, the blank template is copied only over an existing per-user
                ' proxy file. A user who was never filtered gets none.
                If File.Exists("lists\" & ListBox1.SelectedItem & "proxy") Then
                    ' For a user "bob", "lists\bobproxy" is replaced by a copy of
                    ' "lists\blankproxy". Both branches use the same per-user file name.
                    File.Delete("lists\" & ListBox1.SelectedItem & "proxy")
                    ' If blankproxy is missing, Copy throws after the delete above, leaving the
                    ' user with no proxy file.
                    File.Copy("lists\blankproxy", "lists\" & ListBox1.SelectedItem & "proxy")
                End If
                ' Both "load" and "unload" markers are removed here; the on branch removes only
                ' "unload".
                If File.Exists("lists\" & ListBox1.SelectedItem & "load") Then
                    File.Delete("lists\" & ListBox1.SelectedItem & "load")
                End If
                If File.Exists("lists\" & ListBox1.SelectedItem & "unload") Then
                    File.Delete("lists\" & ListBox1.SelectedItem & "unload")
                End If
                ' A "changeoff" marker becomes "changeon". When there is no "changeoff", neither
                ' marker is touched.
                If File.Exists("lists\" & ListBox1.SelectedItem & "changeoff") Then
                    ' Example: with "changeoff" present and "changeon" absent, the user ends with
                    ' "changeon" only. With both present, only "changeoff" is removed.
                    File.Delete("lists\" & ListBox1.SelectedItem & "changeoff")
                    If Not File.Exists("lists\" & ListBox1.SelectedItem & "changeon") Then
                        Dim sw As StreamWriter
                        sw = File.CreateText("lists\" & ListBox1.SelectedItem & "changeon")
                        sw.Close()
                    End If
                End If
                ' contenton is removed before contentoff is created, so the off branch reaches the
                ' same marker state even for a user the on branch never touched.
                If File.Exists("lists\" & ListBox1.SelectedItem & "contenton") Then
                    File.Delete("lists\" & ListBox1.SelectedItem & "contenton")
                End If
                ' Appending empty text creates "contentoff" if it is missing. The user is left
                ' with "contentoff" and no "contenton".
                File.AppendAllText("lists\" & ListBox1.SelectedItem & "contentoff", "")
                'content filter off function
                If Directory.Exists("C:\Documents and Settings\" & ListBox1.SelectedItem & "\Application Data\Mozilla\Firefox\Profiles\") Then
                    ' The root folder and top-level-only search match the on branch, so every
                    ' profile folder it appended to is visited again here.
                    Dim subdirectoryEntries As String() = Directory.GetDirectories("C:\Documents and Settings\" & ListBox1.SelectedItem & "\Application Data\Mozilla\Firefox\Profiles\", "*.*", _
                                     SearchOption.TopDirectoryOnly)
                    Dim subdirectory As String
                    For Each subdirectory In subdirectoryEntries
                        ' A folder without prefs.js holds none of the on branch's lines.
                        If Not File.Exists("" & subdirectory & "\prefs.js") Then Continue For
                        ' A prefstemp.js left from an interrupted run is removed first. The
                        ' writers below append, so a leftover would otherwise be merged into the
                        ' new prefs.js.
                        If File.Exists("" & subdirectory & "\prefstemp.js") Then
                            ' Only the leftover file is removed. prefs.js itself is not touched
                            ' until the first pass has copied its kept lines.
                            File.Delete("" & subdirectory & "\prefstemp.js")
                        End If
                        ' prefs.js is filtered in two passes through prefstemp.js. Each pass drops
                        ' every line exactly equal to one of the two lines the on branch appends,
                        ' and a line with other spacing or quoting is kept. prefstemp.js is
                        ' created empty before each pass, so File.Move finds it even when no line
                        ' is kept.
                        File.AppendAllText("" & subdirectory & "\prefstemp.js", "")
                        ' prefs.js is read by one reader while prefstemp.js grows beside it. They
                        ' are different files, so the rewrite never reads its own output.
                        Dim sr As New StreamReader("" & subdirectory & "\" & "prefs.js")
                        Do While sr.Peek <> -1
                            Dim line As String = sr.ReadLine()
                            Dim quoteMark As String = """"
                            ' Example: after two on runs the file holds two identical autoconfig
                            ' lines. Both equal this string and neither is copied, while every
                            ' other line, including the network.proxy.type lines, passes on to the
                            ' second pass.
                            If line = "user_pref(" & quoteMark & "network.proxy.autoconfig_url" & quoteMark & ", " & quoteMark & "file:///C:/Windows/system32/drivers/etc/proxy" & quoteMark & ");" Then
                                'don't write
                            Else
                                ' A new append-mode writer is opened and closed for each kept
                                ' line. WriteLine ends every kept line with CRLF, including the
                                ' last one, even if the original last line had no line end.
                                Dim sw As New StreamWriter("" & subdirectory & "\prefstemp.js", True)
                                sw.WriteLine(line)
                                sw.Close()
                            End If
                        Loop
                        ' The reader must be closed before prefs.js is deleted. While it is open,
                        ' this process still holds the file and the delete would fail.
                        sr.Close()
                        ' prefs.js is deleted first because File.Move fails when the destination
                        ' exists. The move also uses up prefstemp.js, so the second pass starts
                        ' with no temporary file.
                        File.Delete("" & subdirectory & "\prefs.js")
                        ' After the move, prefs.js holds every original line except the autoconfig
                        ' entries.
                        File.Move("" & subdirectory & "\prefstemp.js", "" & subdirectory & "\prefs.js")
                        'second file
                        File.AppendAllText("" & subdirectory & "\prefstemp.js", "")
                        ' The second pass reads the file the first pass produced, so both removals
                        ' apply to the same content one after the other.
                        Dim sr2 As StreamReader = New StreamReader("" & subdirectory & "\prefs.js")
                        Do While sr2.Peek <> -1
                            Dim line2 As String = sr2.ReadLine()
                            Dim quoteMark As String = """"
                            ' Only network.proxy.type lines with the value 2, written in exactly
                            ' this form, are dropped. A network.proxy.type line with any other
                            ' value is kept.
                            If line2 = "user_pref(" & quoteMark & "network.proxy.type" & quoteMark & ", 2);" Then
                                'dont write
                            Else
                                Dim sw As New StreamWriter("" & subdirectory & "\prefstemp.js", True)
                                sw.WriteLine(line2)
                                sw.Close()
                            End If
                        Loop
                        ' The reader is closed before the delete, in the same order as the first
                        ' pass.
                        sr2.Close()
                        File.Delete("" & subdirectory & "\prefs.js")
                        ' Example: a prefs.js with other lines plus both appended lines ends up
                        ' holding the other lines only, each ending in CRLF.
                        File.Move("" & subdirectory & "\prefstemp.js", "" & subdirectory & "\prefs.js")
                    Next
                End If
                'chrome start''''

                Dim xpDesktopShortcut As Boolean = File.Exists("c:\documents and settings\" & ListBox1.SelectedItem & "\desktop\Google Chrome.lnk") And (Not (Directory.Exists("c:\users\public")))

                ' The Chrome shortcut reset runs whether or not the user has a Firefox
                ' profile folder.
                If xpDesktopShortcut Then
                    ' This is the same delete-then-rebuild as the on branch's Documents and
                    ' Settings desktop block, so the saved shortcut starts from nothing.
                    File.Delete("c:\documents and settings\" & ListBox1.SelectedItem & "\desktop\Google Chrome.lnk")

                    Dim wsh As New WshShell
                    Dim wst As WshShortcut
                    wst = wsh.CreateShortcut("c:\documents and settings\" & ListBox1.SelectedItem & "\desktop\Google Chrome.lnk")
                    ' With no Arguments set, the rebuilt shortcut starts Chrome without the
                    ' flag the on branch added.
                    wst.TargetPath = "C:\Documents and Settings\" & ListBox1.SelectedItem & "\Local Settings\Application Data\Google\Chrome\Application\chrome.exe"
                    wst.IconLocation = "C:\Documents and Settings\" & ListBox1.SelectedItem & "\Local Settings\Application Data\Google\Chrome\Application\chrome.exe"
                    wst.Save()
                End If
                Dim xpStartMenuShortcut As Boolean = File.Exists("c:\documents and settings\" & ListBox1.SelectedItem & "\Start Menu\Programs\Google Chrome\Google Chrome.lnk") And (Not (Directory.Exists("c:\users\public")))

                If xpStartMenuShortcut Then
                    File.Delete("c:\documents and settings\" & ListBox1.SelectedItem & "\Start Menu\Programs\Google Chrome\Google Chrome.lnk")

                    Dim wsh As New WshShell
                    Dim wst As WshShortcut
                    wst = wsh.CreateShortcut("c:\documents and settings\" & ListBox1.SelectedItem & "\Start Menu\Programs\Google Chrome\Google Chrome.lnk")
                    wst.TargetPath = "C:\Documents and Settings\" & ListBox1.SelectedItem & "\Local Settings\Application Data\Google\Chrome\Application\chrome.exe"
                    wst.IconLocation = "C:\Documents and Settings\" & ListBox1.SelectedItem & "\Local Settings\Application Data\Google\Chrome\Application\chrome.exe"
                    wst.Save()
                End If

                '//////////////////////////////////////////////////////////////////////////////////////////////////

                If File.Exists("c:\users\" & ListBox1.SelectedItem & "\desktop\Google Chrome.lnk") Then
                    ' Only the file's existence is tested, so this shortcut is rebuilt even if the
                    ' on branch never changed it.
                    File.Delete("c:\users\" & ListBox1.SelectedItem & "\desktop\Google Chrome.lnk")

                    Dim wsh As New WshShell
                    Dim wst As WshShortcut
                    wst = wsh.CreateShortcut("c:\users\" & ListBox1.SelectedItem & "\desktop\Google Chrome.lnk")
                    wst.TargetPath = "C:\users\" & ListBox1.SelectedItem & "\AppData\Local\Google\Chrome\Application\chrome.exe"
                    wst.IconLocation = "C:\users\" & ListBox1.SelectedItem & "\AppData\Local\Google\Chrome\Application\chrome.exe"
                    wst.Save()
                End If
                '////////////////////////////////////////////////////////////////////////////////////////////

                If File.Exists("c:\users\" & ListBox1.SelectedItem & "\AppData\Roaming\Microsoft\Windows\Start Menu\Programs\Google Chrome\Google Chrome.lnk") Then
                    ' The roaming Start Menu shortcut is handled last, in the same order as in the
                    ' on branch.
                    File.Delete("c:\users\" & ListBox1.SelectedItem & "\AppData\Roaming\Microsoft\Windows\Start Menu\Programs\Google Chrome\Google Chrome.lnk")

                    Dim wsh As New WshShell
                    Dim wst As WshShortcut
                    wst = wsh.CreateShortcut("c:\users\" & ListBox1.SelectedItem & "\AppData\Roaming\Microsoft\Windows\Start Menu\Programs\Google Chrome\Google Chrome.lnk")
                    wst.TargetPath = "C:\users\" & ListBox1.SelectedItem & "\AppData\Local\Google\Chrome\Application\chrome.exe"
                    wst.IconLocation = "C:\users\" & ListBox1.SelectedItem & "\AppData\Local\Google\Chrome\Application\chrome.exe"
                    wst.Save()
                End If
                'chrome end''''''''

                Form26.Show()
                ' Unlike the on branch, the browser warning goes into Label20 on this form, while
                ' the separate form's Label1 only names the user.
                Form26.Label1.Text = "Internet Filter turned off for user: " & ListBox1.SelectedItem
                Label20.Text = "Content filtering is OFF for " & ListBox1.SelectedItem & ". DO NOT OPEN YOUR BROWSER FOR 20 SECONDS! HIT OKAY FOR CHANGES TO BE MADE!"
                'delete categories
                If File.Exists("lists\" & ListBox1.SelectedItem & "0") Then
                    ' The category markers are removed after the shortcuts and the message, so a
                    ' user switched off keeps none of the markers 0 to 11 or 13 to 15.
                    File.Delete("lists\" & ListBox1.SelectedItem & "0")
                End If
                If File.Exists("lists\" & ListBox1.SelectedItem & "1") Then
                    File.Delete("lists\" & ListBox1.SelectedItem & "1")
                End If
                If File.Exists("lists\" & ListBox1.SelectedItem & "2") Then
                    File.Delete("lists\" & ListBox1.SelectedItem & "2")
                End If
                If File.Exists("lists\" & ListBox1.SelectedItem & "3") Then
                    File.Delete("lists\" & ListBox1.SelectedItem & "3")
                End If
                If File.Exists("lists\" & ListBox1.SelectedItem & "4") Then
                    File.Delete("lists\" & ListBox1.SelectedItem & "4")
                End If
                If File.Exists("lists\" & ListBox1.SelectedItem & "5") Then
                    File.Delete("lists\" & ListBox1.SelectedItem & "5")
                End If
                If File.Exists("lists\" & ListBox1.SelectedItem & "6") Then
                    File.Delete("lists\" & ListBox1.SelectedItem & "6")
                End If
                If File.Exists("lists\" & ListBox1.SelectedItem & "7") Then
                    File.Delete("lists\" & ListBox1.SelectedItem & "7")
                End If
                If File.Exists("lists\" & ListBox1.SelectedItem & "8") Then
                    File.Delete("lists\" & ListBox1.SelectedItem & "8")
                End If
                If File.Exists("lists\" & ListBox1.SelectedItem & "9") Then
                    File.Delete("lists\" & ListBox1.SelectedItem & "9")
                End If
                If File.Exists("lists\" & ListBox1.SelectedItem & "10") Then
                    File.Delete("lists\" & ListBox1.SelectedItem & "10")
                End If
                If File.Exists("lists\" & ListBox1.SelectedItem & "11") Then
                    File.Delete("lists\" & ListBox1.SelectedItem & "11")
                End If
                ' The last three markers are removed in a loop without File.Exists checks.
                ' File.Delete does not throw for a file that does not exist, as long as the lists
                ' folder exists.
                For Each category As String In {"13", "14", "15"}
                    File.Delete("lists\" & ListBox1.SelectedItem & category)
                Next
                'delete categories end
                CheckBox1.Checked = False
                ' The boxes are cleared only after every file change, so the form shows no
                ' category once the user's category markers are gone.
                CheckBox2.Checked = False
                CheckBox3.Checked = False
                CheckBox4.Checked = False
            End If
        End If

    End Sub
End Class
