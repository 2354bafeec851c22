<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Demo_360X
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
        Me.components = New System.ComponentModel.Container
        Me.TmrMonitor = New System.Windows.Forms.Timer(Me.components)
        Me.TmrScrollIdle = New System.Windows.Forms.Timer(Me.components)
        Me.GrpSysSelect = New System.Windows.Forms.GroupBox
        Me.BtnAbout = New System.Windows.Forms.Button
        Me.ComPortList = New System.Windows.Forms.ComboBox
        Me.LblPort = New System.Windows.Forms.Label
        Me.BtnOpenCloseSys = New System.Windows.Forms.Button
        Me.BtnResetSystem = New System.Windows.Forms.Button
        Me.PnlSystem = New System.Windows.Forms.Panel
        Me.GrpShutdown = New System.Windows.Forms.GroupBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.cb_ShutdownEn = New System.Windows.Forms.CheckBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.TxtMaxTemp = New System.Windows.Forms.TextBox
        Me.GrpSysConfig = New System.Windows.Forms.GroupBox
        Me.LblFWVersion = New System.Windows.Forms.Label
        Me.ChkValidSysConfig = New System.Windows.Forms.CheckBox
        Me.ComboDeviceNum = New System.Windows.Forms.ComboBox
        Me.LblModel = New System.Windows.Forms.Label
        Me.TxtSerialNumber = New System.Windows.Forms.TextBox
        Me.txtClusters = New System.Windows.Forms.TextBox
        Me.txtModel = New System.Windows.Forms.TextBox
        Me.LblCluster = New System.Windows.Forms.Label
        Me.LblSerNum = New System.Windows.Forms.Label
        Me.GprProgress = New System.Windows.Forms.GroupBox
        Me.ProgressBar3 = New System.Windows.Forms.ProgressBar
        Me.ProgressBar2 = New System.Windows.Forms.ProgressBar
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.GrpSysSelect.SuspendLayout()
        Me.PnlSystem.SuspendLayout()
        Me.GrpSysConfig.SuspendLayout()
        Me.GprProgress.SuspendLayout()
        Me.GrpShutdown.SuspendLayout()
        Me.SuspendLayout()
        '
        'BtnResetSystem
        '
        Me.BtnResetSystem.Enabled = False
        Me.BtnResetSystem.Location = New System.Drawing.Point(180, 11)
        Me.BtnResetSystem.Name = "BtnResetSystem"
        Me.BtnResetSystem.Size = New System.Drawing.Size(51, 28)
        Me.BtnResetSystem.TabIndex = 19
        Me.BtnResetSystem.Text = "Reset"
        Me.BtnResetSystem.UseVisualStyleBackColor = True
        '
        'GrpSysSelect
        '
        Me.GrpSysSelect.Controls.Add(Me.BtnAbout)
        Me.GrpSysSelect.Controls.Add(Me.ComPortList)
        Me.GrpSysSelect.Controls.Add(Me.LblPort)
        Me.GrpSysSelect.Controls.Add(Me.BtnOpenCloseSys)
        Me.GrpSysSelect.Controls.Add(Me.BtnResetSystem)
        Me.GrpSysSelect.Location = New System.Drawing.Point(5, 5)
        Me.GrpSysSelect.Name = "GrpSysSelect"
        Me.GrpSysSelect.Size = New System.Drawing.Size(366, 43)
        Me.GrpSysSelect.TabIndex = 36
        Me.GrpSysSelect.TabStop = False
        Me.GrpSysSelect.Text = "System Select"
        '
        'BtnAbout
        '
        Me.BtnAbout.Location = New System.Drawing.Point(285, 14)
        Me.BtnAbout.Name = "BtnAbout"
        Me.BtnAbout.Size = New System.Drawing.Size(75, 23)
        Me.BtnAbout.TabIndex = 20
        Me.BtnAbout.Text = "About"
        Me.BtnAbout.UseVisualStyleBackColor = True
        '
        'ComPortList
        '
        Me.ComPortList.FormattingEnabled = True
        Me.ComPortList.Location = New System.Drawing.Point(8, 16)
        Me.ComPortList.Name = "ComPortList"
        Me.ComPortList.Size = New System.Drawing.Size(77, 21)
        Me.ComPortList.Sorted = True
        Me.ComPortList.TabIndex = 20
        '
        'LblPort
        '
        Me.LblPort.AutoSize = True
        Me.LblPort.Location = New System.Drawing.Point(89, 19)
        Me.LblPort.Name = "LblPort"
        Me.LblPort.Size = New System.Drawing.Size(32, 13)
        Me.LblPort.TabIndex = 9
        Me.LblPort.Text = "Port :"
        '
        'TmrScrollIdle
        '
        Me.TmrScrollIdle.Interval = 50
        '
        'BtnOpenCloseSys
        '
        Me.BtnOpenCloseSys.Location = New System.Drawing.Point(123, 11)
        Me.BtnOpenCloseSys.Name = "BtnOpenCloseSys"
        Me.BtnOpenCloseSys.Size = New System.Drawing.Size(51, 28)
        Me.BtnOpenCloseSys.TabIndex = 0
        Me.BtnOpenCloseSys.Text = "Open"
        Me.BtnOpenCloseSys.UseVisualStyleBackColor = True
        '
        'PnlSystem
        '
        Me.PnlSystem.AutoScroll = True
        Me.PnlSystem.AutoSize = True
        Me.PnlSystem.Controls.Add(Me.GrpShutdown)
        Me.PnlSystem.Controls.Add(Me.GrpSysConfig)
        Me.PnlSystem.Enabled = False
        Me.PnlSystem.Location = New System.Drawing.Point(0, 54)
        Me.PnlSystem.Name = "PnlSystem"
        Me.PnlSystem.Size = New System.Drawing.Size(860, 390)
        Me.PnlSystem.TabIndex = 37
        '
        'GrpShutdown
        '
        Me.GrpShutdown.Controls.Add(Me.Label1)
        Me.GrpShutdown.Controls.Add(Me.cb_ShutdownEn)
        Me.GrpShutdown.Controls.Add(Me.Label2)
        Me.GrpShutdown.Controls.Add(Me.TxtMaxTemp)
        Me.GrpShutdown.Location = New System.Drawing.Point(431, 3)
        Me.GrpShutdown.Name = "GrpShutdown"
        Me.GrpShutdown.Size = New System.Drawing.Size(407, 65)
        Me.GrpShutdown.TabIndex = 14
        Me.GrpShutdown.TabStop = False
        Me.GrpShutdown.Text = "Shutdown"
        '
        'cb_ShutdownEn
        '
        Me.cb_ShutdownEn.AutoSize = True
        Me.cb_ShutdownEn.Location = New System.Drawing.Point(8, 18)
        Me.cb_ShutdownEn.Name = "cb_ShutdownEn"
        Me.cb_ShutdownEn.Size = New System.Drawing.Size(59, 17)
        Me.cb_ShutdownEn.TabIndex = 11
        Me.cb_ShutdownEn.Text = "Enable"
        Me.cb_ShutdownEn.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(68, 19)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(93, 13)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "Max Temperature:"
        '
        'TxtMaxTemp
        '
        Me.TxtMaxTemp.Location = New System.Drawing.Point(164, 16)
        Me.TxtMaxTemp.Name = "TxtMaxTemp"
        Me.TxtMaxTemp.Size = New System.Drawing.Size(49, 20)
        Me.TxtMaxTemp.TabIndex = 10
        Me.TxtMaxTemp.Text = "60.0"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(219, 19)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(34, 13)
        Me.Label1.TabIndex = 12
        Me.Label1.Text = "DegC"
        '
        'GrpSysConfig
        '
        Me.GrpSysConfig.Controls.Add(Me.LblFWVersion)
        Me.GrpSysConfig.Controls.Add(Me.ChkValidSysConfig)
        Me.GrpSysConfig.Controls.Add(Me.ComboDeviceNum)
        Me.GrpSysConfig.Controls.Add(Me.LblModel)
        Me.GrpSysConfig.Controls.Add(Me.TxtSerialNumber)
        Me.GrpSysConfig.Controls.Add(Me.txtClusters)
        Me.GrpSysConfig.Controls.Add(Me.txtModel)
        Me.GrpSysConfig.Controls.Add(Me.LblCluster)
        Me.GrpSysConfig.Controls.Add(Me.LblSerNum)
        Me.GrpSysConfig.Location = New System.Drawing.Point(6, 3)
        Me.GrpSysConfig.Name = "GrpSysConfig"
        Me.GrpSysConfig.Size = New System.Drawing.Size(419, 65)
        Me.GrpSysConfig.TabIndex = 13
        Me.GrpSysConfig.TabStop = False
        Me.GrpSysConfig.Text = "System Config"
        '
        'LblFWVersion
        '
        Me.LblFWVersion.AutoSize = True
        Me.LblFWVersion.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblFWVersion.Location = New System.Drawing.Point(9, 42)
        Me.LblFWVersion.MinimumSize = New System.Drawing.Size(400, 0)
        Me.LblFWVersion.Name = "LblFWVersion"
        Me.LblFWVersion.Size = New System.Drawing.Size(400, 15)
        Me.LblFWVersion.TabIndex = 10
        '
        'ChkValidSysConfig
        '
        Me.ChkValidSysConfig.AutoSize = True
        Me.ChkValidSysConfig.Enabled = False
        Me.ChkValidSysConfig.Location = New System.Drawing.Point(8, 18)
        Me.ChkValidSysConfig.Name = "ChkValidSysConfig"
        Me.ChkValidSysConfig.Size = New System.Drawing.Size(49, 17)
        Me.ChkValidSysConfig.TabIndex = 11
        Me.ChkValidSysConfig.Text = "Valid"
        Me.ChkValidSysConfig.UseVisualStyleBackColor = True
        '
        'ComboDeviceNum
        '
        Me.ComboDeviceNum.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboDeviceNum.Enabled = False
        Me.ComboDeviceNum.FormattingEnabled = True
        Me.ComboDeviceNum.Location = New System.Drawing.Point(366, 14)
        Me.ComboDeviceNum.Name = "ComboDeviceNum"
        Me.ComboDeviceNum.Size = New System.Drawing.Size(37, 21)
        Me.ComboDeviceNum.TabIndex = 1
        Me.ComboDeviceNum.Visible = False
        '
        'LblModel
        '
        Me.LblModel.AutoSize = True
        Me.LblModel.Location = New System.Drawing.Point(60, 19)
        Me.LblModel.Name = "LblModel"
        Me.LblModel.Size = New System.Drawing.Size(42, 13)
        Me.LblModel.TabIndex = 9
        Me.LblModel.Text = "Model :"
        '
        'LblSerNum
        '
        Me.LblSerNum.AutoSize = True
        Me.LblSerNum.Location = New System.Drawing.Point(160, 19)
        Me.LblSerNum.Name = "LblSerNum"
        Me.LblSerNum.Size = New System.Drawing.Size(28, 13)
        Me.LblSerNum.TabIndex = 9
        Me.LblSerNum.Text = "SN :"
        '
        'TxtSerialNumber
        '
        Me.TxtSerialNumber.Location = New System.Drawing.Point(191, 16)
        Me.TxtSerialNumber.Name = "TxtSerialNumber"
        Me.TxtSerialNumber.Size = New System.Drawing.Size(80, 20)
        Me.TxtSerialNumber.TabIndex = 10
        '
        'txtClusters
        '
        Me.txtClusters.Location = New System.Drawing.Point(331, 16)
        Me.txtClusters.Name = "txtClusters"
        Me.txtClusters.Size = New System.Drawing.Size(20, 20)
        Me.txtClusters.TabIndex = 10
        '
        'txtModel
        '
        Me.txtModel.Location = New System.Drawing.Point(104, 16)
        Me.txtModel.Name = "txtModel"
        Me.txtModel.Size = New System.Drawing.Size(49, 20)
        Me.txtModel.TabIndex = 10
        '
        'LblCluster
        '
        Me.LblCluster.AutoSize = True
        Me.LblCluster.Location = New System.Drawing.Point(279, 19)
        Me.LblCluster.Name = "LblCluster"
        Me.LblCluster.Size = New System.Drawing.Size(50, 13)
        Me.LblCluster.TabIndex = 9
        Me.LblCluster.Text = "Clusters :"
        '
        'GprProgress
        '
        Me.GprProgress.Controls.Add(Me.ProgressBar3)
        Me.GprProgress.Controls.Add(Me.ProgressBar2)
        Me.GprProgress.Controls.Add(Me.ProgressBar1)
        Me.GprProgress.Location = New System.Drawing.Point(5, 447)
        Me.GprProgress.Name = "GprProgress"
        Me.GprProgress.Size = New System.Drawing.Size(420, 40)
        Me.GprProgress.TabIndex = 19
        Me.GprProgress.TabStop = False
        Me.GprProgress.Text = "Progress"
        '
        'ProgressBar3
        '
        Me.ProgressBar3.Location = New System.Drawing.Point(283, 15)
        Me.ProgressBar3.Name = "ProgressBar3"
        Me.ProgressBar3.Size = New System.Drawing.Size(134, 14)
        Me.ProgressBar3.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.ProgressBar3.TabIndex = 3
        '
        'ProgressBar2
        '
        Me.ProgressBar2.Location = New System.Drawing.Point(143, 15)
        Me.ProgressBar2.Name = "ProgressBar2"
        Me.ProgressBar2.Size = New System.Drawing.Size(134, 14)
        Me.ProgressBar2.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.ProgressBar2.TabIndex = 2
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(3, 15)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(134, 14)
        Me.ProgressBar1.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.ProgressBar1.TabIndex = 1
        '
        'Demo_360X
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(860, 480)
        Me.Controls.Add(Me.PnlSystem)
        Me.Controls.Add(Me.GrpSysSelect)
        Me.Controls.Add(Me.GprProgress)
        Me.Name = "Demo_360X"
        Me.Text = "RENDAREN 360X Demo"
        Me.GrpSysConfig.ResumeLayout(False)
        Me.GrpSysConfig.PerformLayout()
        Me.GrpSysSelect.ResumeLayout(False)
        Me.GrpSysSelect.PerformLayout()
        Me.GprProgress.ResumeLayout(False)
        Me.PnlSystem.ResumeLayout(False)
        Me.GrpShutdown.ResumeLayout(False)
        Me.GrpShutdown.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents BtnOpenCloseSys As System.Windows.Forms.Button
    Friend WithEvents LblModel As System.Windows.Forms.Label
    Friend WithEvents txtModel As System.Windows.Forms.TextBox
    Friend WithEvents LblSerNum As System.Windows.Forms.Label
    Friend WithEvents TxtSerialNumber As System.Windows.Forms.TextBox
    Friend WithEvents ChkValidSysConfig As System.Windows.Forms.CheckBox
    Friend WithEvents GrpSysConfig As System.Windows.Forms.GroupBox
    Friend WithEvents TmrMonitor As System.Windows.Forms.Timer
    Friend WithEvents ComboDeviceNum As System.Windows.Forms.ComboBox
    Friend WithEvents txtClusters As System.Windows.Forms.TextBox
    Friend WithEvents LblCluster As System.Windows.Forms.Label
    Friend WithEvents TmrScrollIdle As System.Windows.Forms.Timer
    Friend WithEvents BtnResetSystem As System.Windows.Forms.Button
    Friend WithEvents LblFWVersion As System.Windows.Forms.Label
    Friend WithEvents GrpSysSelect As System.Windows.Forms.GroupBox
    Friend WithEvents LblPort As System.Windows.Forms.Label
    Friend WithEvents ComPortList As System.Windows.Forms.ComboBox
    Friend WithEvents BtnAbout As System.Windows.Forms.Button
    Friend WithEvents PnlSystem As System.Windows.Forms.Panel
    Friend WithEvents GprProgress As System.Windows.Forms.GroupBox
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents ProgressBar3 As System.Windows.Forms.ProgressBar
    Friend WithEvents ProgressBar2 As System.Windows.Forms.ProgressBar
    Friend WithEvents GrpShutdown As System.Windows.Forms.GroupBox
    Friend WithEvents cb_ShutdownEn As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TxtMaxTemp As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label

End Class
