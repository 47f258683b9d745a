''' <summary>
''' Shows a message only; its OK button closes without any further step.
''' </summary>
Public Class Form27
    Inherits MessageForm
End Class
