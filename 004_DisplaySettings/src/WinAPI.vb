''' <summary>The Win32 display API (user32.dll) as the Display_Settings classes call it.</summary>
Public Class WinAPI

    ''' <summary>
    ''' The ANSI layout with fixed 32- and 128-character buffers matches DISPLAY_DEVICEA. The caller
    ''' sets cb to the structure's marshalled size before calling EnumDisplayDevices.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)>
    Public Structure DISPLAY_DEVICE
        Public cb As Integer
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=32)> Public DeviceName As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=128)> Public DeviceString As String
        ''' <summary>
        ''' StateFlags is read with the Display_Device_Stateflags bits; the Display constructor
        ''' tests it this way.
        ''' </summary>
        Public StateFlags As Display_Device_Stateflags
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=128)> Public DeviceID As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=128)> Public DeviceKey As String
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Public Structure POINTL
        Public x As Integer
        Public y As Integer
    End Structure

    ''' <summary>DEVMODE in its Win32 (ANSI) layout, with the display fields of its unions.</summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)>
    Public Structure DEVMODE
        ''' <summary>
        ''' Field order and sizes must match the native structure exactly. Any change shifts every
        ''' later field and breaks both reading and applying settings.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=32)> Public dmDeviceName As String
        Public dmSpecVersion As Short
        Public dmDriverVersion As Short
        Public dmSize As Short
        Public dmDriverExtra As Short
        ''' <summary>
        ''' dmFields marks which members hold valid data. ChangeDisplaySettingsEx applies only the
        ''' members whose DEVMODE_Flags bit is set.
        ''' </summary>
        Public dmFields As DEVMODE_Flags
        ''' <summary>
        ''' dmPosition, dmDisplayOrientation and dmDisplayFixedOutput together take 16 bytes. That
        ''' is the space of the printer fields of the native union.
        ''' </summary>
        Public dmPosition As POINTL
        Public dmDisplayOrientation As Integer
        Public dmDisplayFixedOutput As Integer
        Public dmColor As Short
        Public dmDuplex As Short
        Public dmYResolution As Short
        Public dmTTOption As Short
        Public dmCollate As Short
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=32)> Public dmFormName As String
        Public dmLogPixels As Short
        Public dmBitsPerPel As UInt32
        Public dmPelsWidth As UInt32
        Public dmPelsHeight As UInt32
        ''' <summary>
        ''' dmDisplayFlags shares its place in the native union with dmNup.
        ''' </summary>
        Public dmDisplayFlags As UInt32
        Public dmDisplayFrequency As UInt32
        Public dmICMMethod As Integer
        Public dmICMIntent As Integer
        Public dmMediaType As Integer
        Public dmDitherType As Integer
        Public dmReserved1 As Integer
        Public dmReserved2 As Integer
        Public dmPanningWidth As Integer
        Public dmPanningHeight As Integer
    End Structure

    <Flags>
    Public Enum Display_Device_Stateflags As Integer
        ''' <summary>
        ''' These values are the Win32 header values and must stay as they are.
        ''' </summary>
        DISPLAY_DEVICE_ATTACHED_TO_DESKTOP = &H1
        DISPLAY_DEVICE_PRIMARY_DEVICE = &H4
        DISPLAY_DEVICE_MIRRORING_DRIVER = &H8
    End Enum

    <Flags>
    Public Enum DEVMODE_Flags As Integer
        DM_POSITION = &H20
        DM_BITSPERPEL = &H40000
        DM_PELSWIDTH = &H80000
        DM_PELSHEIGHT = &H100000
        DM_DISPLAYFLAGS = &H200000
        DM_DISPLAYFREQUENCY = &H400000
    End Enum

    <Flags>
    Public Enum DeviceFlags As Integer
        CDS_UPDATEREGISTRY = &H1
        ''' <summary>
        ''' CDS_NORESET together with CDS_UPDATEREGISTRY records a change without applying it. A
        ''' later ChangeDisplaySettingsEx call then applies all recorded changes at once.
        ''' </summary>
        CDS_SET_PRIMARY = &H10
        CDS_NORESET = &H10000000
    End Enum

    Public Enum DisplaySetting_Results As Integer
        ''' <summary>
        ''' DISP_CHANGE_RESTART means the change takes effect only after a restart. The negative
        ''' values are failures.
        ''' </summary>
        DISP_CHANGE_SUCCESSFUL = 0
        DISP_CHANGE_RESTART = 1
        DISP_CHANGE_FAILED = -1
        DISP_CHANGE_BADMODE = -2
        DISP_CHANGE_NOTUPDATED = -3
        DISP_CHANGE_BADFLAGS = -4
        DISP_CHANGE_BADPARAM = -5
        DISP_CHANGE_BADDUALVIEW = -6
    End Enum

    ''' <summary>
    ''' With lpDevice Nothing, iDevNum counts adapters. With an adapter's DeviceName, it counts that
    ''' adapter's monitors. The function returns False once the index passes the last one.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="EnumDisplayDevicesA", CharSet:=CharSet.Ansi)>
    Public Shared Function EnumDisplayDevices(ByVal lpDevice As String, ByVal iDevNum As Integer, ByRef lpDisplayDevice As DISPLAY_DEVICE, ByVal dwFlags As Integer) As Boolean
    End Function

    ''' <summary>
    ''' iModeNum -1 gives the current settings. Values of 0 and up walk the mode list.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="EnumDisplaySettingsA", CharSet:=CharSet.Ansi)>
    Public Shared Function EnumDisplaySettings(ByVal lpszDeviceName As String, ByVal iModeNum As Integer, ByRef lpDevMode As DEVMODE) As Boolean
    End Function

    ''' <summary>
    ''' The call returns a DisplaySetting_Results code rather than throwing, so callers must check
    ''' the code themselves.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="ChangeDisplaySettingsExA", CharSet:=CharSet.Ansi)>
    Public Shared Function ChangeDisplaySettingsEx(ByVal lpszDeviceName As String, ByRef lpDevMode As DEVMODE, ByVal hwnd As IntPtr, ByVal dwflags As DeviceFlags, ByVal lParam As IntPtr) As DisplaySetting_Results
    End Function

    <DllImport("kernel32.dll", EntryPoint:="OutputDebugStringA", CharSet:=CharSet.Ansi)>
    Public Shared Sub OutputDebugString(ByVal lpOutputString As String)
    End Sub
End Class
