<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form2
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me.ListBox1 = New System.Windows.Forms.ListBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.ListBox2 = New System.Windows.Forms.ListBox
        Me.Button3 = New System.Windows.Forms.Button
        Me.Button2 = New System.Windows.Forms.Button
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.Label22 = New System.Windows.Forms.Label
        Me.ListBox3 = New System.Windows.Forms.ListBox
        Me.Button5 = New System.Windows.Forms.Button
        Me.Label15 = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.RadioButton1 = New System.Windows.Forms.RadioButton
        Me.RadioButton2 = New System.Windows.Forms.RadioButton
        Me.CheckBox1 = New System.Windows.Forms.CheckBox
        Me.CheckBox2 = New System.Windows.Forms.CheckBox
        Me.CheckBox3 = New System.Windows.Forms.CheckBox
        Me.CheckBox4 = New System.Windows.Forms.CheckBox
        Me.Button6 = New System.Windows.Forms.Button
        Me.Label20 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Button4 = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 26)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Users:"
        '
        'ListBox1
        '
        Me.ListBox1.Location = New System.Drawing.Point(12, 45)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.Size = New System.Drawing.Size(150, 251)
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(180, 9)
        Me.Label11.Name = "Label11"
        Me.Label11.Text = ""
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(180, 26)
        Me.Label12.Name = "Label12"
        Me.Label12.Text = "Block List"
        '
        'ListBox2
        '
        Me.ListBox2.Location = New System.Drawing.Point(180, 45)
        Me.ListBox2.Name = "ListBox2"
        Me.ListBox2.Size = New System.Drawing.Size(200, 251)
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(180, 302)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(200, 24)
        Me.Button3.Text = "Delete Selected Site"
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(180, 332)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(200, 24)
        Me.Button2.Text = "Delete All Sites"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(400, 9)
        Me.Label13.Name = "Label13"
        Me.Label13.Text = ""
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(400, 26)
        Me.Label14.Name = "Label14"
        Me.Label14.Text = "Internet History"
        '
        'Label22
        '
        Me.Label22.Location = New System.Drawing.Point(400, 26)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(200, 30)
        Me.Label22.Text = ""
        Me.Label22.Visible = False
        '
        'ListBox3
        '
        Me.ListBox3.Location = New System.Drawing.Point(400, 45)
        Me.ListBox3.Name = "ListBox3"
        Me.ListBox3.Size = New System.Drawing.Size(200, 251)
        '
        'Button5
        '
        Me.Button5.Location = New System.Drawing.Point(400, 302)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(200, 24)
        Me.Button5.Text = "Add Selected Site"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(620, 9)
        Me.Label15.Name = "Label15"
        Me.Label15.Text = ""
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(620, 26)
        Me.Label16.Name = "Label16"
        Me.Label16.Text = "Content Filter"
        '
        'RadioButton1
        '
        Me.RadioButton1.AutoSize = True
        Me.RadioButton1.Location = New System.Drawing.Point(620, 45)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Text = "On"
        '
        'RadioButton2
        '
        Me.RadioButton2.AutoSize = True
        Me.RadioButton2.Location = New System.Drawing.Point(620, 68)
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.Text = "Off"
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New System.Drawing.Point(620, 100)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Text = "Adult"
        '
        'CheckBox2
        '
        Me.CheckBox2.AutoSize = True
        Me.CheckBox2.Location = New System.Drawing.Point(620, 123)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Text = "Gambling"
        '
        'CheckBox3
        '
        Me.CheckBox3.AutoSize = True
        Me.CheckBox3.Location = New System.Drawing.Point(620, 146)
        Me.CheckBox3.Name = "CheckBox3"
        Me.CheckBox3.Text = "Violence"
        '
        'CheckBox4
        '
        Me.CheckBox4.AutoSize = True
        Me.CheckBox4.Location = New System.Drawing.Point(620, 169)
        Me.CheckBox4.Name = "CheckBox4"
        Me.CheckBox4.Text = "Drugs"
        '
        'Button6
        '
        Me.Button6.Location = New System.Drawing.Point(620, 200)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(200, 24)
        Me.Button6.Text = "Apply Content Filter"
        '
        'Label20
        '
        Me.Label20.Location = New System.Drawing.Point(620, 232)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(200, 64)
        Me.Label20.Text = ""
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(620, 302)
        Me.Label3.Name = "Label3"
        Me.Label3.Text = ""
        Me.Label3.Visible = False
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(620, 332)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(200, 24)
        Me.Button4.Text = ""
        Me.Button4.Visible = False
        '
        'Form2
        '
        Me.ClientSize = New System.Drawing.Size(840, 370)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label20)
        Me.Controls.Add(Me.Button6)
        Me.Controls.Add(Me.CheckBox4)
        Me.Controls.Add(Me.CheckBox3)
        Me.Controls.Add(Me.CheckBox2)
        Me.Controls.Add(Me.CheckBox1)
        Me.Controls.Add(Me.RadioButton2)
        Me.Controls.Add(Me.RadioButton1)
        Me.Controls.Add(Me.Label16)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.Button5)
        Me.Controls.Add(Me.Label22)
        Me.Controls.Add(Me.ListBox3)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.ListBox2)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.ListBox1)
        Me.Controls.Add(Me.Label1)
        Me.Name = "Form2"
        Me.Text = "The Web Blocker"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Label16 As System.Windows.Forms.Label
End Class
