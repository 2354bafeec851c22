<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class setup_log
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
        Me.btn_OK = New System.Windows.Forms.Button
        Me.btn_Cancel = New System.Windows.Forms.Button
        Me.GroupBox10 = New System.Windows.Forms.GroupBox
        Me.Label35 = New System.Windows.Forms.Label
        Me.TicksPerLog = New System.Windows.Forms.TextBox
        Me.ChkEnableLog = New System.Windows.Forms.CheckBox
        Me.TxtLogfileName = New System.Windows.Forms.TextBox
        Me.BtnLogfileName = New System.Windows.Forms.Button
        Me.GroupBox10.SuspendLayout()
        Me.SuspendLayout()
        '
        'btn_OK
        '
        Me.btn_OK.Location = New System.Drawing.Point(7, 83)
        Me.btn_OK.Name = "btn_OK"
        Me.btn_OK.Size = New System.Drawing.Size(75, 23)
        Me.btn_OK.TabIndex = 0
        Me.btn_OK.Text = "OK"
        Me.btn_OK.UseVisualStyleBackColor = True
        '
        'btn_Cancel
        '
        Me.btn_Cancel.Location = New System.Drawing.Point(222, 83)
        Me.btn_Cancel.Name = "btn_Cancel"
        Me.btn_Cancel.Size = New System.Drawing.Size(75, 23)
        Me.btn_Cancel.TabIndex = 1
        Me.btn_Cancel.Text = "Cancel"
        Me.btn_Cancel.UseVisualStyleBackColor = True
        '
        'GroupBox10
        '
        Me.GroupBox10.Controls.Add(Me.Label35)
        Me.GroupBox10.Controls.Add(Me.TicksPerLog)
        Me.GroupBox10.Controls.Add(Me.ChkEnableLog)
        Me.GroupBox10.Controls.Add(Me.TxtLogfileName)
        Me.GroupBox10.Controls.Add(Me.BtnLogfileName)
        Me.GroupBox10.Location = New System.Drawing.Point(1, 12)
        Me.GroupBox10.Name = "GroupBox10"
        Me.GroupBox10.Size = New System.Drawing.Size(296, 65)
        Me.GroupBox10.TabIndex = 41
        Me.GroupBox10.TabStop = False
        Me.GroupBox10.Text = "Logging"
        '
        'Label35
        '
        Me.Label35.AutoSize = True
        Me.Label35.Location = New System.Drawing.Point(107, 44)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(102, 13)
        Me.Label35.TabIndex = 13
        Me.Label35.Text = "100ms Ticks per log"
        '
        'TicksPerLog
        '
        Me.TicksPerLog.Location = New System.Drawing.Point(213, 40)
        Me.TicksPerLog.Name = "TicksPerLog"
        Me.TicksPerLog.Size = New System.Drawing.Size(71, 20)
        Me.TicksPerLog.TabIndex = 13
        Me.TicksPerLog.Text = "100"
        Me.TicksPerLog.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'ChkEnableLog
        '
        Me.ChkEnableLog.AutoSize = True
        Me.ChkEnableLog.Location = New System.Drawing.Point(6, 44)
        Me.ChkEnableLog.Name = "ChkEnableLog"
        Me.ChkEnableLog.Size = New System.Drawing.Size(100, 17)
        Me.ChkEnableLog.TabIndex = 12
        Me.ChkEnableLog.Text = "Enable Logging"
        Me.ChkEnableLog.UseVisualStyleBackColor = True
        '
        'TxtLogfileName
        '
        Me.TxtLogfileName.Location = New System.Drawing.Point(95, 16)
        Me.TxtLogfileName.Name = "TxtLogfileName"
        Me.TxtLogfileName.Size = New System.Drawing.Size(191, 20)
        Me.TxtLogfileName.TabIndex = 39
        '
        'BtnLogfileName
        '
        Me.BtnLogfileName.Location = New System.Drawing.Point(6, 16)
        Me.BtnLogfileName.Name = "BtnLogfileName"
        Me.BtnLogfileName.Size = New System.Drawing.Size(78, 23)
        Me.BtnLogfileName.TabIndex = 38
        Me.BtnLogfileName.Text = "Logfile Name"
        Me.BtnLogfileName.UseVisualStyleBackColor = True
        '
        'setup_log
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(309, 117)
        Me.Controls.Add(Me.GroupBox10)
        Me.Controls.Add(Me.btn_Cancel)
        Me.Controls.Add(Me.btn_OK)
        Me.Name = "setup_log"
        Me.Text = "setup_log"
        Me.GroupBox10.ResumeLayout(False)
        Me.GroupBox10.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btn_OK As System.Windows.Forms.Button
    Friend WithEvents btn_Cancel As System.Windows.Forms.Button
    Friend WithEvents GroupBox10 As System.Windows.Forms.GroupBox
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents TicksPerLog As System.Windows.Forms.TextBox
    Friend WithEvents ChkEnableLog As System.Windows.Forms.CheckBox
    Friend WithEvents TxtLogfileName As System.Windows.Forms.TextBox
    Friend WithEvents BtnLogfileName As System.Windows.Forms.Button
End Class
