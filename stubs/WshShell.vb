' Stand-in for the Windows Script Host COM object (IWshRuntimeLibrary), which Mono does not have.
' A shortcut is saved as text lines TargetPath=, Arguments= and IconLocation=.
Namespace IWshRuntimeLibrary

    Public Class WshShell
        Public Function CreateShortcut(ByVal PathLink As String) As WshShortcut
            Return New WshShortcut(PathLink)
        End Function
    End Class

    Public Class WshShortcut
        Private ReadOnly link As String
        Public Property TargetPath As String = ""
        Public Property Arguments As String = ""
        Public Property IconLocation As String = ""

        Friend Sub New(ByVal PathLink As String)
            link = PathLink
        End Sub

        Public Sub Save()
            File.WriteAllLines(link, {"TargetPath=" & TargetPath, "Arguments=" & Arguments, "IconLocation=" & IconLocation})
        End Sub
    End Class

End Namespace
