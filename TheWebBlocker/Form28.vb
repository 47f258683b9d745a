Imports System.IO

Public Class Form28
    Inherits MessageForm

    Public Sub New()
        Label1.Text = "Trend Micro security software was found on this computer."
    End Sub

    Protected Overrides Sub OnOK()
        ' Leaves an empty lists\trend marker, closed at once so no handle stays open.
        File.CreateText("lists\trend").Close()
    End Sub
End Class
