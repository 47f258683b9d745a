''' <summary>
''' OK marks the selected user's change through MarkChange, then the form closes.
''' </summary>
Public Class Form26
    Inherits MessageForm

    Protected Overrides Sub OnOK()
        MarkChange()
    End Sub
End Class
