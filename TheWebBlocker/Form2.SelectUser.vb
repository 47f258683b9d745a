Imports System.IO
Imports System.ServiceProcess

Partial Public Class Form2
    Inherits System.Windows.Forms.Form

    Friend WithEvents Button4 As System.Windows.Forms.Button
    Public WithEvents ListBox3 As System.Windows.Forms.ListBox
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox3 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox4 As System.Windows.Forms.CheckBox
    Friend WithEvents Label20 As System.Windows.Forms.Label

    ''' <summary>
    ''' Shows the chosen user's settings by reading marker and list files under the relative
    ''' "lists\" folder, so paths depend on the current working directory.
    ''' </summary>
    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedIndexChanged
        ' An empty selection skips the label and control updates here and the block-list load below.
        If ListBox1.SelectedItem = "" Then
        ElseIf ListBox1.SelectedItem <> "All Users" Then
            Label11.Text = "" & ListBox1.SelectedItem & "'s"
            Label13.Text = "" & ListBox1.SelectedItem & "'s"
            Label15.Text = "" & ListBox1.SelectedItem & "'s"
            RadioButton1.Enabled = True
            RadioButton2.Enabled = True
            Button4.Enabled = True
            Button5.Enabled = True
            Button6.Enabled = True
            CheckBox1.Enabled = True
            CheckBox2.Enabled = True
            CheckBox3.Enabled = True
            CheckBox4.Enabled = True
            Label14.Show()
            Label22.Hide()
            ListBox3.Items.Clear()
            ' The "<user>history" file, written by the URL service, holds one visited address a line.
            If File.Exists("lists\" & ListBox1.SelectedItem & "history") Then
                Dim history As StreamReader = File.OpenText("lists\" & ListBox1.SelectedItem & "history")
                While history.Peek <> -1
                    ListBox3.Items.Add(history.ReadLine())
                End While
                history.Close()
            End If
            ' The "<user>sites" file is the blocked-site list; it is created empty so later reads
            ' of it find a file.
            If Not File.Exists("lists\" & ListBox1.SelectedItem & "sites") Then
                Dim site As StreamWriter
                site = File.CreateText("lists\" & ListBox1.SelectedItem & "sites")
                site.Close()
            End If
            ' Filtering state is kept only as whether a "<user>contenton" marker file exists, not
            ' as file content.
            If File.Exists("lists\" & ListBox1.SelectedItem & "contenton") Then
                RadioButton1.Checked = True
            Else
                RadioButton2.Checked = True
            End If
        Else
            ' For "All Users" the labels show the plain name without "'s", and every per-user
            ' control is disabled.
            Label11.Text = "" & ListBox1.SelectedItem & ""
            Label13.Text = "" & ListBox1.SelectedItem & ""
            Label15.Text = "" & ListBox1.SelectedItem & ""
            RadioButton1.Enabled = False
            RadioButton2.Enabled = False
            Button4.Enabled = False
            Button5.Enabled = False
            Button6.Enabled = False
            CheckBox1.Enabled = False
            CheckBox2.Enabled = False
            CheckBox3.Enabled = False
            CheckBox4.Enabled = False
            ListBox3.Items.Clear()
            Label14.Hide()
            Label22.Show()
            Label22.Text = "Internet History can not be shown for All Users."
        End If
        Dim str As String
        If ListBox1.SelectedItem <> "" Then
            Dim blockedSite As String
            Dim line As String
            Dim wwwSite As String
            ListBox2.Items.Clear()
            str = ListBox1.SelectedItem

            ' The block list is named after the user alone; if it is missing, an empty one is
            ' created instead.
            If File.Exists("lists\" & str) Then

                ' The scratch file is overwritten on every selection, so its old contents never
                ' carry over.
                Using fs As StreamReader = New StreamReader("lists\" & str), fs2 As StreamWriter = File.CreateText("lists\listboxtemp.txt")
                    While fs.Peek <> -1
                        line = fs.ReadLine()
                        ' Remove(0, 13) strips the "203.0.113.10 " prefix. A shorter line, such as
                        ' a blank one, holds no address and is skipped.
                        If line.Length >= 13 Then
                            fs2.WriteLine(line.Remove(0, 13))
                        End If
                    End While
                End Using

                Dim fs3 As StreamReader = New StreamReader("lists\listboxtemp.txt")

                While fs3.Peek <> -1
                    blockedSite = fs3.ReadLine()
                    wwwSite = fs3.ReadLine
                    ListBox2.Items.Add(blockedSite)

                End While
                fs3.Close()
                ' Removes duplicate entries and keeps the first occurrence; the inner loop runs
                ' backwards so RemoveAt does not shift entries not yet compared.
                For count1 As Short = 0 To ListBox2.Items.Count - 2
                    For count2 As Short = ListBox2.Items.Count - 1 To count1 + 1 Step -1
                        If ListBox2.Items(count1).ToString = ListBox2.Items(count2).ToString Then
                            ListBox2.Items.RemoveAt(count2)
                        End If
                    Next
                Next
            Else
                Dim sList As StreamWriter
                sList = File.CreateText("lists\" & str)
                sList.Close()
            End If
        End If
        ' Only the on state comes from RadioButton1, which was set from the marker file above;
        ' everything else shows OFF.
        If ListBox1.SelectedItem <> "All Users" Then
            If RadioButton1.Checked = True Then
                Label20.Text = "Content filtering is ON for " & ListBox1.SelectedItem
            Else
                If File.Exists("lists\" & ListBox1.SelectedItem & "contentoff") Then
                    RadioButton2.Checked = True
                    Label20.Text = "Content filtering is OFF for " & ListBox1.SelectedItem
                Else
                    RadioButton2.Checked = True
                    Label20.Text = "Content filtering is OFF for " & ListBox1.SelectedItem
                End If
            End If
        Else
            Label20.Text = "Content filtering can not be applied to All Users."
        End If
        If File.Exists("listbox.txt") Then
            File.Delete("listbox.txt")
        End If
        ' Category boxes are restored only while filtering is on; otherwise all four are cleared.
        If File.Exists("lists\" & ListBox1.SelectedItem & "contenton") Then
            ' Each numbered marker file sets all four boxes. "0" ticks all four and "4" ticks
            ' boxes 1 and 3. If several marker files exist, the last match in this sequence
            ' decides.
            If File.Exists("lists\" & ListBox1.SelectedItem & "0") Then
                CheckBox1.Checked = True
                CheckBox2.Checked = True
                CheckBox3.Checked = True
                CheckBox4.Checked = True
            End If
            If File.Exists("lists\" & ListBox1.SelectedItem & "1") Then
                CheckBox1.Checked = True
                CheckBox2.Checked = False
                CheckBox3.Checked = False
                CheckBox4.Checked = False
            End If
            If File.Exists("lists\" & ListBox1.SelectedItem & "2") Then
                CheckBox1.Checked = True
                CheckBox2.Checked = True
                CheckBox3.Checked = False
                CheckBox4.Checked = False
            End If
            If File.Exists("lists\" & ListBox1.SelectedItem & "3") Then
                CheckBox1.Checked = True
                CheckBox2.Checked = True
                CheckBox3.Checked = True
                CheckBox4.Checked = False
            End If
            If File.Exists("lists\" & ListBox1.SelectedItem & "4") Then
                CheckBox1.Checked = True
                CheckBox2.Checked = False
                CheckBox3.Checked = True
                CheckBox4.Checked = False
            End If
            If File.Exists("lists\" & ListBox1.SelectedItem & "5") Then
                CheckBox1.Checked = True
                CheckBox2.Checked = False
                CheckBox3.Checked = False
                CheckBox4.Checked = True
            End If
            If File.Exists("lists\" & ListBox1.SelectedItem & "6") Then
                CheckBox1.Checked = False
                CheckBox2.Checked = True
                CheckBox3.Checked = False
                CheckBox4.Checked = False
            End If
            If File.Exists("lists\" & ListBox1.SelectedItem & "7") Then
                CheckBox1.Checked = False
                CheckBox2.Checked = True
                CheckBox3.Checked = True
                CheckBox4.Checked = False
            End If
            If File.Exists("lists\" & ListBox1.SelectedItem & "8") Then
                CheckBox1.Checked = False
                CheckBox2.Checked = True
                CheckBox3.Checked = False
                CheckBox4.Checked = True
            End If
            If File.Exists("lists\" & ListBox1.SelectedItem & "9") Then
                CheckBox1.Checked = False
                CheckBox2.Checked = False
                CheckBox3.Checked = True
                CheckBox4.Checked = False
            End If
            If File.Exists("lists\" & ListBox1.SelectedItem & "10") Then
                CheckBox1.Checked = False
                CheckBox2.Checked = False
                CheckBox3.Checked = True
                CheckBox4.Checked = True
            End If
            If File.Exists("lists\" & ListBox1.SelectedItem & "11") Then
                CheckBox1.Checked = False
                CheckBox2.Checked = False
                CheckBox3.Checked = False
                CheckBox4.Checked = True
            End If
            If File.Exists("lists\" & ListBox1.SelectedItem & "13") Then
                CheckBox1.Checked = True
                CheckBox2.Checked = True
                CheckBox3.Checked = False
                CheckBox4.Checked = True
            End If
            If File.Exists("lists\" & ListBox1.SelectedItem & "14") Then
                CheckBox1.Checked = True
                CheckBox2.Checked = False
                CheckBox3.Checked = True
                CheckBox4.Checked = True
            End If
            If File.Exists("lists\" & ListBox1.SelectedItem & "15") Then
                CheckBox1.Checked = False
                CheckBox2.Checked = True
                CheckBox3.Checked = True
                CheckBox4.Checked = True
            End If
        Else
            CheckBox1.Checked = False
            CheckBox2.Checked = False
            CheckBox3.Checked = False
            CheckBox4.Checked = False
        End If


    End Sub

End Class
