Imports System.IO
Partial Public Class Form2
    Inherits System.Windows.Forms.Form

    Friend WithEvents Label3 As System.Windows.Forms.Label

    ''' <summary>
    ''' Two elements; the add loop below writes only element 1.
    ''' </summary>
    Dim blockArray(1) As String
    Private i As Integer

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        Dim pcuser As String
        pcuser = ListBox1.SelectedItem
        Dim listInfo As System.IO.FileInfo
        If System.IO.File.Exists("lists\" & pcuser) = True Then
            listInfo = My.Computer.FileSystem.GetFileInfo("lists\" & pcuser)
            Threading.Thread.Sleep(1000)
            If System.IO.File.Exists("lists\" & pcuser) = True Then
                Label3.Text = ""
                Threading.Thread.Sleep(500)
                Dim objReader As New StreamReader("lists\" & pcuser)
                Dim lineRead As String
                Do While objReader.Peek() <> -1
                    lineRead = objReader.ReadLine()
                    If lineRead = "203.0.113.10 " & ListBox3.SelectedItem Then
                        MsgBox("Error: " & ListBox3.SelectedItem & " already in user's block list.")
                        Label3.Text = "web blocker"
                    End If
                Loop
                objReader.Close()
                If Label3.Text <> "web blocker" Then
                    Dim writeText As StreamWriter
                    ' Opens in append mode, so existing entries are kept.
                    writeText = New StreamWriter("lists\" & pcuser, True)
                    If ListBox3.SelectedItem = "" Then
                        MsgBox("Please enter website address.")
                        writeText.Close()
                    Else
                        ' 210000 bytes is the cap; a file of 210001 bytes refuses the add even
                        ' though nothing is written.
                        If listInfo.Length > 210000 Then
                            MsgBox("The size of the user's block list is too large. Please delete unwanted sites from the list.")
                            writeText.Close()
                        Else
                            writeText.WriteLine("203.0.113.10 " & ListBox3.SelectedItem)
                            writeText.WriteLine("203.0.113.10 www." & ListBox3.SelectedItem)
                            For i = 1 To 1
                                writeText.Write(blockArray(i))
                                writeText.Close()
                            Next
                            Form21.Show()
                            Form21.Label1.Text = "'" & ListBox3.SelectedItem & "' was successfully added to " & ListBox1.SelectedItem & "'s block list. You may need to reload your web browser for changes to take place."
                            ' Both branches end with changeon present and changeoff deleted.
                            If System.IO.File.Exists("lists\" & ListBox1.SelectedItem & "changeon") = True Then
                                If System.IO.File.Exists("lists\" & ListBox1.SelectedItem & "changeoff") = True Then
                                    File.Delete("lists\" & ListBox1.SelectedItem & "changeoff")
                                End If
                            Else
                                Dim create As StreamWriter

                                create = File.CreateText("lists\" & ListBox1.SelectedItem & "changeon")
                                create.Close()

                                If System.IO.File.Exists("lists\" & ListBox1.SelectedItem & "changeoff") = True Then
                                    File.Delete("lists\" & ListBox1.SelectedItem & "changeoff")
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' This refresh runs whenever the list file existed, including after a duplicate or a
            ' refused add.
            ListBox2.Items.Clear()
            Dim selectedUser As String
            selectedUser = ListBox1.SelectedItem

            Using readFile As New StreamReader("lists\" & selectedUser), writeFile As StreamWriter = File.CreateText("lists\" & "listboxtemp.txt")
                Dim line As String
                While readFile.Peek <> -1
                    line = readFile.ReadLine
                    ' A line shorter than the 13-character "203.0.113.10 " prefix holds no address.
                    If line.Length < 13 Then
                    Else
                        writeFile.WriteLine(line.Remove(0, 13))
                    End If
                End While
            End Using

            Dim listboxstreamR As New StreamReader("lists\" & "listboxtemp.txt")
            Dim blockedSite As String
            Dim wwwSite As String
            While listboxstreamR.Peek <> -1
                blockedSite = listboxstreamR.ReadLine
                ' Lines come in bare/www pairs, so the second of each pair is read and discarded.
                wwwSite = listboxstreamR.ReadLine
                ListBox2.Items.Add(blockedSite)
            End While
            listboxstreamR.Close()

            ' remove duplicates
            Dim x As Int16
            Dim y As Int16
            For x = 0 To ListBox2.Items.Count - 2 ' By limiting this to Count-2, 
                ' you skip the last item in your loop.
                For y = ListBox2.Items.Count - 1 To x + 1 Step -1
                    ' The inner loop runs from the end down, so RemoveAt(y) never shifts an index
                    ' it has yet to check.
                    If ListBox2.Items(x).ToString = ListBox2.Items(y).ToString Then
                        ListBox2.Items.RemoveAt(y)
                    End If
                Next
            Next
        End If

    End Sub

End Class
