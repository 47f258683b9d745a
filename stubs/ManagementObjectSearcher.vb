' Stand-in for WMI (System.Management), which Mono does not have. A query on
' Win32_ComputerSystem finds this computer's one object, whose UserName is the account that this
' process runs as; property names are looked up without regard to case.
Namespace System.Management

    Public Class ManagementObjectSearcher
        Inherits ComponentModel.Component
        Private ReadOnly query As String

        Public Sub New(ByVal queryString As String)
            query = queryString
        End Sub

        Public Function [Get]() As ManagementObjectCollection
            Dim found As New ManagementObjectCollection
            If query.ToLowerInvariant().EndsWith(" from win32_computersystem") Then
                Dim computer As New ManagementObject
                computer.properties("UserName") = Environment.UserDomainName & "\" & Environment.UserName
                found.Add(computer)
            End If
            Return found
        End Function
    End Class

    Public Class ManagementObjectCollection
        Inherits List(Of ManagementObject)
        Implements IDisposable

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class ManagementObject
        Friend ReadOnly properties As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Default Public ReadOnly Property Item(ByVal propertyName As String) As Object
            Get
                Return properties(propertyName)
            End Get
        End Property
    End Class

End Namespace
