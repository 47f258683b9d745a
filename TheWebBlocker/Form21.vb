''' <summary>
''' A message form with no step of its own; OK just closes it.
''' </summary>
Public Class Form21
    Inherits MessageForm
End Class
