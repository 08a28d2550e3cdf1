''' <summary>
''' Checks Display_Settings against display lists that Helpers writes to the file named by
''' USER32_DISPLAYS. Each test seeds that file before it constructs Display_Settings, because the
''' constructor already reads the displays. The tests read results through Displays, the mode lists
''' and the bound WinForms controls. UpdateSettings and SetPrimaryDisplay write changes back, and
''' calling InitializeDisplays afterwards re-reads what was stored.
''' </summary>
Public Class DisplaySettingsTests
    <Fact>
    Public Sub InitializeDisplays_SkipsMirrorsAndVirtualDisplays_AndListsTheSelectedDisplaysModes()
        Helpers.UseDisplays(
            "\\.\DISPLAY1|Adapter A|Monitor A|1|0|0|1280|1024|32|60|1280x1024x32@60 1280x1024x32@75 1280x1024x16@60 1024x768x32@60 1280x1024x32@60 1280x1024x16@50",
            "\\.\DISPLAYV1|Virtual|Virtual Monitor|1|0|0|800|600|32|60|800x600x32@60",
            "\\.\DISPLAY2|Mirror|Mirror Monitor|8|0|0|800|600|32|60|800x600x32@60",
            "\\.\DISPLAY3|Adapter B|Monitor B|13|1280|0|800|600|32|60|800x600x32@60")
        Dim ds As New Display_Settings.Display_Settings

        Assert.Equal({"\\.\DISPLAY1", "\\.\DISPLAY3"}, ds.Displays.Select(Function(d) d.DeviceName))
        ' The primary is the second display kept, so its list index is 1, while its position among
        ' all four enumerated devices is 3.
        Assert.Equal(1, ds.PrimaryDisplayID)
        Assert.Equal(3, ds.PrimaryDisplayRegistryID)
        ' Sizes come from all of the selected display's modes, in first-seen order, with the
        ' repeated 1280x1024x32@60 collapsed. Depths are those offered at the current 1280x1024,
        ' and frequencies those at 1280x1024x32, so the 16-bit @50 mode adds no 50.
        Assert.Equal({New Size(1280, 1024), New Size(1024, 768)}, ds.Sizes)
        Assert.Equal({32, 16}, ds.BPPS)
        Assert.Equal({60, 75}, ds.Frequencies)
    End Sub

    <Fact>
    Public Sub SetPrimary_ClearsTheOldPrimary_AndLaysTheDisplaysOutInARowAroundIt()
        Helpers.UseSampleDisplays()
        Dim ds As New Display_Settings.Display_Settings

        ds.Displays(1).SetPrimary()

        Assert.Equal(1, ds.PrimaryDisplayID)
        Assert.False(ds.Displays(0).Primary)
        ' With Displays(1) at the origin, the displays form one row: the old primary sits one
        ' 1280-wide step to the left and the third display one step to the right.
        Assert.Equal({New Point(-1280, 0), New Point(0, 0), New Point(1280, 0)}, ds.Displays.Select(Function(d) d.Location))
    End Sub

    <Fact>
    Public Sub BoundControls_FollowTheChosenDisplay_AndASizeChangeRebuildsTheDepths()
        Helpers.UseSampleDisplays()
        Dim ds As New Display_Settings.Display_Settings
        Dim panel As New Panel With {.Size = New Size(400, 150)}
        Dim combo As New ComboBox, track As New TrackBar, label As New Label, bpp As New ComboBox, hz As New ComboBox
        Dim primary As New CheckBox, attached As New CheckBox
        ds.PanelDisplay = panel
        ds.DisplaySelection = combo
        ds.SizeDisplay = track
        ds.SizeStringDisplay = label
        ds.BPPDisplay = bpp
        ds.FrequencyDisplay = hz
        ds.PrimaryDisplay = primary
        ds.AttachedDisplay = attached
        ' The panel holds one display control for each of the sample's three displays.
        Assert.Equal(3, panel.Controls.Count)

        ' Index 2 is the detached display, so Attached is unchecked and the primary checkbox is
        ' disabled.
        combo.SelectedIndex = 2
        Assert.Equal(2, ds.SelectedIndex)
        Assert.Equal(New Size(1024, 768), ds.Sizes(track.Value))
        Assert.Equal("1024 by 768 pixles", label.Text)
        Assert.False(attached.Checked)
        Assert.False(primary.Enabled)
        Assert.True(DirectCast(panel.Controls(2), Display_Settings.ctrlDisp).Selected)
        Assert.False(DirectCast(panel.Controls(0), Display_Settings.ctrlDisp).Selected)

        combo.SelectedIndex = 1
        Assert.True(attached.Checked)
        Assert.True(attached.Enabled)
        Assert.Equal({"32 bit", "16 bit"}, bpp.Items.Cast(Of String))
        ' Moving the track bar writes the size to the chosen display and rebuilds the depth list
        ' for that size.
        track.Value = Array.IndexOf(ds.Sizes, New Size(1024, 768))
        Assert.Equal(New Size(1024, 768), ds.Displays(1).Size)
        Assert.Equal({"32 bit"}, bpp.Items.Cast(Of String))
        Assert.Equal("1024 by 768 pixles", label.Text)
    End Sub

    <Fact>
    Public Sub UpdateSettings_AppliesTheChangedLayout()
        ' The returned path lets the test read back what UpdateSettings wrote.
        Dim file = Helpers.UseSampleDisplays()
        Dim ds As New Display_Settings.Display_Settings
        ds.Displays(1).Size = New Size(1024, 768)
        ds.Displays(2).Attached = True

        Assert.Equal(Display_Settings.WinAPI.DisplaySetting_Results.DISP_CHANGE_SUCCESSFUL, ds.UpdateSettings())

        ds.InitializeDisplays()
        Assert.Equal(0, ds.PrimaryDisplayID)
        Assert.Equal(New Size(1024, 768), ds.Displays(1).Size)
        Assert.True(ds.Displays(2).Attached)
        ' 2304 is 1280 plus the new 1024 width of Displays(1), which starts at 1280.
        Assert.Equal(New Point(2304, 0), ds.Displays(2).Location)
        Assert.Contains("\\.\DISPLAY3|Stand-in Graphics Adapter|Stand-in Monitor C|1|2304|0|1024|768|32|60|", IO.File.ReadAllText(file))
    End Sub

    <Fact>
    Public Sub UpdateSettings_FindsTheOldPrimaryPastASkippedDevice_AndReportsAChangeThatFailed()
        ' The mirror comes first, so the list index of each kept display is one less than its
        ' enumeration position.
        Helpers.UseDisplays(
            "\\.\DISPLAY0|Mirror|Mirror Monitor|8|0|0|800|600|32|60|800x600x32@60",
            "\\.\DISPLAY1|Adapter A|Monitor A|1|1280|0|1280|1024|32|60|1280x1024x32@60",
            "\\.\DISPLAY2|Adapter B|Monitor B|5|0|0|1280|1024|32|60|1280x1024x32@60")
        Dim ds As New Display_Settings.Display_Settings
        ds.Displays(0).m_Primary = True
        ds.Displays(0).m_Location = New Point(0, 0)
        ds.Displays(1).m_Primary = False
        ds.Displays(1).m_Location = New Point(1280, 0)
        ' 1024x768 is not among this display's listed modes, which leads to DISP_CHANGE_BADMODE.
        ds.Displays(1).m_Size = New Size(1024, 768)

        Assert.Equal(Display_Settings.WinAPI.DisplaySetting_Results.DISP_CHANGE_BADMODE, ds.UpdateSettings())

        Assert.Equal(0, ds.PrimaryDisplayID)
        Assert.Equal(New Point(1280, 0), ds.Displays(1).Location)
        ' After the failed change, the size reads back as 1280x1024, while the primary choice and
        ' the position stay as set.
        Assert.Equal(New Size(1280, 1024), ds.Displays(1).Size)
    End Sub

    <Fact>
    Public Sub SetPrimaryDisplay_MovesTheNewPrimaryToTheOrigin()
        Helpers.UseSampleDisplays()
        Dim ds As New Display_Settings.Display_Settings

        ds.SetPrimaryDisplay("\\.\DISPLAY1", "\\.\DISPLAY2")

        ' Re-reading confirms the change was stored, not just held in memory.
        ds.InitializeDisplays()
        Assert.Equal(1, ds.PrimaryDisplayID)
        Assert.Equal(New Point(0, 0), ds.Displays(1).Location)
        Assert.Equal(New Point(1280, 0), ds.Displays(0).Location)
    End Sub
End Class
