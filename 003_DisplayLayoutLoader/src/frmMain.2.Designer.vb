<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.lstStatus = New System.Windows.Forms.ListBox()
        Me.btnBuildLayout = New System.Windows.Forms.Button()
        Me.tmrVerify = New System.Windows.Forms.Timer(Me.components)
        Me.Display_Settings1 = New Display_Settings.Display_Settings(Me.components)
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.btnPause = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lstStatus
        '
        Me.lstStatus.BackColor = System.Drawing.Color.Black
        Me.lstStatus.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lstStatus.ForeColor = System.Drawing.Color.White
        Me.lstStatus.FormattingEnabled = True
        Me.lstStatus.ItemHeight = 14
        Me.lstStatus.Location = New System.Drawing.Point(0, 3)
        Me.lstStatus.Name = "lstStatus"
        Me.lstStatus.Size = New System.Drawing.Size(413, 252)
        Me.lstStatus.TabIndex = 0
        '
        'btnBuildLayout
        '
        Me.btnBuildLayout.Location = New System.Drawing.Point(74, 270)
        Me.btnBuildLayout.Name = "btnBuildLayout"
        Me.btnBuildLayout.Size = New System.Drawing.Size(267, 23)
        Me.btnBuildLayout.TabIndex = 1
        Me.btnBuildLayout.Text = "Build New Layout"
        Me.btnBuildLayout.UseVisualStyleBackColor = True
        '
        'tmrVerify
        '
        Me.tmrVerify.Interval = 15000
        '
        'Display_Settings1
        '
        Me.Display_Settings1.AttachedDisplay = Nothing
        Me.Display_Settings1.BPPDisplay = Nothing
        Me.Display_Settings1.DisplayDivider = 16
        Me.Display_Settings1.DisplaySelection = Nothing
        Me.Display_Settings1.FrequencyDisplay = Nothing
        Me.Display_Settings1.PanelDisplay = Nothing
        Me.Display_Settings1.PrimaryDisplay = Nothing
        Me.Display_Settings1.SelectedIndex = 0
        Me.Display_Settings1.SizeDisplay = Nothing
        Me.Display_Settings1.SizeStringDisplay = Nothing
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.Icon = CType(resources.GetObject("NotifyIcon1.Icon"), System.Drawing.Icon)
        Me.NotifyIcon1.Text = "NotifyIcon1"
        Me.NotifyIcon1.Visible = True
        '
        'btnPause
        '
        Me.btnPause.Location = New System.Drawing.Point(74, 299)
        Me.btnPause.Name = "btnPause"
        Me.btnPause.Size = New System.Drawing.Size(267, 23)
        Me.btnPause.TabIndex = 2
        Me.btnPause.Text = "Pause Refresh"
        Me.btnPause.UseVisualStyleBackColor = True
        Me.btnPause.Visible = False
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.ClientSize = New System.Drawing.Size(427, 329)
        Me.Controls.Add(Me.btnPause)
        Me.Controls.Add(Me.btnBuildLayout)
        Me.Controls.Add(Me.lstStatus)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMain"
        Me.Text = "Monitor Layout Loader"
        Me.ResumeLayout(False)

    End Sub

End Class
