''' <summary>
''' The library's example: a Display_Settings component bound to a panel of display previews, the
''' display list, the size slider with its label, the colour depth and refresh rate lists and the
''' Primary and Attached boxes. Apply calls UpdateSettings().
''' </summary>
Public Class frmExample
    Inherits Form

    ''' <summary>
    ''' Display_Settings1 is created with this container, and Dispose disposes the container when
    ''' disposing is True.
    ''' </summary>
    Private components As New System.ComponentModel.Container
    ''' <summary>
    ''' Field initialisers run before the constructor body, so every control below already exists
    ''' when the constructor hands it to Display_Settings1.
    ''' </summary>
    Private Display_Settings1 As New Display_Settings.Display_Settings(components)
    ''' <summary>
    ''' The controls are placed by fixed coordinates. Their right edges stop at x = 472 (12 + 460),
    ''' which fits the 484-pixel client width set in the constructor.
    ''' </summary>
    Private pnlDisplays As New Panel With {.Location = New Point(12, 12), .Size = New Size(460, 160), .BorderStyle = BorderStyle.FixedSingle}
    Private cboDisplay As New ComboBox With {.Location = New Point(12, 184), .Width = 460}
    Private trkSize As New TrackBar With {.Location = New Point(12, 214), .Width = 300}
    Private lblSize As New Label With {.Location = New Point(320, 220), .AutoSize = True}
    Private cboBPP As New ComboBox With {.Location = New Point(12, 264), .Width = 140}
    Private cboFrequency As New ComboBox With {.Location = New Point(164, 264), .Width = 140}
    Private chkPrimary As New CheckBox With {.Location = New Point(12, 296), .Text = "Primary"}
    Private chkAttached As New CheckBox With {.Location = New Point(164, 296), .Text = "Attached"}
    Private WithEvents btnApply As New Button With {.Location = New Point(372, 294), .Width = 100, .Text = "Apply"}

    Public Shared Sub Main()
        Application.Run(New frmExample)
    End Sub

    Public Sub New()
        Me.Text = "Display Settings"
        Me.ClientSize = New Size(484, 330)
        ' The controls go on the form first and are bound to the component afterwards, one
        ' property per control.
        Me.Controls.AddRange(New Control() {pnlDisplays, cboDisplay, trkSize, lblSize, cboBPP, cboFrequency, chkPrimary, chkAttached, btnApply})
        Display_Settings1.PanelDisplay = pnlDisplays
        Display_Settings1.DisplaySelection = cboDisplay
        Display_Settings1.SizeDisplay = trkSize
        Display_Settings1.SizeStringDisplay = lblSize
        Display_Settings1.BPPDisplay = cboBPP
        Display_Settings1.FrequencyDisplay = cboFrequency
        Display_Settings1.PrimaryDisplay = chkPrimary
        Display_Settings1.AttachedDisplay = chkAttached
    End Sub

    Private Sub btnApply_Click(sender As Object, e As EventArgs) Handles btnApply.Click
        ' The button stays greyed out for as long as the synchronous UpdateSettings call runs on
        ' the UI thread.
        btnApply.Enabled = False
        Display_Settings1.UpdateSettings()
        btnApply.Enabled = True
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' When disposing is False, the call comes from finalisation, so the managed components are
        ' left alone.
        If disposing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub
End Class
