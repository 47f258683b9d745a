' Stand-in for the Windows service control manager (System.ServiceProcess.ServiceController),
' which Mono does not have. Each installed service is a file named by the service in the folder
' "services" of the working folder, holding its status; a service with no file is Stopped.
Namespace System.ServiceProcess

    Public Enum ServiceControllerStatus
        Stopped = 1
        Running = 4
    End Enum

    Public Class ServiceController
        Private Const Folder As String = "services"

        Public ReadOnly Property DisplayName As String
        Public Property Status As ServiceControllerStatus

        Public Sub New(ByVal name As String)
            DisplayName = name
            Refresh()
        End Sub

        Public Shared Function GetServices() As ServiceController()
            Dim found As New List(Of ServiceController)
            If Directory.Exists(Folder) Then
                For Each file As String In Directory.GetFiles(Folder)
                    found.Add(New ServiceController(Path.GetFileName(file)))
                Next
            End If
            Return found.ToArray()
        End Function

        Public Sub Refresh()
            Dim file As String = Path.Combine(Folder, DisplayName)
            Status = ServiceControllerStatus.Stopped
            If IO.File.Exists(file) Then
                Status = [Enum].Parse(GetType(ServiceControllerStatus), IO.File.ReadAllText(file))
            End If
        End Sub

        ''' <summary>Records the service Running, which also installs it.</summary>
        Public Sub Start()
            Directory.CreateDirectory(Folder)
            File.WriteAllText(Path.Combine(Folder, DisplayName), ServiceControllerStatus.Running.ToString())
            Status = ServiceControllerStatus.Running
        End Sub
    End Class

End Namespace
