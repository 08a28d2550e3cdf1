''' <summary>
''' One display adapter with its monitor: its state, current settings and modes. The parameterless
''' constructor serves XmlSerializer, which writes and reads Display() arrays as MonitorLayout.xml.
''' </summary>
Public Class Display
    ' Written and read directly by callers; a field write raises no event.
    Public m_Attached As Boolean
    ''' <summary>
    ''' XmlSerializer writes public fields as well as public read/write properties. These m_ fields
    ''' are therefore saved next to their matching properties, and callers such as the tests can set
    ''' them without raising any event.
    ''' </summary>
    Public m_Primary As Boolean
    Public m_Location As System.Drawing.Point
    Public m_Size As System.Drawing.Size
    Public m_Frequency As Integer

    ''' <summary>
    ''' This field is private, so colour depth reaches the XML only through the BitsPerPixel
    ''' property.
    ''' </summary>
    Private m_BitsPerPixel As Integer
    ''' <summary>
    ''' Modes is read-only and XmlIgnore, so modes are never saved. A Display read back from XML
    ''' keeps this list empty.
    ''' </summary>
    Private m_Modes As New List(Of Mode)

    Public Event AttachedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event BitPerPixelChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event FrequencyChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event PrimaryChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    ''' <summary>
    ''' StateFlagsChanged follows AttachedChanged or PrimaryChanged, so a listener can watch either
    ''' flag through one event.
    ''' </summary>
    Public Event StateFlagsChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    Public Sub New()
    End Sub

    Public Sub New(ByVal Adapter As WinAPI.DISPLAY_DEVICE, ByVal Monitor As WinAPI.DISPLAY_DEVICE)
        Me.DeviceName = Adapter.DeviceName
        Me.AdapterName = Adapter.DeviceString
        Me.MonitorName = Monitor.DeviceString
        ' StateFlags is tested bit by bit. For example, flags 5 (1 Or 4) give Attached and Primary
        ' both True, while flags 1 gives Attached only.
        Me.m_Attached = (Adapter.StateFlags And WinAPI.Display_Device_Stateflags.DISPLAY_DEVICE_ATTACHED_TO_DESKTOP) <> 0
        Me.m_Primary = (Adapter.StateFlags And WinAPI.Display_Device_Stateflags.DISPLAY_DEVICE_PRIMARY_DEVICE) <> 0

        Dim lDevMode As New WinAPI.DEVMODE
        ' EnumDisplaySettings reads dmSize to learn the size of the DEVMODE passed in, so it must
        ' be set before the first call.
        lDevMode.dmSize = CType(Runtime.InteropServices.Marshal.SizeOf(lDevMode), Short)
        ' Mode number -1 asks for the current settings. If the call fails, location, size, depth
        ' and frequency stay at zero.
        If WinAPI.EnumDisplaySettings(Me.DeviceName, -1, lDevMode) Then
            Me.m_Location = New System.Drawing.Point(lDevMode.dmPosition.x, lDevMode.dmPosition.y)
            Me.m_Size = New System.Drawing.Size(CInt(lDevMode.dmPelsWidth), CInt(lDevMode.dmPelsHeight))
            Me.m_BitsPerPixel = CInt(lDevMode.dmBitsPerPel)
            Me.m_Frequency = CInt(lDevMode.dmDisplayFrequency)
        End If

        ' Modes are asked for by index from 0 until the API returns False. The same lDevMode is
        ' reused each time, and each Mode copies its values out.
        Dim i As Integer = 0
        While WinAPI.EnumDisplaySettings(Me.DeviceName, i, lDevMode)
            Me.m_Modes.Add(New Mode(New System.Drawing.Size(CInt(lDevMode.dmPelsWidth), CInt(lDevMode.dmPelsHeight)), CInt(lDevMode.dmBitsPerPel), CInt(lDevMode.dmDisplayFrequency)))
            i += 1
        End While
    End Sub

    Public Property DeviceName As String
    Public Property AdapterName As String
    Public Property MonitorName As String

    <Xml.Serialization.XmlIgnore>
    Public ReadOnly Property Modes As Mode()
        Get
            ' Each read returns a new array. Replacing its items does not change m_Modes, but the
            ' Mode objects themselves are shared.
            Return Me.m_Modes.ToArray
        End Get
    End Property

    Public Property Attached As Boolean
        Get
            Return Me.m_Attached
        End Get
        Set(ByVal value As Boolean)
            ' Each setter returns early on an unchanged value, so its events fire only on a real
            ' change.
            If value = Me.m_Attached Then Return
            Me.m_Attached = value
            RaiseEvent AttachedChanged(Me, EventArgs.Empty)
            RaiseEvent StateFlagsChanged(Me, EventArgs.Empty)
        End Set
    End Property

    Public Property Primary As Boolean
        Get
            Return Me.m_Primary
        End Get
        Set(ByVal value As Boolean)
            If value = Me.m_Primary Then Return
            Me.m_Primary = value
            RaiseEvent PrimaryChanged(Me, EventArgs.Empty)
            RaiseEvent StateFlagsChanged(Me, EventArgs.Empty)
        End Set
    End Property

    Public Property Location As System.Drawing.Point
        Get
            Return Me.m_Location
        End Get
        Set(ByVal value As System.Drawing.Point)
            ' Point and Size compare by value here (X and Y, or Width and Height).
            If value = Me.m_Location Then Return
            Me.m_Location = value
            RaiseEvent LocationChanged(Me, EventArgs.Empty)
        End Set
    End Property

    Public Property Size As System.Drawing.Size
        Get
            Return Me.m_Size
        End Get
        Set(ByVal value As System.Drawing.Size)
            If value = Me.m_Size Then Return
            Me.m_Size = value
            RaiseEvent SizeChanged(Me, EventArgs.Empty)
        End Set
    End Property

    Public Property BitsPerPixel As Integer
        Get
            Return Me.m_BitsPerPixel
        End Get
        Set(ByVal value As Integer)
            If value = Me.m_BitsPerPixel Then Return
            Me.m_BitsPerPixel = value
            RaiseEvent BitPerPixelChanged(Me, EventArgs.Empty)
        End Set
    End Property

    Public Property Frequency As Integer
        Get
            Return Me.m_Frequency
        End Get
        Set(ByVal value As Integer)
            If value = Me.m_Frequency Then Return
            Me.m_Frequency = value
            RaiseEvent FrequencyChanged(Me, EventArgs.Empty)
        End Set
    End Property

    ''' <summary>Makes this display the primary one; the component then clears the others and lays them out around it.</summary>
    Public Sub SetPrimary()
        ' If the display is already primary, the setter returns early and no event is raised.
        Me.Primary = True
    End Sub
End Class
