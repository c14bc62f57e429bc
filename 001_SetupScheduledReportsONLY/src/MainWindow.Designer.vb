<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainWindow
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainWindow))
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.btnDB = New System.Windows.Forms.Button()
        Me.exitProgram = New System.Windows.Forms.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.lblSRtemplate = New System.Windows.Forms.Label()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.btnSRtemplate = New System.Windows.Forms.Button()
        Me.lblDB = New System.Windows.Forms.Label()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.btnSettingsManager = New System.Windows.Forms.Button()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.btnWL = New System.Windows.Forms.Button()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.btnOptionsFile = New System.Windows.Forms.Button()
        Me.lblOptionsFile = New System.Windows.Forms.Label()
        Me.lblSettingsManager = New System.Windows.Forms.Label()
        Me.StartInstall = New System.Windows.Forms.Button()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.picStartSvc = New System.Windows.Forms.PictureBox()
        Me.lblStartSvc = New System.Windows.Forms.Label()
        Me.Panel9 = New System.Windows.Forms.Panel()
        Me.lblApplicationStart = New System.Windows.Forms.Label()
        Me.btnStartSvc = New System.Windows.Forms.Button()
        Me.picWL = New System.Windows.Forms.PictureBox()
        Me.lblWL = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btn7zip = New System.Windows.Forms.Button()
        Me.Panel8 = New System.Windows.Forms.Panel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.picSettingsManager = New System.Windows.Forms.PictureBox()
        Me.picOptionsFile = New System.Windows.Forms.PictureBox()
        Me.pic7zip = New System.Windows.Forms.PictureBox()
        Me.picSRtemplate = New System.Windows.Forms.PictureBox()
        Me.lbl7zip = New System.Windows.Forms.Label()
        Me.picDB = New System.Windows.Forms.PictureBox()
        Me.lblComplete = New System.Windows.Forms.Label()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.Panel7.SuspendLayout()
        CType(Me.picStartSvc, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel9.SuspendLayout()
        CType(Me.picWL, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.Panel8.SuspendLayout()
        CType(Me.picSettingsManager, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picOptionsFile, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pic7zip, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picSRtemplate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picDB, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStatus.Location = New System.Drawing.Point(14, 18)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(185, 18)
        Me.lblStatus.TabIndex = 0
        Me.lblStatus.Text = "Update WebLink database "
        '
        'btnDB
        '
        Me.btnDB.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDB.Location = New System.Drawing.Point(288, 7)
        Me.btnDB.Name = "btnDB"
        Me.btnDB.Size = New System.Drawing.Size(50, 24)
        Me.btnDB.TabIndex = 1
        Me.btnDB.Text = "Done"
        Me.btnDB.UseVisualStyleBackColor = True
        Me.btnDB.Visible = False
        '
        'exitProgram
        '
        Me.exitProgram.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.exitProgram.Location = New System.Drawing.Point(628, 600)
        Me.exitProgram.Name = "exitProgram"
        Me.exitProgram.Size = New System.Drawing.Size(107, 38)
        Me.exitProgram.TabIndex = 2
        Me.exitProgram.Text = "Exit"
        Me.exitProgram.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.lblStatus)
        Me.Panel2.Controls.Add(Me.btnDB)
        Me.Panel2.Location = New System.Drawing.Point(13, 83)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(443, 51)
        Me.Panel2.TabIndex = 5
        '
        'lblSRtemplate
        '
        Me.lblSRtemplate.AutoSize = True
        Me.lblSRtemplate.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSRtemplate.Location = New System.Drawing.Point(512, 170)
        Me.lblSRtemplate.Name = "lblSRtemplate"
        Me.lblSRtemplate.Size = New System.Drawing.Size(97, 20)
        Me.lblSRtemplate.TabIndex = 8
        Me.lblSRtemplate.Text = "Not included"
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.Label4)
        Me.Panel3.Controls.Add(Me.btnSRtemplate)
        Me.Panel3.Location = New System.Drawing.Point(13, 153)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(443, 51)
        Me.Panel3.TabIndex = 6
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(14, 18)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(241, 18)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "ScheduledReports WebLink screen"
        '
        'btnSRtemplate
        '
        Me.btnSRtemplate.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSRtemplate.Location = New System.Drawing.Point(288, 7)
        Me.btnSRtemplate.Name = "btnSRtemplate"
        Me.btnSRtemplate.Size = New System.Drawing.Size(50, 24)
        Me.btnSRtemplate.TabIndex = 1
        Me.btnSRtemplate.Text = "Include"
        Me.btnSRtemplate.UseVisualStyleBackColor = True
        Me.btnSRtemplate.Visible = False
        '
        'lblDB
        '
        Me.lblDB.AutoSize = True
        Me.lblDB.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDB.Location = New System.Drawing.Point(512, 100)
        Me.lblDB.Name = "lblDB"
        Me.lblDB.Size = New System.Drawing.Size(102, 20)
        Me.lblDB.TabIndex = 10
        Me.lblDB.Text = "Already done"
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.Label7)
        Me.Panel5.Controls.Add(Me.btnSettingsManager)
        Me.Panel5.Location = New System.Drawing.Point(13, 222)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(443, 51)
        Me.Panel5.TabIndex = 8
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(14, 18)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(162, 18)
        Me.Label7.TabIndex = 0
        Me.Label7.Text = "Email settings manager"
        '
        'btnSettingsManager
        '
        Me.btnSettingsManager.Enabled = False
        Me.btnSettingsManager.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSettingsManager.Location = New System.Drawing.Point(288, 7)
        Me.btnSettingsManager.Name = "btnSettingsManager"
        Me.btnSettingsManager.Size = New System.Drawing.Size(50, 24)
        Me.btnSettingsManager.TabIndex = 1
        Me.btnSettingsManager.Text = "Required"
        Me.btnSettingsManager.UseVisualStyleBackColor = True
        Me.btnSettingsManager.Visible = False
        '
        'Panel6
        '
        Me.Panel6.Controls.Add(Me.Label5)
        Me.Panel6.Controls.Add(Me.btnWL)
        Me.Panel6.Controls.Add(Me.Label8)
        Me.Panel6.Location = New System.Drawing.Point(13, 292)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(443, 51)
        Me.Panel6.TabIndex = 8
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(14, 18)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(176, 18)
        Me.Label5.TabIndex = 2
        Me.Label5.Text = "WebLink 3.1.1.0 or higher"
        '
        'btnWL
        '
        Me.btnWL.Enabled = False
        Me.btnWL.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnWL.Location = New System.Drawing.Point(288, 14)
        Me.btnWL.Name = "btnWL"
        Me.btnWL.Size = New System.Drawing.Size(50, 24)
        Me.btnWL.TabIndex = 1
        Me.btnWL.Text = "Required"
        Me.btnWL.UseVisualStyleBackColor = True
        Me.btnWL.Visible = False
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(14, 18)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(0, 18)
        Me.Label8.TabIndex = 0
        '
        'btnOptionsFile
        '
        Me.btnOptionsFile.Enabled = False
        Me.btnOptionsFile.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOptionsFile.Location = New System.Drawing.Point(290, 12)
        Me.btnOptionsFile.Name = "btnOptionsFile"
        Me.btnOptionsFile.Size = New System.Drawing.Size(50, 24)
        Me.btnOptionsFile.TabIndex = 1
        Me.btnOptionsFile.Text = "Required"
        Me.btnOptionsFile.UseVisualStyleBackColor = True
        Me.btnOptionsFile.Visible = False
        '
        'lblOptionsFile
        '
        Me.lblOptionsFile.AutoSize = True
        Me.lblOptionsFile.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOptionsFile.Location = New System.Drawing.Point(512, 378)
        Me.lblOptionsFile.Name = "lblOptionsFile"
        Me.lblOptionsFile.Size = New System.Drawing.Size(82, 20)
        Me.lblOptionsFile.TabIndex = 16
        Me.lblOptionsFile.Text = "Confirmed"
        Me.lblOptionsFile.Visible = False
        '
        'lblSettingsManager
        '
        Me.lblSettingsManager.AutoSize = True
        Me.lblSettingsManager.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSettingsManager.Location = New System.Drawing.Point(512, 239)
        Me.lblSettingsManager.Name = "lblSettingsManager"
        Me.lblSettingsManager.Size = New System.Drawing.Size(102, 20)
        Me.lblSettingsManager.TabIndex = 14
        Me.lblSettingsManager.Text = "Already done"
        '
        'StartInstall
        '
        Me.StartInstall.Font = New System.Drawing.Font("Microsoft Sans Serif", 13.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StartInstall.Location = New System.Drawing.Point(474, 539)
        Me.StartInstall.Name = "StartInstall"
        Me.StartInstall.Size = New System.Drawing.Size(142, 46)
        Me.StartInstall.TabIndex = 17
        Me.StartInstall.Text = "Finish Setup"
        Me.StartInstall.UseVisualStyleBackColor = True
        '
        'Panel7
        '
        Me.Panel7.BackColor = System.Drawing.Color.White
        Me.Panel7.Controls.Add(Me.picStartSvc)
        Me.Panel7.Controls.Add(Me.lblStartSvc)
        Me.Panel7.Controls.Add(Me.Panel9)
        Me.Panel7.Controls.Add(Me.picWL)
        Me.Panel7.Controls.Add(Me.lblWL)
        Me.Panel7.Controls.Add(Me.Panel1)
        Me.Panel7.Controls.Add(Me.Panel8)
        Me.Panel7.Controls.Add(Me.picSettingsManager)
        Me.Panel7.Controls.Add(Me.Panel2)
        Me.Panel7.Controls.Add(Me.picOptionsFile)
        Me.Panel7.Controls.Add(Me.pic7zip)
        Me.Panel7.Controls.Add(Me.picSRtemplate)
        Me.Panel7.Controls.Add(Me.lbl7zip)
        Me.Panel7.Controls.Add(Me.lblOptionsFile)
        Me.Panel7.Controls.Add(Me.lblSRtemplate)
        Me.Panel7.Controls.Add(Me.lblSettingsManager)
        Me.Panel7.Controls.Add(Me.Panel3)
        Me.Panel7.Controls.Add(Me.picDB)
        Me.Panel7.Controls.Add(Me.Panel6)
        Me.Panel7.Controls.Add(Me.lblDB)
        Me.Panel7.Controls.Add(Me.Panel5)
        Me.Panel7.Location = New System.Drawing.Point(12, 12)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(722, 508)
        Me.Panel7.TabIndex = 21
        '
        'picStartSvc
        '
        Me.picStartSvc.Image = Global.Setup_Scheduled_Reports_ONLY.My.Resources.Resources.red_x
        Me.picStartSvc.Location = New System.Drawing.Point(462, 439)
        Me.picStartSvc.Name = "picStartSvc"
        Me.picStartSvc.Size = New System.Drawing.Size(43, 40)
        Me.picStartSvc.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picStartSvc.TabIndex = 24
        Me.picStartSvc.TabStop = False
        '
        'lblStartSvc
        '
        Me.lblStartSvc.AutoSize = True
        Me.lblStartSvc.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStartSvc.Location = New System.Drawing.Point(512, 449)
        Me.lblStartSvc.Name = "lblStartSvc"
        Me.lblStartSvc.Size = New System.Drawing.Size(88, 20)
        Me.lblStartSvc.TabIndex = 23
        Me.lblStartSvc.Text = "Not started"
        '
        'Panel9
        '
        Me.Panel9.Controls.Add(Me.lblApplicationStart)
        Me.Panel9.Controls.Add(Me.btnStartSvc)
        Me.Panel9.Location = New System.Drawing.Point(13, 432)
        Me.Panel9.Name = "Panel9"
        Me.Panel9.Size = New System.Drawing.Size(443, 51)
        Me.Panel9.TabIndex = 21
        '
        'lblApplicationStart
        '
        Me.lblApplicationStart.AutoSize = True
        Me.lblApplicationStart.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblApplicationStart.Location = New System.Drawing.Point(14, 16)
        Me.lblApplicationStart.Name = "lblApplicationStart"
        Me.lblApplicationStart.Size = New System.Drawing.Size(244, 18)
        Me.lblApplicationStart.TabIndex = 0
        Me.lblApplicationStart.Text = "Start Scheduled Reports Application"
        '
        'btnStartSvc
        '
        Me.btnStartSvc.Enabled = False
        Me.btnStartSvc.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnStartSvc.Location = New System.Drawing.Point(288, 10)
        Me.btnStartSvc.Name = "btnStartSvc"
        Me.btnStartSvc.Size = New System.Drawing.Size(50, 24)
        Me.btnStartSvc.TabIndex = 1
        Me.btnStartSvc.Text = "Required"
        Me.btnStartSvc.UseVisualStyleBackColor = True
        Me.btnStartSvc.Visible = False
        '
        'picWL
        '
        Me.picWL.Image = Global.Setup_Scheduled_Reports_ONLY.My.Resources.Resources.grey_ck
        Me.picWL.Location = New System.Drawing.Point(462, 300)
        Me.picWL.Name = "picWL"
        Me.picWL.Size = New System.Drawing.Size(44, 40)
        Me.picWL.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picWL.TabIndex = 22
        Me.picWL.TabStop = False
        '
        'lblWL
        '
        Me.lblWL.AutoSize = True
        Me.lblWL.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWL.Location = New System.Drawing.Point(512, 310)
        Me.lblWL.Name = "lblWL"
        Me.lblWL.Size = New System.Drawing.Size(111, 20)
        Me.lblWL.TabIndex = 21
        Me.lblWL.Text = "To be installed"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.btn7zip)
        Me.Panel1.Location = New System.Drawing.Point(13, 13)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(443, 51)
        Me.Panel1.TabIndex = 4
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(14, 19)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(202, 18)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "7-zip command line (7za.exe)"
        '
        'btn7zip
        '
        Me.btn7zip.Enabled = False
        Me.btn7zip.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn7zip.Location = New System.Drawing.Point(288, 10)
        Me.btn7zip.Name = "btn7zip"
        Me.btn7zip.Size = New System.Drawing.Size(50, 24)
        Me.btn7zip.TabIndex = 6
        Me.btn7zip.Text = "Required"
        Me.btn7zip.UseVisualStyleBackColor = True
        Me.btn7zip.Visible = False
        '
        'Panel8
        '
        Me.Panel8.Controls.Add(Me.Label3)
        Me.Panel8.Controls.Add(Me.btnOptionsFile)
        Me.Panel8.Location = New System.Drawing.Point(13, 362)
        Me.Panel8.Name = "Panel8"
        Me.Panel8.Size = New System.Drawing.Size(443, 51)
        Me.Panel8.TabIndex = 20
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(14, 18)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(230, 18)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = """Reports=1"" in _WebLink.OPT file"
        '
        'picSettingsManager
        '
        Me.picSettingsManager.Location = New System.Drawing.Point(462, 229)
        Me.picSettingsManager.Name = "picSettingsManager"
        Me.picSettingsManager.Size = New System.Drawing.Size(44, 40)
        Me.picSettingsManager.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picSettingsManager.TabIndex = 20
        Me.picSettingsManager.TabStop = False
        '
        'picOptionsFile
        '
        Me.picOptionsFile.Image = Global.Setup_Scheduled_Reports_ONLY.My.Resources.Resources.green_ok
        Me.picOptionsFile.Location = New System.Drawing.Point(462, 368)
        Me.picOptionsFile.Name = "picOptionsFile"
        Me.picOptionsFile.Size = New System.Drawing.Size(44, 40)
        Me.picOptionsFile.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picOptionsFile.TabIndex = 19
        Me.picOptionsFile.TabStop = False
        '
        'pic7zip
        '
        Me.pic7zip.Location = New System.Drawing.Point(462, 20)
        Me.pic7zip.Name = "pic7zip"
        Me.pic7zip.Size = New System.Drawing.Size(44, 40)
        Me.pic7zip.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pic7zip.TabIndex = 0
        Me.pic7zip.TabStop = False
        '
        'picSRtemplate
        '
        Me.picSRtemplate.Location = New System.Drawing.Point(462, 160)
        Me.picSRtemplate.Name = "picSRtemplate"
        Me.picSRtemplate.Size = New System.Drawing.Size(44, 40)
        Me.picSRtemplate.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picSRtemplate.TabIndex = 6
        Me.picSRtemplate.TabStop = False
        '
        'lbl7zip
        '
        Me.lbl7zip.AutoSize = True
        Me.lbl7zip.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl7zip.Location = New System.Drawing.Point(512, 30)
        Me.lbl7zip.Name = "lbl7zip"
        Me.lbl7zip.Size = New System.Drawing.Size(70, 20)
        Me.lbl7zip.TabIndex = 7
        Me.lbl7zip.Text = "Included"
        '
        'picDB
        '
        Me.picDB.Location = New System.Drawing.Point(462, 90)
        Me.picDB.Name = "picDB"
        Me.picDB.Size = New System.Drawing.Size(44, 40)
        Me.picDB.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picDB.TabIndex = 9
        Me.picDB.TabStop = False
        '
        'lblComplete
        '
        Me.lblComplete.AutoSize = True
        Me.lblComplete.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblComplete.Location = New System.Drawing.Point(622, 553)
        Me.lblComplete.Name = "lblComplete"
        Me.lblComplete.Size = New System.Drawing.Size(77, 20)
        Me.lblComplete.TabIndex = 21
        Me.lblComplete.Text = "Complete"
        Me.lblComplete.Visible = False
        '
        'MainWindow
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(747, 646)
        Me.Controls.Add(Me.lblComplete)
        Me.Controls.Add(Me.Panel7)
        Me.Controls.Add(Me.StartInstall)
        Me.Controls.Add(Me.exitProgram)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "MainWindow"
        Me.Text = "Setup LanmeTo Scheduled Reports Add-in"
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.Panel5.ResumeLayout(False)
        Me.Panel5.PerformLayout()
        Me.Panel6.ResumeLayout(False)
        Me.Panel6.PerformLayout()
        Me.Panel7.ResumeLayout(False)
        Me.Panel7.PerformLayout()
        CType(Me.picStartSvc, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel9.ResumeLayout(False)
        Me.Panel9.PerformLayout()
        CType(Me.picWL, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel8.ResumeLayout(False)
        Me.Panel8.PerformLayout()
        CType(Me.picSettingsManager, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picOptionsFile, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pic7zip, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picSRtemplate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picDB, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents btnDB As System.Windows.Forms.Button
    Friend WithEvents exitProgram As System.Windows.Forms.Button
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents picSRtemplate As System.Windows.Forms.PictureBox
    Friend WithEvents lblSRtemplate As System.Windows.Forms.Label
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents btnSRtemplate As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblDB As System.Windows.Forms.Label
    Friend WithEvents picDB As System.Windows.Forms.PictureBox
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents btnSettingsManager As System.Windows.Forms.Button
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents btnOptionsFile As System.Windows.Forms.Button
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents lblOptionsFile As System.Windows.Forms.Label
    Friend WithEvents lblSettingsManager As System.Windows.Forms.Label
    Friend WithEvents StartInstall As System.Windows.Forms.Button
    Friend WithEvents picSettingsManager As System.Windows.Forms.PictureBox
    Friend WithEvents picOptionsFile As System.Windows.Forms.PictureBox
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents lblComplete As System.Windows.Forms.Label
    Friend WithEvents picWL As System.Windows.Forms.PictureBox
    Friend WithEvents lblWL As System.Windows.Forms.Label
    Friend WithEvents Panel8 As System.Windows.Forms.Panel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btnWL As System.Windows.Forms.Button
    Friend WithEvents picStartSvc As System.Windows.Forms.PictureBox
    Friend WithEvents lblStartSvc As System.Windows.Forms.Label
    Friend WithEvents Panel9 As System.Windows.Forms.Panel
    Friend WithEvents btnStartSvc As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btn7zip As System.Windows.Forms.Button
    Friend WithEvents pic7zip As System.Windows.Forms.PictureBox
    Friend WithEvents lbl7zip As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lblApplicationStart As System.Windows.Forms.Label

End Class
