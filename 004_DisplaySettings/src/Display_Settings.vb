''' <summary>
''' Enumerates the system's display adapters through WinAPI.EnumDisplayDevices, wraps each usable
''' adapter and its first monitor in a Display, and keeps that array plus a selected index as the
''' state every other member reads. Optional WinForms controls are attached through the public
''' properties. Each setter unhooks the old control, hooks the new one and fills it from the
''' selected display, and the control handlers write the user's choices back into that Display.
''' Changes raised by a Display come back through the Disp_ handlers, which rebuild the mode lists,
''' refresh the affected controls and re-raise a matching public event. UpdateSettings stages every
''' display with ChangeDisplaySettingsEx, waits, applies the staged settings and then enumerates
''' again.
''' </summary>
<Global.System.Drawing.ToolboxBitmap(GetType(Display_Settings), "DualDisplay")> _
Public Class Display_Settings
    Inherits System.ComponentModel.Component

#Region "Private Components"
    ''' <summary>
    ''' Designer container; Dispose releases it.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Hosts one ctrlDisp per display as a scaled map, and its size drives the scaling in
    ''' SetPanelDisplayPositions.
    ''' </summary>
    Private ctrl_Panel As Windows.Forms.Control
    Private ctrl_DisplaySelect As Windows.Forms.ComboBox
    Private ctrl_Size As Windows.Forms.TrackBar
    Private ctrl_bpp As Windows.Forms.ComboBox
    Private ctrl_Frequency As Windows.Forms.ComboBox
    Private ctrl_SizeString As Windows.Forms.Control
    ''' <summary>
    ''' Holds one ctrlDisp per display in the same order as m_Displays, so index i in both lists
    ''' refers to the same display; the PanelDisplay setter builds it.
    ''' </summary>
    Private ctrl_Displays As New List(Of ctrlDisp)
    Private ctrl_Primary As Windows.Forms.CheckBox
    Private ctrl_Attached As Windows.Forms.CheckBox
#End Region


    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        ' Runs the parameterless constructor first, so displays are enumerated before the
        ' component joins the container, which then disposes it along with its owner.
        MyClass.New()
        If Not container Is Nothing Then
            container.Add(Me)
        End If
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        'This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        Me.InitializeDisplays()
    End Sub

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Only the designer container is disposed here; attached controls are not.
            If disposing AndAlso Not (Me.components Is Nothing) Then
                Me.components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Component Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub


    Public Property PanelDisplay As Windows.Forms.Control
        Get
            Return Me.ctrl_Panel
        End Get
        Set(value As Windows.Forms.Control)

            ' Before the panel is switched, every ctrlDisp of the old panel is unhooked and
            ' disposed, so none of them keeps calling ctrl_Panel_Clicked.
            If Not Me.ctrl_Panel Is Nothing Then
                RemoveHandler Me.ctrl_Panel.SizeChanged, AddressOf ctrl_panel_SizeChanged
                Me.ctrl_Panel.Controls.Clear()

                ' Expects ctrl_Displays to hold one control per entry of m_Displays, as the loop
                ' below builds it.
                For i = 0 To Me.m_Displays.Length - 1
                    RemoveHandler Me.ctrl_Displays(i).Click, AddressOf ctrl_Panel_Clicked
                    Me.ctrl_Displays(i).Dispose()
                Next

                Me.ctrl_Displays.Clear()
            End If


            Me.ctrl_Panel = value

            If Not Me.ctrl_Panel Is Nothing Then
                AddHandler Me.ctrl_Panel.SizeChanged, AddressOf ctrl_panel_SizeChanged

                For i = 0 To Me.m_Displays.Length - 1
                    ' Each ctrlDisp gets its index i, which ctrl_Panel_Clicked later reads back as
                    ' ScreenNumber to select that display.
                    Dim lDispCtrl As New ctrlDisp(i, Me.m_Displays(i).Attached)
                    Me.ctrl_Displays.Add(lDispCtrl)
                    Me.ctrl_Panel.Controls.Add(lDispCtrl)

                    lDispCtrl.Visible = True
                    AddHandler lDispCtrl.Click, AddressOf ctrl_Panel_Clicked
                Next


                ' Places and sizes the new controls at once instead of waiting for the panel's
                ' first SizeChanged.
                Me.SetPanelDisplayPositions()
            End If
        End Set
    End Property

    Public Property DisplaySelection As Windows.Forms.ComboBox
        Get
            Return Me.ctrl_DisplaySelect
        End Get
        Set(value As Windows.Forms.ComboBox)

            If Not Me.ctrl_DisplaySelect Is Nothing Then
                Me.ctrl_DisplaySelect.Items.Clear()
                RemoveHandler Me.ctrl_DisplaySelect.SelectedIndexChanged, AddressOf ctrl_DisplaySelect_SelectedIndexChanged
            End If

            Me.ctrl_DisplaySelect = value

            If Not Me.ctrl_DisplaySelect Is Nothing Then
                AddHandler Me.ctrl_DisplaySelect.SelectedIndexChanged, AddressOf ctrl_DisplaySelect_SelectedIndexChanged
                ' DropDownList keeps typed text out, so SelectedIndex is always a display index or
                ' -1.
                Me.ctrl_DisplaySelect.DropDownStyle = Windows.Forms.ComboBoxStyle.DropDownList
                Me.ctrl_DisplaySelect.Items.Clear()

                For i = 0 To Me.m_Displays.Length - 1
                    ' The 1-based number comes first: display index 0 with monitor M on adapter A
                    ' reads "1: M on A".
                    ctrl_DisplaySelect.Items.Add(String.Format("{2}: {0} on {1}", Me.m_Displays(i).MonitorName, Me.m_Displays(i).AdapterName, i + 1))
                Next

                ' Setting the combo's index can raise SelectedIndexChanged, whose handler writes
                ' the value back to SelectedIndex and refreshes every attached control.
                Me.ctrl_DisplaySelect.SelectedIndex = Me.SelectedIndex
            End If
        End Set
    End Property

    Public Property SizeDisplay As Windows.Forms.TrackBar
        Get
            Return Me.ctrl_Size
        End Get
        Set(value As Windows.Forms.TrackBar)

            If Not Me.ctrl_Size Is Nothing Then
                RemoveHandler Me.ctrl_Size.ValueChanged, AddressOf ctrl_Size_ValueChanged
            End If

            Me.ctrl_Size = value

            If Not Me.ctrl_Size Is Nothing Then
                AddHandler Me.ctrl_Size.ValueChanged, AddressOf ctrl_Size_ValueChanged

                ' Trackbar positions are indexes into Sizes, so Maximum is the last index, and it
                ' is set before Value so the new value stays within range.
                Me.ctrl_Size.Maximum = Me.Sizes.Length - 1
                ' Value is the position of the selected display's current size in Sizes, which
                ' UpdateModes built from that display's modes.
                Me.ctrl_Size.Value = Array.IndexOf(Me.Sizes, Me.m_Displays(Me.SelectedIndex).Size)
            ElseIf Not Me.ctrl_SizeString Is Nothing Then
                Me.ctrl_SizeString = Nothing
            End If
        End Set
    End Property

    Public Property SizeStringDisplay As Windows.Forms.Control
        Get
            Return Me.ctrl_SizeString
        End Get
        Set(value As Windows.Forms.Control)

            ' A trackbar must be attached first; detaching the trackbar later clears this label
            ' again.
            If (Not value Is Nothing) AndAlso (Me.ctrl_Size Is Nothing) Then
                Throw New Exception("You can not use the SizeStringDisplay without a Size Trackbar Selected.")
            End If

            Me.ctrl_SizeString = value

            If Not Me.ctrl_SizeString Is Nothing Then
                ' The label follows the trackbar position: Value 2 shows the third entry of Sizes,
                ' for example "1280 by 720 pixles".
                Dim lSize As Drawing.Size = Me.Sizes(Me.ctrl_Size.Value)
                Me.ctrl_SizeString.Text = String.Format("{0} by {1} pixles", lSize.Width, lSize.Height)
            End If
        End Set
    End Property

    Public Property BPPDisplay As Windows.Forms.ComboBox
        Get
            Return Me.ctrl_bpp
        End Get
        Set(value As Windows.Forms.ComboBox)

            If Not Me.ctrl_bpp Is Nothing Then
                Me.ctrl_bpp.Items.Clear()
                RemoveHandler Me.ctrl_bpp.SelectedIndexChanged, AddressOf ctrl_bpp_SelectedIndexChanged
            End If

            Me.ctrl_bpp = value

            If Not Me.ctrl_bpp Is Nothing Then
                AddHandler Me.ctrl_bpp.SelectedIndexChanged, AddressOf ctrl_bpp_SelectedIndexChanged
                Me.ctrl_bpp.DropDownStyle = Windows.Forms.ComboBoxStyle.DropDownList
                Me.ctrl_bpp.Items.Clear()

                ' Items are added in m_BPPS order, so a combo index equals a list index, which
                ' ctrl_bpp_SelectedIndexChanged relies on.
                For Each BPP As Integer In Me.m_BPPS
                    Me.ctrl_bpp.Items.Add(String.Format("{0} bit", BPP))
                Next

                ' If the current depth is not in the list, IndexOf gives -1 and the combo shows no
                ' selection.
                Me.ctrl_bpp.SelectedIndex = Me.m_BPPS.IndexOf(Me.m_Displays(Me.SelectedIndex).BitsPerPixel)
            End If
        End Set
    End Property

    Public Property FrequencyDisplay As Windows.Forms.ComboBox
        Get
            Return Me.ctrl_Frequency
        End Get
        Set(value As Windows.Forms.ComboBox)

            If Not Me.ctrl_Frequency Is Nothing Then
                Me.ctrl_Frequency.Items.Clear()
                RemoveHandler Me.ctrl_Frequency.SelectedIndexChanged, AddressOf ctrl_Frequency_SelectedIndexChanged
            End If

            Me.ctrl_Frequency = value

            If Not Me.ctrl_Frequency Is Nothing Then
                AddHandler Me.ctrl_Frequency.SelectedIndexChanged, AddressOf ctrl_Frequency_SelectedIndexChanged
                Me.ctrl_Frequency.DropDownStyle = Windows.Forms.ComboBoxStyle.DropDownList
                Me.ctrl_Frequency.Items.Clear()

                ' Items follow m_Frequencies order for ctrl_Frequency_SelectedIndexChanged; a
                ' frequency that is not offered gives -1 and no selection.
                For Each hz As Integer In Me.m_Frequencies
                    Me.ctrl_Frequency.Items.Add(String.Format("{0} Htz", hz))
                Next

                Me.ctrl_Frequency.SelectedIndex = Me.m_Frequencies.IndexOf(Me.m_Displays(Me.SelectedIndex).Frequency)
            End If
        End Set
    End Property

    Public Property PrimaryDisplay As Windows.Forms.CheckBox
        Get
            Return Me.ctrl_Primary
        End Get
        Set(value As Windows.Forms.CheckBox)

            If Not Me.ctrl_Primary Is Nothing Then
                RemoveHandler Me.ctrl_Primary.CheckedChanged, AddressOf ctrl_Primary_CheckedChanged
            End If

            Me.ctrl_Primary = value

            If Not Me.ctrl_Primary Is Nothing Then
                AddHandler Me.ctrl_Primary.CheckedChanged, AddressOf ctrl_Primary_CheckedChanged
                ' Fills the new check box from the selected display right away.
                Me.SetCheckBoxes()
            End If
        End Set
    End Property

    Public Property AttachedDisplay As Windows.Forms.CheckBox
        Get
            Return Me.ctrl_Attached
        End Get
        Set(value As Windows.Forms.CheckBox)

            If Not Me.ctrl_Attached Is Nothing Then
                RemoveHandler Me.ctrl_Attached.CheckedChanged, AddressOf ctrl_Attach_CheckedChanged
            End If

            Me.ctrl_Attached = value

            If Not Me.ctrl_Attached Is Nothing Then
                AddHandler Me.ctrl_Attached.CheckedChanged, AddressOf ctrl_Attach_CheckedChanged
                Me.SetCheckBoxes()
            End If
        End Set
    End Property

    Private Sub SetCheckBoxes()

        ' Both boxes reflect only the selected display.
        Dim lDisp As Display = Me.m_Displays(Me.SelectedIndex)

        If Not Me.ctrl_Primary Is Nothing Then
            Me.ctrl_Primary.Checked = lDisp.Primary
            ' The box is disabled once the display is primary, so it can't be unchecked here; it
            ' is also disabled while the display is detached, so a display must be attached before
            ' it can become primary.
            Me.ctrl_Primary.Enabled = (Not lDisp.Primary)
            If Not lDisp.Attached Then Me.ctrl_Primary.Enabled = False
        End If

        If Not Me.ctrl_Attached Is Nothing Then
            Me.ctrl_Attached.Checked = lDisp.Attached
            ' The primary display's Attached box is disabled, so the primary can't be detached
            ' through this control.
            Me.ctrl_Attached.Enabled = (Not lDisp.Primary)
        End If
    End Sub

    ''' <summary>
    ''' Carries progress text from UpdateSettings and SetPrimaryDisplay.
    ''' </summary>
    Public Event DebugMSG(ByVal Message As String)

    Private m_Displays() As Display
    ''' <summary>
    ''' Used by InitializeDisplays. Resetting SelectedIndex to 0 runs UpdateModes and refreshes
    ''' every attached control for the new array, which therefore needs at least one display.
    ''' </summary>
    Private WriteOnly Property m_DisplaySet() As Display()
        Set(value As Display())
            Me.m_Displays = value
            Me.SelectedIndex = 0
        End Set
    End Property

    ''' <summary>Gets the current ID of the adapter/monitor combo for the Primary display. This should be used prior to setting the primary display.</summary>
    Public ReadOnly Property PrimaryDisplayRegistryID As Integer
        Get
            Dim adapter As New WinAPI.DISPLAY_DEVICE
            ' cb must hold the structure size before EnumDisplayDevices fills the structure.
            adapter.cb = Runtime.InteropServices.Marshal.SizeOf(adapter)


            Dim i As Integer = 0
            ' Counts every device the system returns, filtered ones included, so the index matches
            ' EnumDisplayDevices positions and not m_Displays positions. If no device has the
            ' flag, the loop ends and the property returns the Integer default, 0.
            While WinAPI.EnumDisplayDevices(Nothing, i, adapter, Nothing) = True
                ' x = (x Or flag) holds only when every bit of flag is set in x, so this tests for
                ' the primary bit.
                If adapter.StateFlags = (adapter.StateFlags Or WinAPI.Display_Device_Stateflags.DISPLAY_DEVICE_PRIMARY_DEVICE) Then Return i
                i += 1
                ' Each call gets a fresh structure with cb set again.
                adapter = New WinAPI.DISPLAY_DEVICE
                adapter.cb = Runtime.InteropServices.Marshal.SizeOf(adapter)
            End While

        End Get
    End Property

    ''' <summary>Readonly value for Displays Array</summary>
    Public ReadOnly Property Displays As Display()
        Get
            ' Returns the array itself, so callers see and can change the same Display objects the
            ' component uses.
            Return Me.m_Displays
        End Get
    End Property

    Public ReadOnly Property PrimaryDisplayID As Integer
        Get
            ' Gives the first display flagged Primary. Return Nothing on an Integer yields 0, so
            ' with no primary, index 0 is reported.
            For i As Integer = 0 To Me.m_Displays.Length - 1
                If Me.m_Displays(i).Primary Then Return i
            Next
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Index into m_Displays of the display the controls edit; every control handler writes to this
    ''' entry.
    ''' </summary>
    Dim m_SelectedIndex As Integer = 0

    ''' <remarks>Changed for the Display has been changed.</remarks>
    Public Property SelectedIndex As Integer
        Get
            Return Me.m_SelectedIndex
        End Get
        Set(mValue As Integer)
            ' Stored first because UpdateModes and the control updates below read SelectedIndex.
            Me.m_SelectedIndex = mValue

            ' Mode lists are rebuilt before any control is refilled, since the trackbar and combos
            ' index into them.
            Call Me.UpdateModes()

            If Not Me.ctrl_Panel Is Nothing Then
                For i As Integer = 0 To Me.ctrl_Displays.Count - 1
                    ' Only the ctrlDisp at the new index is shown as selected.
                    If mValue = i Then
                        Me.ctrl_Displays(i).Selected = True
                    Else
                        Me.ctrl_Displays(i).Selected = False
                    End If
                Next
            End If

            ' If the combo's index actually changes, its handler fires and sets SelectedIndex to
            ' the same value, so this setter runs one more time.
            If Not Me.ctrl_DisplaySelect Is Nothing Then Me.ctrl_DisplaySelect.SelectedIndex = Me.m_SelectedIndex
            If Not Me.ctrl_Size Is Nothing Then
                Me.ctrl_Size.Maximum = Me.Sizes.Length - 1
                Me.ctrl_Size.Value = Array.IndexOf(Me.Sizes, Me.m_Displays(Me.SelectedIndex).Size)
                If Not Me.ctrl_SizeString Is Nothing Then
                    Dim lSize As Drawing.Size = Me.Sizes(Me.ctrl_Size.Value)
                    Me.ctrl_SizeString.Text = String.Format("{0} by {1} pixles", lSize.Width, lSize.Height)
                End If
                ' Writes the trackbar position to the console.
                Console.WriteLine(Me.ctrl_Size.Value)
            End If

            Call Me.SetCheckBoxes()
            Call Me.SetPanelDisplayPositions()

            ' Raised last, so listeners see the controls and mode lists already refreshed.
            RaiseEvent SelectedIndexChanged(Me, New EventArgs)
        End Set
    End Property

    ''' <summary>
    ''' Scale between screen pixels and panel pixels: with 16, a 1920 by 1080 display becomes a 120
    ''' by 68 control, because 67.5 is rounded to the even 68.
    ''' </summary>
    Private m_DisplayDivider As Integer = 16
    Public Property DisplayDivider As Integer
        Get
            Return Me.m_DisplayDivider
        End Get
        Set(value As Integer)
            Me.m_DisplayDivider = value
            ' Redraws the panel map at once with the new scale.
            Me.SetPanelDisplayPositions()
        End Set
    End Property

#Region "Display Change Events"
    ''' <summary>
    ''' Each is re-raised from the matching Disp_ handler, with the Display that changed as sender.
    ''' </summary>
    Public Event Display_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event Display_BitPerPixelChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event Display_FrequencyChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event Display_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event Display_AttachedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event Display_PrimaryChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event Display_StateFlagsChanged(ByVal sender As Object, ByVal e As System.EventArgs)
#End Region

    ''' <summary>
    ''' Raised at the end of each SelectedIndex assignment, even when the value does not change.
    ''' </summary>
    Public Event SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

#Region "Display Array Setup"
    Public Sub InitializeDisplays()

        ' Collects the usable displays, which become m_Displays in enumeration order.
        Dim lDispList As New List(Of Display)

        Dim AdapterDevice As New WinAPI.DISPLAY_DEVICE
        AdapterDevice.cb = Runtime.InteropServices.Marshal.SizeOf(AdapterDevice)

        Dim currentMonitor As Integer = 0

        ' The adapter index grows by one until EnumDisplayDevices returns False, which ends the
        ' enumeration.
        While WinAPI.EnumDisplayDevices(Nothing, currentMonitor, AdapterDevice, Nothing) = True

            ' Skips a device whose StateFlags equal the mirroring flag exactly, and any device
            ' whose name contains "DISPLAYV" in any letter case; skipped devices still use up an
            ' index.
            If Not (AdapterDevice.StateFlags = WinAPI.Display_Device_Stateflags.DISPLAY_DEVICE_MIRRORING_DRIVER) And Not AdapterDevice.DeviceName.ToUpper.Contains("DISPLAYV") Then
                Dim MonitorDevice As New WinAPI.DISPLAY_DEVICE
                MonitorDevice.cb = Runtime.InteropServices.Marshal.SizeOf(MonitorDevice)

                ' Passing the adapter name with index 0 returns the first monitor on that adapter.
                WinAPI.EnumDisplayDevices(AdapterDevice.DeviceName, 0, MonitorDevice, Nothing)

                Dim lDisp As New Display(AdapterDevice, MonitorDevice)
                lDispList.Add(lDisp)

                ' Every Display event goes to a Disp_ handler, which refreshes the controls and
                ' re-raises the event publicly.
                AddHandler lDisp.AttachedChanged, AddressOf Disp_AttachedChanged
                AddHandler lDisp.BitPerPixelChanged, AddressOf Disp_BitPerPixelChanged
                AddHandler lDisp.FrequencyChanged, AddressOf Disp_FrequencyChanged
                AddHandler lDisp.LocationChanged, AddressOf Disp_LocationChanged
                AddHandler lDisp.PrimaryChanged, AddressOf Disp_PrimaryChanged
                AddHandler lDisp.SizeChanged, AddressOf Disp_SizeChanged
                AddHandler lDisp.StateFlagsChanged, AddressOf Disp_StateFlagsChanged

            End If

            currentMonitor += 1
        End While

        ' Assigning through m_DisplaySet resets the selection to 0 and refreshes all controls.
        Me.m_DisplaySet = lDispList.ToArray

    End Sub

    ''' <summary>
    ''' Lays the displays out in one horizontal row, with the primary's left edge at X 0 and each Y
    ''' kept. For example, widths 1280, 1920 and 1600 with the primary at index 1 give X values
    ''' -1280, 0 and 1920. Detached displays take up their width in the row too.
    ''' </summary>
    Private Sub PositionDisplays()
        Dim lPositionX As Integer = 0

        Dim PrimaryID As Integer = Me.PrimaryDisplayID
        ' Displays before the primary are placed right to left, each ending where the next one
        ' begins.
        For i As Integer = PrimaryID - 1 To 0 Step -1

            lPositionX -= Me.m_Displays(i).Size.Width
            Me.m_Displays(i).Location = New Drawing.Point(lPositionX, Me.m_Displays(i).Location.Y)
        Next

        lPositionX = 0
        ' The primary and the displays after it are placed left to right from 0.
        For i As Integer = PrimaryID To Me.m_Displays.Length - 1

            Me.m_Displays(i).Location = New Drawing.Point(lPositionX, Me.m_Displays(i).Location.Y)
            lPositionX += Me.m_Displays(i).Size.Width
        Next
    End Sub

    Private Sub Disp_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Row positions and mode lists depend on size, so both are recomputed before the controls.
        Call Me.PositionDisplays()
        Call Me.UpdateModes()

        If Not Me.ctrl_bpp Is Nothing Then
            Me.ctrl_bpp.SuspendLayout()

            ' The depth list depends on the new size, so the combo is refilled from m_BPPS.
            Me.ctrl_bpp.Items.Clear()
            For Each BPP As Integer In Me.m_BPPS
                Me.ctrl_bpp.Items.Add(String.Format("{0} bit", BPP))
            Next

            Me.ctrl_bpp.SelectedIndex = Me.m_BPPS.IndexOf(Me.m_Displays(Me.SelectedIndex).BitsPerPixel)

            ' If the old depth isn't offered at the new size, the first offered depth is chosen,
            ' and the combo handler writes it to the selected display.
            If ctrl_bpp.SelectedIndex = -1 AndAlso ctrl_bpp.Items.Count > 0 Then
                Me.ctrl_bpp.SelectedIndex = 0
            End If

            Me.ctrl_bpp.ResumeLayout()
        End If

        Call Me.SetPanelDisplayPositions()
        RaiseEvent Display_SizeChanged(sender, e)
    End Sub

    Private Sub Disp_BitPerPixelChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not Me.ctrl_bpp Is Nothing Then
            ' Controls are refreshed from the selected display, whichever display raised the
            ' event.
            Me.ctrl_bpp.SelectedIndex = Me.m_BPPS.IndexOf(Me.m_Displays(Me.SelectedIndex).BitsPerPixel)
        End If


        ' Frequencies depend on depth, so the mode lists are rebuilt before the frequency combo is
        ' refilled.
        Me.UpdateModes()


        If Not Me.ctrl_Frequency Is Nothing Then
            Me.ctrl_Frequency.SuspendLayout()

            Me.ctrl_Frequency.Items.Clear()
            For Each Hz As Integer In Me.m_Frequencies
                Me.ctrl_Frequency.Items.Add(String.Format("{0} Htz", Hz))
            Next

            Me.ctrl_Frequency.SelectedIndex = Me.m_Frequencies.IndexOf(Me.m_Displays(Me.SelectedIndex).Frequency)

            ' Falls back to the first offered frequency when the old one isn't available at this
            ' depth.
            If Me.ctrl_Frequency.SelectedIndex = -1 AndAlso Me.ctrl_Frequency.Items.Count > 0 Then
                Me.ctrl_Frequency.SelectedIndex = 0
            End If

            Me.ctrl_Frequency.ResumeLayout()
        End If

        RaiseEvent Display_BitPerPixelChanged(sender, e)
    End Sub

    Private Sub Disp_FrequencyChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not Me.ctrl_Frequency Is Nothing Then
            Me.ctrl_Frequency.SelectedIndex = Me.m_Frequencies.IndexOf(Me.m_Displays(Me.SelectedIndex).Frequency)
        End If

        RaiseEvent Display_FrequencyChanged(sender, e)
    End Sub

    Private Sub Disp_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The panel map follows the new location.
        Call Me.SetPanelDisplayPositions()
        RaiseEvent Display_LocationChanged(sender, e)
    End Sub

    Private Sub Disp_AttachedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' A change of attachment redoes the layout and the check box state, since the primary box
        ' is disabled for detached displays.
        Call Me.PositionDisplays()
        Call Me.SetCheckBoxes()

        RaiseEvent Display_AttachedChanged(sender, e)
    End Sub

    Private Sub Disp_PrimaryChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' sender is the display that became primary; only it keeps the flag, and every other
        ' display loses it.
        Dim lIndex As Integer = Array.IndexOf(Me.m_Displays, DirectCast(sender, Display))

        For i As Integer = 0 To Me.m_Displays.Length - 1
            If Not i = lIndex Then
                ' Writes the m_Primary field directly, not a property, for each other display.
                Me.m_Displays(i).m_Primary = False
            End If
        Next

        ' The row layout is anchored on the primary, so it is redone after the primary changes.
        Call Me.PositionDisplays()
        Call Me.SetCheckBoxes()

        RaiseEvent Display_PrimaryChanged(sender, e)
    End Sub

    Private Sub Disp_StateFlagsChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        RaiseEvent Display_StateFlagsChanged(sender, e)
    End Sub
#End Region

#Region "Control Update Subs"
    Public Sub ctrl_Panel_Clicked(ByVal sender As Object, ByVal e As System.EventArgs)
        ' ScreenNumber is the index given to the ctrlDisp when the panel was built.
        Me.SelectedIndex = DirectCast(sender, ctrlDisp).ScreenNumber
    End Sub

    Public Sub ctrl_DisplaySelect_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The combo index equals the display index because the items were added in m_Displays
        ' order.
        Me.SelectedIndex = DirectCast(sender, Windows.Forms.ComboBox).SelectedIndex
    End Sub

    Public Sub ctrl_Size_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The trackbar value indexes Sizes; for example, value 0 writes the first size offered for
        ' the selected display.
        Me.m_Displays(Me.SelectedIndex).Size = Me.Sizes(Me.ctrl_Size.Value)

        If Not Me.ctrl_SizeString Is Nothing Then
            Dim lSize As Drawing.Size = Me.Sizes(Me.ctrl_Size.Value)
            Me.ctrl_SizeString.Text = String.Format("{0} by {1} pixles", lSize.Width, lSize.Height)
        End If
    End Sub

    Public Sub ctrl_bpp_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The combo order matches m_BPPS, so the index maps straight to a depth.
        Me.m_Displays(Me.SelectedIndex).BitsPerPixel = Me.m_BPPS(ctrl_bpp.SelectedIndex)
    End Sub

    Public Sub ctrl_Frequency_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The combo order matches m_Frequencies, so the index maps straight to a frequency.
        Me.m_Displays(Me.SelectedIndex).Frequency = Me.m_Frequencies(ctrl_Frequency.SelectedIndex)
    End Sub

    Public Sub ctrl_Primary_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Only checking the box acts; unchecking does nothing here.
        If ctrl_Primary.Checked = True Then Me.Displays(Me.SelectedIndex).SetPrimary()
    End Sub

    Public Sub ctrl_Attach_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Stores the box state in the selected display and redraws the panel map.
        Me.m_Displays(Me.SelectedIndex).Attached = Me.ctrl_Attached.Checked
        Call Me.SetPanelDisplayPositions()
    End Sub

    Public Sub ctrl_panel_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The panel map rescales with the panel.
        Me.SetPanelDisplayPositions()
    End Sub
#End Region

#Region "Selected Display Options"

    ''' <summary>
    ''' Distinct sizes across all modes of the selected display, in the order the modes list them.
    ''' </summary>
    Private m_Sizes As New List(Of Drawing.Size)

    Public ReadOnly Property Sizes As Drawing.Size()
        Get
            ' Each call returns a new array copied from the list.
            Return Me.m_Sizes.ToArray
        End Get
    End Property

    Private m_BPPS As New List(Of Integer)
    Public ReadOnly Property BPPS As Integer()
        Get
            Return Me.m_BPPS.ToArray
        End Get
    End Property


    Private m_Frequencies As New List(Of Integer)
    Public ReadOnly Property Frequencies As Integer()
        Get
            Return Me.m_Frequencies.ToArray
        End Get
    End Property

    ''' <summary>This will changed when the available options change.</summary>
    Public Event DisplayCapacitiesChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    ''' <summary>
    ''' Rebuilds the three option lists from the selected display's modes. With modes (1920x1080,
    ''' 32, 60), (1920x1080, 32, 75), (1920x1080, 16, 60) and (1280x720, 32, 60), and a current mode
    ''' of 1920x1080 at 32 bit, the result is Sizes [1920x1080, 1280x720], BPPS [32, 16] and
    ''' Frequencies [60, 75].
    ''' </summary>
    Private Sub UpdateModes()

        Dim lDisp As Display = Me.m_Displays(Me.SelectedIndex)

        'Set all Array to zero
        Me.m_Sizes.Clear()
        For Each Mode1 As Mode In lDisp.Modes
            ' Contains compares Size values, so each width and height pair appears only once.
            If Not Me.m_Sizes.Contains(Mode1.Size) Then Me.m_Sizes.Add(Mode1.Size)
        Next


        Me.m_BPPS.Clear()
        For Each Mode1 As Mode In lDisp.Modes
            ' Depths are limited to modes at the display's current size.
            If Mode1.Size.Equals(lDisp.Size) Then
                If Not Me.m_BPPS.Contains(Mode1.BitsPerPixel) Then Me.m_BPPS.Add(Mode1.BitsPerPixel)
            End If
        Next


        Me.m_Frequencies.Clear()
        For Each Mode1 As Mode In lDisp.Modes
            ' Frequencies must match both the current size and the current depth.
            If Mode1.Size.Equals(lDisp.Size) Then
                If Mode1.BitsPerPixel.Equals(lDisp.BitsPerPixel) Then
                    If Not Me.m_Frequencies.Contains(Mode1.Frequency) Then Me.m_Frequencies.Add(Mode1.Frequency)
                End If
            End If
        Next

        ' Raised after every rebuild, even if the lists come out the same.
        RaiseEvent DisplayCapacitiesChanged(Me, New EventArgs)

    End Sub

    ''' <summary>
    ''' Maps screen coordinates to panel coordinates: each display is shifted by a common offset and
    ''' divided by m_DisplayDivider.
    ''' </summary>
    Public Sub SetPanelDisplayPositions()

        If Not Me.ctrl_Panel Is Nothing Then
            ' The bounds start at 0,0 and take the panel's size.
            Dim lMaxBounds As New Drawing.Rectangle(New Drawing.Point(0, 0), Me.ctrl_Panel.Size)

            Dim lSmin As New Drawing.Size(0 - Me.m_Displays(0).Location.X, 0)
            ' Puts the first display's right edge at the panel's horizontal center: panel width
            ' 300 times divider 16, halved, is 2400, and minus a width of 1920 that leaves 480
            ' when display 0 is at X 0.
            lSmin.Width += (((lMaxBounds.Width * Me.m_DisplayDivider) / 2) - Me.m_Displays(0).Size.Width)


            Dim maxHeight As Integer = 0
            For Each Disp As Display In Me.m_Displays
                If Disp.Size.Height > maxHeight Then maxHeight = Disp.Size.Height
            Next
            ' Centers the tallest display vertically for displays at Y 0: panel height 200 gives
            ' 1600, minus half of a 1080 height gives 1060.
            lSmin.Height += (((lMaxBounds.Height * Me.m_DisplayDivider) / 2) - (maxHeight / 2))

            For i As Integer = 0 To Me.m_Displays.Length - 1
                Dim Ctrl As ctrlDisp = Me.ctrl_Displays(i)

                ' An exception while placing one control is discarded, and the loop moves on to
                ' the next control.
                Try
                    Ctrl.Attached = Me.m_Displays(i).Attached
                    ' With the offsets above, X is (0 + 480) / 16 = 30, and Y is (0 + 1060) / 16 =
                    ' 66.25, which is converted to 66.
                    Ctrl.Location = New Drawing.Point(CType((Me.m_Displays(i).Location.X + lSmin.Width) / Me.m_DisplayDivider, Integer), CType((Me.m_Displays(i).Location.Y + lSmin.Height) / Me.m_DisplayDivider, Integer))
                    Ctrl.Size = New Drawing.Size(Me.m_Displays(i).Size.Width / Me.m_DisplayDivider, Me.m_Displays(i).Size.Height / Me.m_DisplayDivider)
                Catch ex As Exception

                End Try

            Next
        End If

    End Sub

#End Region

#Region "Display Change Subs"

    ''' <summary>
    ''' Applies the component's own array.
    ''' </summary>
    Public Function UpdateSettings() As WinAPI.DisplaySetting_Results
        Return Me.UpdateSettings(Me.m_Displays)
    End Function

    Public Function UpdateSettings(ByVal Displays() As Display) As WinAPI.DisplaySetting_Results

        ' PrimaryDisplayID is a position in m_Displays, which leaves out skipped devices.
        ' PrimaryDisplayRegistryID counts every device the system enumerates, skipped ones
        ' included, so the old primary's name is read from the system at that position.
        Dim lOldPrimary As New WinAPI.DISPLAY_DEVICE
        lOldPrimary.cb = Runtime.InteropServices.Marshal.SizeOf(lOldPrimary)
        ' Reads the name of the system's current primary device by its enumeration index.
        WinAPI.EnumDisplayDevices(Nothing, Me.PrimaryDisplayRegistryID, lOldPrimary, Nothing)
        ' A primary change is applied first, so the loop below stages the other settings against
        ' the new primary.
        If Not lOldPrimary.DeviceName = Me.m_Displays(Me.PrimaryDisplayID).DeviceName Then
            Me.SetPrimaryDisplay(lOldPrimary.DeviceName, Me.m_Displays(Me.PrimaryDisplayID).DeviceName)
        End If


        Dim lResult As WinAPI.DisplaySetting_Results = WinAPI.DisplaySetting_Results.DISP_CHANGE_SUCCESSFUL
        For Each Disp As Display In Displays
            ' A detached display is staged with zero width and height at position 0, with only
            ' those fields flagged.
            If Not Disp.Attached Then
                Dim DispMode As New WinAPI.DEVMODE
                DispMode.dmDeviceName = New String(New Char(31) {})
                DispMode.dmFormName = New String(New Char(31) {})
                DispMode.dmSize = CType(Runtime.InteropServices.Marshal.SizeOf(DispMode), Short)

                DispMode.dmFields = WinAPI.DEVMODE_Flags.DM_POSITION Or WinAPI.DEVMODE_Flags.DM_PELSWIDTH Or WinAPI.DEVMODE_Flags.DM_PELSHEIGHT

                DispMode.dmPelsWidth = 0
                DispMode.dmPelsHeight = 0
                DispMode.dmPosition.x = 0
                DispMode.dmPosition.y = 0

                ' CDS_NORESET stores the change in the registry without applying it yet, so all
                ' displays can be staged first.
                Dim result As WinAPI.DisplaySetting_Results = WinAPI.ChangeDisplaySettingsEx(Disp.DeviceName, DispMode, 0, WinAPI.DeviceFlags.CDS_UPDATEREGISTRY Or WinAPI.DeviceFlags.CDS_NORESET, 0)
                If Not result = WinAPI.DisplaySetting_Results.DISP_CHANGE_SUCCESSFUL Then lResult = result
                RaiseEvent DebugMSG(" -UpdateSettings \ NotAttached \ Device= " & Disp.DeviceName & " " & result.ToString)
            Else
                Dim DispMode As New WinAPI.DEVMODE
                DispMode.dmDeviceName = New String(New Char(31) {})
                DispMode.dmFormName = New String(New Char(31) {})
                DispMode.dmSize = CType(Runtime.InteropServices.Marshal.SizeOf(DispMode), Short)

                ' Attached displays send their size, position, depth and frequency from their
                ' Display.
                DispMode.dmFields = WinAPI.DEVMODE_Flags.DM_POSITION Or WinAPI.DEVMODE_Flags.DM_PELSWIDTH Or WinAPI.DEVMODE_Flags.DM_PELSHEIGHT Or WinAPI.DEVMODE_Flags.DM_BITSPERPEL Or WinAPI.DEVMODE_Flags.DM_DISPLAYFLAGS Or WinAPI.DEVMODE_Flags.DM_DISPLAYFREQUENCY

                DispMode.dmPelsWidth = CType(Disp.Size.Width, UInt32)
                DispMode.dmPelsHeight = CType(Disp.Size.Height, UInt32)
                DispMode.dmPosition.x = Disp.Location.X
                DispMode.dmPosition.y = Disp.Location.Y
                DispMode.dmBitsPerPel = CType(Disp.BitsPerPixel, UInt32)
                DispMode.dmDisplayFrequency = CType(Disp.Frequency, UInt32)

                ' Only the display flagged primary is staged with CDS_SET_PRIMARY.
                Dim result As WinAPI.DisplaySetting_Results = WinAPI.ChangeDisplaySettingsEx(Disp.DeviceName, DispMode, 0, WinAPI.DeviceFlags.CDS_NORESET Or WinAPI.DeviceFlags.CDS_UPDATEREGISTRY Or If(Disp.Primary, WinAPI.DeviceFlags.CDS_SET_PRIMARY, 0), 0)
                If Not result = WinAPI.DisplaySetting_Results.DISP_CHANGE_SUCCESSFUL Then lResult = result
                RaiseEvent DebugMSG(" -UpdateSettings \ Attached \ Device= " & Disp.DeviceName & " " & result.ToString)
            End If
        Next

        ' Waits 10 seconds, with Application.DoEvents letting the UI process messages every 250
        ' ms.
        Dim timeStart As DateTime = Now
        While Now <= timeStart.AddSeconds(10)
            Windows.Forms.Application.DoEvents()
            Threading.Thread.Sleep(250)
        End While


        ' Goes from the last display to the first. These calls omit CDS_NORESET and pass a DEVMODE
        ' with no fields flagged.
        For i As Integer = Displays.Length - 1 To 0 Step -1
            Dim DispMode As New WinAPI.DEVMODE
            DispMode.dmDeviceName = New String(New Char(31) {})
            DispMode.dmFormName = New String(New Char(31) {})
            DispMode.dmSize = CType(Runtime.InteropServices.Marshal.SizeOf(DispMode), Short)

            Dim result As WinAPI.DisplaySetting_Results = WinAPI.ChangeDisplaySettingsEx(Displays(i).DeviceName, DispMode, 0, WinAPI.DeviceFlags.CDS_UPDATEREGISTRY, 0)
            If Not result = WinAPI.DisplaySetting_Results.DISP_CHANGE_SUCCESSFUL Then lResult = result

            Dim outmsg As String = result.ToString & vbNewLine
            ' Also sends the result text to the debugger output.
            WinAPI.OutputDebugString(outmsg)
            RaiseEvent DebugMSG(" -UpdateSettings \ Other \ Device= " & Displays(i).DeviceName & " " & result.ToString)
        Next

        ' Enumerates again so the arrays reflect what Windows applied. The selection goes back to
        ' 0. The last call that failed gives the result.
        Me.InitializeDisplays()
        Return lResult
    End Function

    ''' <summary>
    ''' Moves the primary role from one device name to another in two steps, staged and then
    ''' applied.
    ''' </summary>
    Public Sub SetPrimaryDisplay(ByVal OldPrimary As String, ByVal NewPrimary As String)

        Dim Result As WinAPI.DisplaySetting_Results = WinAPI.DisplaySetting_Results.DISP_CHANGE_SUCCESSFUL

        'Get the Devmode of the new primary display
        Dim DevmodeNew As WinAPI.DEVMODE = Me.NewDevMode
        ' Reads the new primary's mode to learn its width.
        WinAPI.EnumDisplaySettings(NewPrimary, -2, DevmodeNew)

        'Move the old primary to the right of the new primary
        Dim DevmodeOld As WinAPI.DEVMODE = Me.NewDevMode
        DevmodeOld.dmFields = WinAPI.DEVMODE_Flags.DM_POSITION
        ' For example, a new primary 1920 pixels wide puts the old primary at (1920, 0), so the
        ' two don't overlap once the new one sits at 0,0.
        DevmodeOld.dmPosition.x = CType(DevmodeNew.dmPelsWidth, Integer)
        DevmodeOld.dmPosition.y = 0

        Result = WinAPI.ChangeDisplaySettingsEx(OldPrimary, DevmodeOld, 0, WinAPI.DeviceFlags.CDS_NORESET Or WinAPI.DeviceFlags.CDS_UPDATEREGISTRY, 0)

        Console.WriteLine(Result.ToString)
        RaiseEvent DebugMSG(" -SetPrimaryDisplayDM1(" & DevmodeNew.dmPelsWidth.ToString & " ,0) " & Result.ToString)

        Dim DevModeSet As WinAPI.DEVMODE = Me.NewDevMode
        WinAPI.EnumDisplaySettings(NewPrimary, -2, DevModeSet)

        'Set the New Primary and Position to 0,0
        Dim DevmodeNewPrimary As WinAPI.DEVMODE = Me.NewDevMode
        DevmodeNewPrimary.dmFields = WinAPI.DEVMODE_Flags.DM_POSITION
        DevmodeNewPrimary.dmPosition.x = 0
        DevmodeNewPrimary.dmPosition.y = 0

        ' Staged with CDS_SET_PRIMARY, so the new device takes the primary role at position 0,0.
        Result = WinAPI.ChangeDisplaySettingsEx(NewPrimary, DevmodeNewPrimary, 0, WinAPI.DeviceFlags.CDS_NORESET Or WinAPI.DeviceFlags.CDS_UPDATEREGISTRY Or WinAPI.DeviceFlags.CDS_SET_PRIMARY, 0)

        Console.WriteLine(Result.ToString)
        RaiseEvent DebugMSG(" -SetPrimaryDisplayDm2(0,0) " & Result.ToString)


        Dim DevmodeCheck As WinAPI.DEVMODE = Me.NewDevMode
        ' This call and the next omit CDS_NORESET and pass no fields, first for the old primary
        ' and then for the new one.
        Result = WinAPI.ChangeDisplaySettingsEx(OldPrimary, DevmodeCheck, 0, WinAPI.DeviceFlags.CDS_UPDATEREGISTRY, 0)

        Console.WriteLine(Result.ToString)
        RaiseEvent DebugMSG(" -SetPrimaryDisplayDm5 " & Result.ToString)

        Dim DevmodeCheck2 As WinAPI.DEVMODE = Me.NewDevMode
        Result = WinAPI.ChangeDisplaySettingsEx(NewPrimary, DevmodeCheck2, 0, WinAPI.DeviceFlags.CDS_UPDATEREGISTRY Or WinAPI.DeviceFlags.CDS_SET_PRIMARY, 0)

        Console.WriteLine(Result.ToString)
        RaiseEvent DebugMSG(" -SetPrimaryDisplayDm6 " & Result.ToString)

        Console.WriteLine(Result.ToString)
    End Sub

    ''' <summary>
    ''' Builds a blank DEVMODE with both name fields filled with 32 null characters and dmSize set
    ''' to the marshalled size, the same setup UpdateSettings builds inline.
    ''' </summary>
    Public Function NewDevMode() As WinAPI.DEVMODE
        Dim lDevmode As New WinAPI.DEVMODE

        lDevmode.dmDeviceName = New String(New Char(31) {})
        lDevmode.dmFormName = New String(New Char(31) {})

        lDevmode.dmSize = CType(Runtime.InteropServices.Marshal.SizeOf(lDevmode), Short)
        Return lDevmode
    End Function

#End Region


End Class
