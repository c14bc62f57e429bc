' Provides helpers to find a running process's ID by name and to create an empty, randomly named
' file in the temp folder.
Imports Microsoft.Win32
Imports System.ServiceProcess
Imports System.Management
Imports System.Net.Mail
Imports System.IO
Module Utilities

    Public Function findOtherInstanceByName(ByVal processName As String) As Integer

        Dim i As Integer

        ' Returns the ID of the first matching process found, or 0 when none matches.
        i = 0
        For Each pProcess As Process In Process.GetProcessesByName(processName)
            i = pProcess.Id()
            Exit For
        Next
        Return i

    End Function

    Public Function GetTempFile() As String
        ' For Temporary Files
        Dim strRandomName = Path.GetRandomFileName()
        Dim strPath = Path.Combine(Path.GetTempPath(), strRandomName)
        File.Create(strPath).Dispose()
        GetTempFile = strPath

    End Function

End Module
