Imports Microsoft.Win32
Imports System.IO
Imports System.ServiceProcess

Partial Public Class Form2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds profile folder names, and the selected one names the block-list file under lists.
    ''' </summary>
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    ''' <summary>
    ''' Holds the addresses from the selected user's block list, without duplicates.
    ''' </summary>
    Public WithEvents ListBox2 As System.Windows.Forms.ListBox
    Friend WithEvents Label1 As System.Windows.Forms.Label

    ''' <summary>
    ''' Each load backs up hosts, installs and starts the two services when absent, rebuilds the
    ''' profile list and lists\sid, and makes sure each user has a block-list file.
    ''' </summary>
    Private Sub Form2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim setup As Boolean
        Dim setup2 As Boolean
        ' The backup is made only once. An existing hostsbak is never overwritten, so it keeps the
        ' first copy taken.
        If File.Exists("c:\windows\system32\drivers\etc\hosts") = True Then
            If File.Exists("c:\windows\system32\drivers\etc\hostsbak") = False Then
                File.Copy("c:\windows\system32\drivers\etc\hosts", "c:\windows\system32\drivers\etc\hostsbak")
            End If
        End If


        ' File.Copy without overwrite throws when the target exists, so the old proxy file is
        ' removed first.
        If File.Exists("c:\windows\system32\drivers\etc\proxy") = True Then
            File.Delete("c:\windows\system32\drivers\etc\proxy")
        End If

        If File.Exists("lists\proxy12") = True Then
            File.Copy("lists\proxy12", "c:\windows\system32\drivers\etc\proxy")
        End If
        Dim kp As ServiceProcess.ServiceController
        Dim service As String
        Dim I As Integer
        Dim Services As ServiceProcess.ServiceController() = ServiceProcess.ServiceController.GetServices
        For I = 0 To Services.Length - 1
            If (Services(I).DisplayName = "Web Blocker Service") = True Then
                setup = True
            End If
        Next
        If setup = False Then
            MsgBox("Setting up The Web Blocker for first time use. This may take 10 seconds.")
            MsgBox("It is extremely imporant that any users you are trying to monitor DO NOT HAVE ADMINISTRATIVE PRIVILEGES on this computer!")
            ' Shell returns at once, so the 5-second sleep gives the batch file time to register
            ' the service. ServiceController.Status throws InvalidOperationException for a service
            ' that does not exist yet.
            Dim setup6 = Shell("installTWBService.bat", vbMinimizedFocus)
            System.Threading.Thread.Sleep(5000)
            kp = New ServiceController("Web Blocker Service")
            kp.Refresh()
            service = kp.Status.ToString
            If kp.Status.ToString = "Stopped" Then
                kp.Start()
            End If
        End If

        Dim kp2 As ServiceProcess.ServiceController
        Dim service2 As String
        Dim I2 As Integer
        Dim Services2 As ServiceProcess.ServiceController() = ServiceProcess.ServiceController.GetServices
        For I2 = 0 To Services2.Length - 1
            If (Services2(I2).DisplayName = "Web Blocker Service URL") = True Then
                setup2 = True
            End If
        Next
        If setup2 = False Then
            Dim setup6 = Shell("installTWBServiceURL.bat", vbMinimizedFocus)
            System.Threading.Thread.Sleep(5000)
            kp2 = New ServiceController("Web Blocker Service URL")
            kp2.Refresh()
            service2 = kp2.Status.ToString
            If kp2.Status.ToString = "Stopped" Then
                kp2.Start()
            End If
        End If

        Dim kp12 As ServiceProcess.ServiceController
        Dim service12 As String
        Do While I < Services.Length
            If (Services(I).DisplayName = "Web Blocker Service") = True Then
                setup = True
            End If
            I = I + 1
        Loop
        ' setup is set only by the first scan, so this block runs only for a service that existed
        ' before this load. A newly installed one was started above.
        If setup = True Then
            kp12 = New ServiceController("Web Blocker Service")
            kp12.Refresh()
            service12 = kp12.Status.ToString
            If kp12.Status.ToString = "Stopped" Then
                kp12.Start()
            End If
        End If
        Dim kp13 As ServiceProcess.ServiceController
        Dim service13 As String
        Do While I < Services.Length
            If (Services(I).DisplayName = "Web Blocker Service URL") = True Then
                setup2 = True
            End If
            I = I + 1
        Loop
        If setup2 = True Then
            kp13 = New ServiceController("Web Blocker Service URL")
            kp13.Refresh()
            service13 = kp13.Status.ToString
            If kp13.Status.ToString = "Stopped" Then
                kp13.Start()
            End If
        End If
        If Directory.Exists("C:\users") = True Then
            Dim profiles As String() = Directory.GetDirectories("C:\users", "*.*", _
                                          SearchOption.TopDirectoryOnly)

            For Each profile As String In profiles
                ListBox1.Items.Add(profile.Remove(0, 9))
            Next
            Dim pfolder As String
            Dim pfolder2 As String
            Dim index As Integer
            If ListBox1.Items.Count > 0 Then
                Dim W As StreamWriter
                W = New StreamWriter("lists\userfolder")
                For index = 0 To ListBox1.Items.Count - 1 Step 1
                    pfolder = ListBox1.Items.Item(index)
                    W.WriteLine(pfolder)


                Next index
                W.Close()
                ListBox1.Items.Clear()
            End If
            Dim R As StreamReader
            R = New StreamReader("lists\userfolder")
            Dim T As StreamWriter
            Dim line As String
            T = New StreamWriter("lists\userfoldertemp")

            ' ReadLine returns Nothing at end of file, and this loop writes it before the test,
            ' which leaves a blank last line. Each pass removes one exact, case-sensitive system
            ' profile name.
            Do

                line = R.ReadLine
                If (line = "Public") = False Then
                    T.WriteLine(line)
                End If
            Loop Until line Is Nothing

            R.Close()
            T.Close()
            File.Delete("lists\userfolder")
            File.Move("lists\userfoldertemp", "lists\userfolder")
            Dim Z As StreamReader
            Z = New StreamReader("lists\userfolder")
            Dim B As StreamWriter
            Dim line2 As String
            B = New StreamWriter("lists\userfoldertemp")

            Do

                line2 = Z.ReadLine
                If (line2 = "All Users") = False Then
                    B.WriteLine(line2)
                End If
            Loop Until line2 Is Nothing

            Z.Close()
            B.Close()
            File.Delete("lists\userfolder")
            File.Move("lists\userfoldertemp", "lists\userfolder")
            Dim Y As StreamReader
            Y = New StreamReader("lists\userfolder")
            Dim A As StreamWriter
            Dim line3 As String
            A = New StreamWriter("lists\userfoldertemp")

            Do

                line3 = Y.ReadLine
                If (line3 = "Default") = False Then
                    A.WriteLine(line3)
                End If
            Loop Until line3 Is Nothing

            Y.Close()
            A.Close()
            File.Delete("lists\userfolder")
            File.Move("lists\userfoldertemp", "lists\userfolder")
            Dim X As StreamReader
            X = New StreamReader("lists\userfolder")
            Dim J As StreamWriter
            Dim line4 As String
            J = New StreamWriter("lists\userfoldertemp")

            Do

                line4 = X.ReadLine
                If (line4 = "Default User") = False Then
                    J.WriteLine(line4)
                End If
            Loop Until line4 Is Nothing

            X.Close()
            J.Close()
            File.Delete("lists\userfolder")
            File.Move("lists\userfoldertemp", "lists\userfolder")
            Dim F As StreamReader
            F = New StreamReader("lists\userfolder")
            File.Delete("lists\userfoldertemp")
            Dim EW As StreamWriter
            EW = File.CreateText("lists\userfoldertemp")
            Dim line5 As String
            ' This pass drops the blank lines left by the filter passes above, so no empty profile
            ' name reaches ListBox1.
            Do While F.Peek() <> -1
                line5 = F.ReadLine
                If line5 <> "" Then
                    EW.WriteLine(line5)
                End If

            Loop
            F.Close()
            EW.Close()
            Dim A1 As StreamReader
            A1 = New StreamReader("lists\userfoldertemp")

            Do While A1.Peek() <> -1
                pfolder2 = A1.ReadLine()
                ListBox1.Items.Add(pfolder2)
            Loop

            ' "All Users" is filtered out of the file but offered again here as the last choice in
            ' the list.
            ListBox1.Items.Add("All Users")
            A1.Close()
        Else
            Dim profiles As String() = Directory.GetDirectories("C:\Documents and Settings", "*.*", _
                                         SearchOption.TopDirectoryOnly)
            For Each profile As String In profiles
                ' "C:\Documents and Settings\" is 26 characters, so the profile folder name is all
                ' that is left.
                ListBox1.Items.Add(profile.Remove(0, 26))
            Next

            Dim pfolder As String
            Dim pfolder3 As String
            Dim index As Integer
            If ListBox1.Items.Count > 0 Then
                Dim W As StreamWriter
                W = New StreamWriter("lists\userfolder")
                For index = 0 To ListBox1.Items.Count - 1 Step 1
                    pfolder = ListBox1.Items.Item(index)
                    W.WriteLine(pfolder)


                Next index
                W.Close()
                ListBox1.Items.Clear()
                Dim R As StreamReader
                R = New StreamReader("lists\userfolder")
                Dim T As StreamWriter
                Dim line As String
                T = New StreamWriter("lists\userfoldertemp")

                Do

                    line = R.ReadLine
                    If (line = "Owner") = False Then
                        T.WriteLine(line)
                    End If
                Loop Until line Is Nothing

                R.Close()
                T.Close()
                File.Delete("lists\userfolder")
                File.Move("lists\userfoldertemp", "lists\userfolder")
                Dim Z As StreamReader
                Z = New StreamReader("lists\userfolder")
                Dim B As StreamWriter
                Dim line2 As String
                B = New StreamWriter("lists\userfoldertemp")

                Do

                    line2 = Z.ReadLine
                    If (line2 = "Default User") = False Then
                        B.WriteLine(line2)
                    End If
                Loop Until line2 Is Nothing

                Z.Close()
                B.Close()
                File.Delete("lists\userfolder")
                File.Move("lists\userfoldertemp", "lists\userfolder")


                Dim Y As StreamReader
                Y = New StreamReader("lists\userfolder")
                Dim A As StreamWriter
                Dim line3 As String
                A = New StreamWriter("lists\userfoldertemp")

                Do

                    line3 = Y.ReadLine
                    If (line3 = "LocalService") = False Then
                        A.WriteLine(line3)
                    End If
                Loop Until line3 Is Nothing

                Y.Close()
                A.Close()
                File.Delete("lists\userfolder")
                File.Move("lists\userfoldertemp", "lists\userfolder")

                Dim X As StreamReader
                X = New StreamReader("lists\userfolder")
                Dim J As StreamWriter
                Dim line4 As String
                J = New StreamWriter("lists\userfoldertemp")

                Do

                    line4 = X.ReadLine
                    If (line4 = "NetworkService") = False Then
                        J.WriteLine(line4)
                    End If
                Loop Until line4 Is Nothing

                X.Close()
                J.Close()
                File.Delete("lists\userfolder")
                File.Move("lists\userfoldertemp", "lists\userfolder")
            End If
            Dim F As StreamReader
            F = New StreamReader("lists\userfolder")
            File.Delete("lists\userfoldertemp")
            Dim EW As StreamWriter
            EW = File.CreateText("lists\userfoldertemp")
            Dim line5 As String
            Do While F.Peek() <> -1
                line5 = F.ReadLine
                If line5 <> "" Then
                    EW.WriteLine(line5)
                End If

            Loop

            F.Close()
            EW.Close()
            Dim A1 As StreamReader
            A1 = New StreamReader("lists\userfoldertemp")

            Do While A1.Peek() <> -1
                pfolder3 = A1.ReadLine()
                ListBox1.Items.Add(pfolder3)
            Loop
            A1.Close()
        End If

        Dim Key, Subkey As RegistryKey

        Key = Registry.LocalMachine
        ' ProfileList has one subkey per account, each with a ProfileImagePath value. Opening it
        ' writable needs administrator rights.
        Subkey = Key.OpenSubKey("Software\Microsoft\Windows NT\CurrentVersion\ProfileList\", True)


        If (File.Exists("lists\sid") = True) Then
            Try
                ' The exclusive open checks whether another process holds lists\sid. On
                ' IOException it waits 500 ms, then deletes anyway so the file is rebuilt from
                ' scratch.
                Dim selectedfile As FileStream = File.Open("lists\sid", FileMode.Open, FileAccess.Read, FileShare.None)
                selectedfile.Close()
                selectedfile.Dispose()
            Catch exp As IOException
                System.Threading.Thread.Sleep(500)
            End Try

            File.Delete("lists\sid")

        End If
        For Each Keyy As String In Subkey.GetSubKeyNames
            Dim Sub2 As RegistryKey

            Sub2 = Subkey.OpenSubKey(Keyy)

            If (Directory.Exists("c:\users\public") = False) Then


                Dim Key2, Subkey2 As RegistryKey
                Key2 = Registry.LocalMachine

                Subkey2 = Key2.OpenSubKey("Software\Microsoft\Windows NT\CurrentVersion\ProfileList\" & Keyy, True)

                For Each item As String In Subkey2.GetValueNames()

                    ' This name test is case-sensitive, and so is the GetValue lookup below under
                    ' Mono, so both spell the name alike.
                    If item = "ProfileImagePath" Then
                        Dim home As String
                        home = Subkey2.GetValue("ProfileImagePath")
                        Dim home2 As String
                        home2 = home.Remove(0, 26)
                        Dim last_pos As Integer = home2.LastIndexOf("\")
                        Dim user As String = home2.Substring(last_pos + 1)

                        Dim File2 As StreamWriter
                        ' lists\sid holds pairs of lines: the lowercase profile folder name, then
                        ' the ProfileList subkey name for that profile. It is appended in that
                        ' order.
                        File2 = New StreamWriter("lists\sid", True)
                        File2.WriteLine(user.ToLower)


                        File2.Close()
                        Dim File4 As StreamWriter
                        File4 = New StreamWriter("lists\sid", True)
                        File4.WriteLine(Keyy)


                        File4.Close()

                    End If
                Next
                Subkey2.Close()
            ElseIf (Directory.Exists("c:\users\public") = True) Then


                Dim Key2, Subkey2 As RegistryKey
                Key2 = Registry.LocalMachine

                Subkey2 = Key2.OpenSubKey("Software\Microsoft\Windows NT\CurrentVersion\ProfileList\" & Keyy, True)

                For Each item As String In Subkey2.GetValueNames()

                    If item = "ProfileImagePath" Then
                        Dim home As String
                        home = Subkey2.GetValue("ProfileImagePath")
                        Dim home2 As String
                        home2 = home.Remove(0, 9)
                        Dim last_pos As Integer = home2.LastIndexOf("\")
                        Dim user As String = home2.Substring(last_pos + 1)

                        Dim File2 As StreamWriter
                        File2 = New StreamWriter("lists\sid", True)
                        File2.WriteLine(user.ToLower)


                        File2.Close()
                        Dim File4 As StreamWriter
                        File4 = New StreamWriter("lists\sid", True)
                        File4.WriteLine(Keyy)


                        File4.Close()

                    End If
                Next
                Subkey2.Close()
            End If

            Sub2.Close()
        Next Keyy
        Subkey.Close()


        ' These forms are shown on every load until the matching marker file exists in lists.
        If Directory.Exists("c:\program files\trend micro") = True Then
            If File.Exists("lists\trend") = False Then
                Form28.Show()
            End If
        End If
        If Directory.Exists("c:\program files\mcafee") = True Then
            If File.Exists("lists\mcafee") = False Then
                Form29.Show()
            End If
        End If
        If File.Exists("lists\userfolder") = True Then
            Dim R As StreamReader
            R = New StreamReader("lists\userfolder")
            Dim line As String
            Do While R.Peek <> -1
                line = R.ReadLine
                ' This creates an empty block-list file for each listed profile that lacks one.
                ' Existing lists are left as they are.
                If line <> "" And line <> "All Users" And line <> "Default Users" Then
                    If File.Exists("lists\" & line) = False Then
                        Dim W As StreamWriter
                        W = File.CreateText("lists\" & line)

                        W.Close()

                    End If
                End If
            Loop
            R.Close()
        End If

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        If ListBox2.Items.Count = 0 Then
            MsgBox("Error: " & ListBox1.SelectedItem & "'s block list has no added addresses.")
            Exit Sub
        End If
        If MsgBox("Delete all addresses from " & ListBox1.SelectedItem & "'s block list?", vbYesNo, "The Web Blocker") = vbYes Then
            Dim username As String
            username = ListBox1.SelectedItem
            ' The file is recreated empty rather than only deleted, because later reads open
            ' "lists\" & user name and fail when it is missing.
            File.Delete("lists\" & username)
            Dim newFile As StreamWriter
            newFile = File.CreateText("lists\" & username)
            newFile.Close()
            ListBox2.Items.Clear()
            Form27.Show()
            Form27.Label1.Text = "All sites deleted, please do not open your web browser for 20 seconds."

            ' Each clear flips the marker. An existing changeon file is removed; otherwise
            ' changeon is created and any changeoff is removed.
            If (File.Exists("lists\" & ListBox1.SelectedItem & "changeon")) = True Then
                File.Delete("lists\" & ListBox1.SelectedItem & "changeon")
            Else
                Dim file2 As StreamWriter
                file2 = File.CreateText("lists\" & ListBox1.SelectedItem & "changeon")
                file2.Close()
                If (File.Exists("lists\" & ListBox1.SelectedItem & "changeoff")) = True Then
                    File.Delete("lists\" & ListBox1.SelectedItem & "changeoff")
                End If
            End If

        End If

    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' In Visual Basic, Nothing compares equal to "", so this also catches the case where no
        ' item is selected.
        If ListBox1.SelectedItem = "" Then
            MsgBox("Please select a user name.")
        ElseIf ListBox2.SelectedItem = "" Then
            MsgBox("Please select an address to delete.")
        Else

            Dim filename As String
            filename = ListBox1.SelectedItem
            ' File.Copy does not overwrite, so listbox.txt is deleted first.
            File.Delete("listbox.txt")

            File.Copy("lists\" & filename, "listbox.txt")

            Dim fle As StreamReader
            ' This file comes from the refresh at the end of this handler, with prefixes already
            ' stripped, so it reflects the list last loaded into ListBox2.
            fle = File.OpenText("lists\listboxtemp.txt")
            Dim arrSites(4095) As String
            Dim arrWwwSites(4095) As String
            Dim I As Integer

            I = 0
            ' Entries are two lines each and are read as pairs. The arrays hold 4096 pairs, and a
            ' longer file throws IndexOutOfRangeException.
            Do While fle.Peek() <> -1
                arrSites(I) = fle.ReadLine()
                arrWwwSites(I) = fle.ReadLine()
                I = I + 1
            Loop

            ' close the file
            fle.Close()

            If MsgBox("Delete '" & ListBox2.SelectedItem & "' from " & ListBox1.SelectedItem & "'s block list?", vbYesNo, "The Web Blocker") = vbYes Then
                Dim yes As Boolean = False

                Dim reader As StreamReader
                reader = File.OpenText("lists\listboxtemp.txt")
                File.Delete("lists\listboxtemp2.txt")

                Dim writer As StreamWriter
                writer = File.CreateText("lists\listboxtemp2.txt")
                Dim index As Integer

                index = 0
                Do While reader.Peek() <> -1
                    arrSites(index) = reader.ReadLine()
                    arrWwwSites(index) = reader.ReadLine()
                    ' The whole two-line entry is dropped when its first line matches. Every
                    ' matching entry is dropped, not only the first.
                    If (arrSites(index) <> ListBox2.SelectedItem) Then
                        ' The 13-character prefix is put back on both lines so the rewritten file
                        ' keeps the format that the refresh below strips.
                        writer.WriteLine("203.0.113.10 " & arrSites(index))
                        writer.WriteLine("203.0.113.10 " & arrWwwSites(index))
                    Else
                        yes = True
                    End If
                    index = index + 1
                Loop


                writer.Close()
                reader.Close()
                ' The old file is deleted before the copy because File.Copy will not replace an
                ' existing target.
                File.Delete("lists\" & filename)
                File.Copy("lists\listboxtemp2.txt", "lists\" & filename)

                Form24.Show()
                Form24.Label1.Text = "SITE DELETED. DO NOT OPEN YOUR BROWSER FOR 20 SECONDS! YOU MUST HIT OKAY FOR CHANGES TO BE MADE!"
            End If

        End If
        ' The list reload below runs whether or not an entry was deleted, so ListBox2 always
        ' matches the file on disk.
        If ListBox1.SelectedItem = "" Then

            Exit Sub
        End If
        ListBox2.Items.Clear()

        Dim filename2 As String

        filename2 = ListBox1.SelectedItem

        Dim tmp As StreamReader
        tmp = New StreamReader("lists\" & filename2)
        Dim tmp2 As StreamWriter
        tmp2 = File.CreateText("lists\listboxtemp.txt")
        Do While tmp.Peek <> -1
            Dim temp1 As String = tmp.ReadLine
            ' A line shorter than the 13-character prefix holds no address and is skipped.
            If temp1.Length >= 13 Then
                tmp2.WriteLine(temp1.Remove(0, 13))
            End If
        Loop
        tmp.Close()
        tmp2.Close()






        Dim fle2 As StreamReader
        fle2 = New StreamReader("lists\listboxtemp.txt")
        Dim blockedSite As String
        Dim wwwSite As String
        ' Only the first line of each pair is shown. The second is read so the next pass starts on
        ' a pair boundary.
        Do While fle2.Peek <> -1
            blockedSite = fle2.ReadLine
            wwwSite = fle2.ReadLine
            ListBox2.Items.Add(blockedSite)
        Loop
        fle2.Close()

        Dim ctr As Int16
        Dim ctr2 As Int16
        For ctr = 0 To ListBox2.Items.Count - 2
            ' This walks backward so that RemoveAt only shifts items already visited. Int16
            ' counters limit the list to 32767 entries before overflow.
            For ctr2 = ListBox2.Items.Count - 1 To ctr + 1 Step -1
                If ListBox2.Items(ctr).ToString = ListBox2.Items(ctr2).ToString Then
                    ListBox2.Items.RemoveAt(ctr2)
                End If
            Next
        Next ctr



    End Sub

End Class
