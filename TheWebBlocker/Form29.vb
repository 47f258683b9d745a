Imports System.IO

Public Class Form29
    Inherits MessageForm

    Public Sub New()
        Label1.Text = "McAfee security software was found on this computer."
    End Sub

    Protected Overrides Sub OnOK()
        ' Leaves an empty lists\mcafee marker, closed at once so no handle stays open.
        File.CreateText("lists\mcafee").Close()
    End Sub
End Class
