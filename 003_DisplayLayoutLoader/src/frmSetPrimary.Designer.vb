<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSetPrimary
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSetPrimary))
        Me.lblShowDisplayName = New System.Windows.Forms.Label()
        Me.btnRunLaunchpad = New System.Windows.Forms.Button()
        Me.cntxmnuAdvanced = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuExitToWindows = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOpenCntrlPanel = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRstOptions = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuShutdown = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuReboot = New System.Windows.Forms.ToolStripMenuItem()
        Me.lblAdvanced = New System.Windows.Forms.Label()
        Me.gbox_MonitorControls = New DisplayLayoutLoader.myGroupBox(Me.components)
        Me.btnSaveMonitorInfo = New System.Windows.Forms.Button()
        Me.btnSetPrimary = New System.Windows.Forms.Button()
        Me.btnShowDisplayProperties = New System.Windows.Forms.Button()
        Me.cntxmnuAdvanced.SuspendLayout()
        Me.gbox_MonitorControls.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblShowDisplayName
        '
        Me.lblShowDisplayName.AutoSize = True
        Me.lblShowDisplayName.BackColor = System.Drawing.Color.Transparent
        Me.lblShowDisplayName.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblShowDisplayName.ForeColor = System.Drawing.Color.White
        Me.lblShowDisplayName.Location = New System.Drawing.Point(12, 10)
        Me.lblShowDisplayName.Name = "lblShowDisplayName"
        Me.lblShowDisplayName.Size = New System.Drawing.Size(255, 19)
        Me.lblShowDisplayName.TabIndex = 2
        Me.lblShowDisplayName.Text = "LaunchPad Monitor Setup Utility"
        '
        'btnRunLaunchpad
        '
        Me.btnRunLaunchpad.BackColor = System.Drawing.Color.White
        Me.btnRunLaunchpad.BackgroundImage = CType(resources.GetObject("btnRunLaunchpad.BackgroundImage"), System.Drawing.Image)
        Me.btnRunLaunchpad.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.btnRunLaunchpad.Location = New System.Drawing.Point(41, 282)
        Me.btnRunLaunchpad.Name = "btnRunLaunchpad"
        Me.btnRunLaunchpad.Size = New System.Drawing.Size(715, 140)
        Me.btnRunLaunchpad.TabIndex = 3
        Me.btnRunLaunchpad.UseVisualStyleBackColor = False
        '
        'cntxmnuAdvanced
        '
        Me.cntxmnuAdvanced.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuExitToWindows, Me.mnuExit, Me.mnuOpenCntrlPanel, Me.mnuRstOptions})
        Me.cntxmnuAdvanced.Name = "cntxmnuAdvanced"
        Me.cntxmnuAdvanced.Size = New System.Drawing.Size(179, 92)
        '
        'mnuExitToWindows
        '
        Me.mnuExitToWindows.Name = "mnuExitToWindows"
        Me.mnuExitToWindows.Size = New System.Drawing.Size(178, 22)
        Me.mnuExitToWindows.Text = "Exit to Windows"
        Me.mnuExitToWindows.Visible = False
        '
        'mnuExit
        '
        Me.mnuExit.Name = "mnuExit"
        Me.mnuExit.Size = New System.Drawing.Size(178, 22)
        Me.mnuExit.Text = "Exit this Program"
        '
        'mnuOpenCntrlPanel
        '
        Me.mnuOpenCntrlPanel.Name = "mnuOpenCntrlPanel"
        Me.mnuOpenCntrlPanel.Size = New System.Drawing.Size(178, 22)
        Me.mnuOpenCntrlPanel.Text = "Open Control Panel"
        '
        'mnuRstOptions
        '
        Me.mnuRstOptions.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuShutdown, Me.mnuReboot})
        Me.mnuRstOptions.Name = "mnuRstOptions"
        Me.mnuRstOptions.Size = New System.Drawing.Size(178, 22)
        Me.mnuRstOptions.Text = "Restart Options"
        '
        'mnuShutdown
        '
        Me.mnuShutdown.Name = "mnuShutdown"
        Me.mnuShutdown.Size = New System.Drawing.Size(128, 22)
        Me.mnuShutdown.Text = "Shutdown"
        '
        'mnuReboot
        '
        Me.mnuReboot.Name = "mnuReboot"
        Me.mnuReboot.Size = New System.Drawing.Size(128, 22)
        Me.mnuReboot.Text = "Reboot"
        '
        'lblAdvanced
        '
        Me.lblAdvanced.AutoSize = True
        Me.lblAdvanced.BackColor = System.Drawing.Color.Transparent
        Me.lblAdvanced.ContextMenuStrip = Me.cntxmnuAdvanced
        Me.lblAdvanced.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAdvanced.Location = New System.Drawing.Point(354, 530)
        Me.lblAdvanced.Name = "lblAdvanced"
        Me.lblAdvanced.Size = New System.Drawing.Size(131, 20)
        Me.lblAdvanced.TabIndex = 6
        Me.lblAdvanced.Text = "More Options..."
        '
        'gbox_MonitorControls
        '
        Me.gbox_MonitorControls.BackColor = System.Drawing.Color.White
        Me.gbox_MonitorControls.Controls.Add(Me.btnSaveMonitorInfo)
        Me.gbox_MonitorControls.Controls.Add(Me.btnSetPrimary)
        Me.gbox_MonitorControls.Controls.Add(Me.btnShowDisplayProperties)
        Me.gbox_MonitorControls.Location = New System.Drawing.Point(41, 107)
        Me.gbox_MonitorControls.Name = "gbox_MonitorControls"
        Me.gbox_MonitorControls.Size = New System.Drawing.Size(715, 140)
        Me.gbox_MonitorControls.TabIndex = 8
        Me.gbox_MonitorControls.TabStop = False
        '
        'btnSaveMonitorInfo
        '
        Me.btnSaveMonitorInfo.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.btnSaveMonitorInfo.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSaveMonitorInfo.Image = Global.DisplayLayoutLoader.My.Resources.Resources.Save_32
        Me.btnSaveMonitorInfo.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnSaveMonitorInfo.Location = New System.Drawing.Point(211, 99)
        Me.btnSaveMonitorInfo.Name = "btnSaveMonitorInfo"
        Me.btnSaveMonitorInfo.Size = New System.Drawing.Size(480, 40)
        Me.btnSaveMonitorInfo.TabIndex = 2
        Me.btnSaveMonitorInfo.Text = "Save Monitor Info!"
        Me.btnSaveMonitorInfo.UseVisualStyleBackColor = False
        '
        'btnSetPrimary
        '
        Me.btnSetPrimary.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.btnSetPrimary.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.btnSetPrimary.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSetPrimary.Image = Global.DisplayLayoutLoader.My.Resources.Resources.accept_32
        Me.btnSetPrimary.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnSetPrimary.Location = New System.Drawing.Point(211, 8)
        Me.btnSetPrimary.Name = "btnSetPrimary"
        Me.btnSetPrimary.Size = New System.Drawing.Size(480, 40)
        Me.btnSetPrimary.TabIndex = 0
        Me.btnSetPrimary.Text = "Set this Monitor as Primary"
        Me.btnSetPrimary.UseVisualStyleBackColor = False
        '
        'btnShowDisplayProperties
        '
        Me.btnShowDisplayProperties.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.btnShowDisplayProperties.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnShowDisplayProperties.Image = Global.DisplayLayoutLoader.My.Resources.Resources.gears_32
        Me.btnShowDisplayProperties.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnShowDisplayProperties.Location = New System.Drawing.Point(211, 54)
        Me.btnShowDisplayProperties.Name = "btnShowDisplayProperties"
        Me.btnShowDisplayProperties.Size = New System.Drawing.Size(480, 40)
        Me.btnShowDisplayProperties.TabIndex = 1
        Me.btnShowDisplayProperties.Text = "Adjust Monitor Resolutions"
        Me.btnShowDisplayProperties.UseVisualStyleBackColor = False
        '
        'frmSetPrimary
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(800, 600)
        Me.Controls.Add(Me.btnRunLaunchpad)
        Me.Controls.Add(Me.gbox_MonitorControls)
        Me.Controls.Add(Me.lblAdvanced)
        Me.Controls.Add(Me.lblShowDisplayName)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmSetPrimary"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmSetPrimary"
        Me.cntxmnuAdvanced.ResumeLayout(False)
        Me.gbox_MonitorControls.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblShowDisplayName As System.Windows.Forms.Label
    Friend WithEvents btnRunLaunchpad As System.Windows.Forms.Button
    Friend WithEvents cntxmnuAdvanced As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuExitToWindows As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblAdvanced As System.Windows.Forms.Label
    Friend WithEvents mnuRstOptions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuShutdown As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuReboot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnSaveMonitorInfo As System.Windows.Forms.Button
    Friend WithEvents btnShowDisplayProperties As System.Windows.Forms.Button
    Friend WithEvents btnSetPrimary As System.Windows.Forms.Button
    Friend WithEvents gbox_MonitorControls As DisplayLayoutLoader.myGroupBox
    Friend WithEvents mnuOpenCntrlPanel As System.Windows.Forms.ToolStripMenuItem
End Class
