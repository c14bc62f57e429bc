Partial Class ProjectInstaller
    Inherits System.Configuration.Install.Installer

    'Installer overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.WebLink_Report_Scheduler_Service_Process = New System.ServiceProcess.ServiceProcessInstaller()
        Me.WebLink_Report_Scheduler_Service = New System.ServiceProcess.ServiceInstaller()
        '
        'WebLink_Report_Scheduler_Service_Process
        '
        Me.WebLink_Report_Scheduler_Service_Process.Account = System.ServiceProcess.ServiceAccount.LocalSystem
        Me.WebLink_Report_Scheduler_Service_Process.Password = Nothing
        Me.WebLink_Report_Scheduler_Service_Process.Username = Nothing
        '
        'WebLink_Report_Scheduler_Service
        '
        Me.WebLink_Report_Scheduler_Service.Description = "Fabrikam WebLink Scheduler for Automated Emailing of Reports Data"
        Me.WebLink_Report_Scheduler_Service.DisplayName = "Fabrikam WebLink Automated Reports Emailer"
        Me.WebLink_Report_Scheduler_Service.ServiceName = "svc_EmailCSV"
        Me.WebLink_Report_Scheduler_Service.StartType = System.ServiceProcess.ServiceStartMode.Automatic
        '
        'ProjectInstaller
        '
        Me.Installers.AddRange(New System.Configuration.Install.Installer() {Me.WebLink_Report_Scheduler_Service_Process, Me.WebLink_Report_Scheduler_Service})

    End Sub

    Friend WithEvents WebLink_Report_Scheduler_Service_Process As ServiceProcess.ServiceProcessInstaller
    Friend WithEvents WebLink_Report_Scheduler_Service As ServiceProcess.ServiceInstaller
End Class
