' Stand-in for Windows' WMI moniker, which Mono's GetObject cannot bind. Both parts compile this
' file only where the OS is not Windows, so their unchanged GetObject("winmgmts:...") calls bind
' here. ExecQuery("SELECT * from Win32_Service") gives one item, with its Name, per service
' installed here: a service is installed while mono-service runs it, and mono-service keeps a
' lock file (its -l option) named after the service in SERVICES_FOLDER.
Imports System.IO

Module GetObjectStandIn

    Public Const SERVICES_FOLDER As String = "/tmp/mono-services"

    Public Function GetObject(ByVal PathName As String) As Object
        Return New WmiService()
    End Function

    Public Class WmiService
        Public Function ExecQuery(ByVal query As String) As Object
            Dim services As New List(Of Win32_Service)
            If Directory.Exists(SERVICES_FOLDER) Then
                For Each lockFile As String In Directory.GetFiles(SERVICES_FOLDER)
                    services.Add(New Win32_Service With {.Name = Path.GetFileName(lockFile)})
                Next
            End If
            Return services
        End Function
    End Class

    Public Class Win32_Service
        Public Property Name As String
    End Class

End Module
