Imports System.IO

''' <summary>
''' The add-in's install folder and the service's tick period.
''' </summary>
Module Constants

    ''' <summary>
    ''' Milliseconds from the start to the first tick, and between the end of one tick and the
    ''' next.
    ''' </summary>
    Public Const TIMER_INTERVAL As Integer = 60000

    ''' <summary>
    ''' The folder the setup program calls ZALDETIA_FOLDER, found by the same rule: C:\DorroTo\ if
    ''' WebLink.exe is there; otherwise DorroTo under Program Files (x86) if that directory
    ''' exists; otherwise DorroTo under Program Files.
    ''' </summary>
    Public ReadOnly Property ASI_FOLDER As String
        Get
            If File.Exists("C:\DorroTo\WebLink.exe") Then
                Return "C:\DorroTo\"
            ElseIf Directory.Exists("C:\Program Files (x86)\") Then
                Return "C:\Program Files (x86)\DorroTo\"
            End If
            Return "C:\Program Files\DorroTo\"
        End Get
    End Property

End Module
