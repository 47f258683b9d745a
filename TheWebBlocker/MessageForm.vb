Imports System.IO

''' <summary>
''' The message forms that Form2 shows: Label1 holds the message, and OK does the form's own
''' step, then closes it.
''' </summary>
Public MustInherit Class MessageForm

    Protected Overridable Sub OnOK()
    End Sub

    ''' <summary>
    ''' Marks the selected user's change the way Button5 does, so the service applies it.
    ''' </summary>
    Protected Sub MarkChange()
        Dim user As String = Form2.ListBox1.SelectedItem
        If Not File.Exists("lists\" & user & "changeon") Then
            File.CreateText("lists\" & user & "changeon").Close()
        End If
        File.Delete("lists\" & user & "changeoff")
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        OnOK()
        Close()
    End Sub

End Class
