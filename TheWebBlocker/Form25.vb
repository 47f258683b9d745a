''' <summary>
''' Marks the selected user's change on OK through MarkChange, before closing.
''' </summary>
Public Class Form25
    Inherits MessageForm

    Protected Overrides Sub OnOK()
        MarkChange()
    End Sub
End Class
