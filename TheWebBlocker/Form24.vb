''' <summary>
''' A message form whose OK marks the selected user's change, then closes.
''' </summary>
Public Class Form24
    Inherits MessageForm

    Protected Overrides Sub OnOK()
        MarkChange()
    End Sub
End Class
