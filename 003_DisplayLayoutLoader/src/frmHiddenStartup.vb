''' <summary>
''' When the form is first shown, it reapplies the saved layout at sSettingPath through
''' globDisplayControl, but only if no debugger is attached. It then has modGetCurrentDisplays
''' refresh globConnectedDisplays and creates one frmSetPrimary per display, placed at that
''' display's location and given both the primary device name and its own device name. Every step is
''' logged to lstMsg. After that the form hides and tmrAutoHide starts a countdown that ends the
''' whole application. Other code can pause or resume the countdown through ControlAutoClose and add
''' log lines through Add2List.
''' </summary>
Public Class frmHiddenStartup

    ''' <summary>
    ''' This counts timer ticks, not seconds. With 30, the tick handler decrements on the first 30
    ''' ticks and closes on the 31st, so the delay depends on tmrAutoHide's interval.
    ''' </summary>
    Dim iAutoCloseDelay As Integer = 30


    Private Sub frmHiddenStartup_Shown(sender As Object, e As EventArgs) Handles Me.Shown

        lstMsg.Items.Add("")
        lstMsg.Items.Add("Starting")

        ' With a debugger attached, the saved layout is not applied, so a debugging session leaves
        ' the machine's display configuration as it is.
        If Not Diagnostics.Debugger.IsAttached Then
            lstMsg.Items.Add("Attempt to load previous layout..")
            Dim bLayoutLoadResults As Boolean = LoadMonitorLayout()
            lstMsg.Items.Add("Load Layout returned " & bLayoutLoadResults.ToString)

        End If

        ' globConnectedDisplays is only read after modGetCurrentDisplays returns True. On False,
        ' the form stays visible with its log, but the auto-close timer still starts.
        If modGetCurrentDisplays() = True Then
            lstMsg.Items.Add("modGetCurrentDisplays=TRUE")

            Dim iScreenCount As Integer = globConnectedDisplays.Length

            lstMsg.Items.Add("globConnectedDisplays.Length=" & globConnectedDisplays.Length.ToString)

            If iScreenCount > 0 Then

                lstMsg.Items.Add("DIM " & (iScreenCount - 1).ToString)
                Dim childforms(iScreenCount - 1) As frmSetPrimary
                Dim sPrimaryScreen As String = ""
                ' This takes the first display flagged Primary. If none is flagged, sPrimaryScreen
                ' stays empty and every child form receives the empty string.
                For m = 0 To iScreenCount - 1
                    If globConnectedDisplays(m).Primary Then
                        sPrimaryScreen = globConnectedDisplays(m).DeviceName.Trim
                        lstMsg.Items.Add("Primary Screen Name = [" & sPrimaryScreen & "]")
                        Exit For
                    End If
                Next

                For x = 0 To iScreenCount - 1
                    lstMsg.Items.Add("Working with screen index = " & x)
                    If childforms(x) Is Nothing Then
                        lstMsg.Items.Add("childforms(" & x & ") NEW form")
                        childforms(x) = New frmSetPrimary
                        ' A form is created for every display, but only attached ones are shown.
                        ' Detached displays still get a hidden form with its location and device
                        ' names set.
                        If globConnectedDisplays(x).Attached Then

                            lstMsg.Items.Add("childforms(" & x & ") Attached. Show()")
                            childforms(x).Show()
                        Else
                            lstMsg.Items.Add("childforms(" & x & ") NOT ATTACHED.")
                        End If

                        lstMsg.Items.Add("childforms(" & x & ") Set Loc " & globConnectedDisplays(x).Location.ToString)
                        childforms(x).Location = globConnectedDisplays(x).Location

                        lstMsg.Items.Add("Save Primary Screen Name as " & sPrimaryScreen)
                        childforms(x).CurrentPrimaryDisplay = sPrimaryScreen
                        lstMsg.Items.Add("Tell child the device it was shown on " & globConnectedDisplays(x).DeviceName)
                        childforms(x).CurrentDisplayFormIsOn = globConnectedDisplays(x).DeviceName

                        lstMsg.Items.Add("childforms(" & x & ") Set Size " & globConnectedDisplays(x).Size.ToString)

                        ' Under a debugger, children keep their designer size instead of covering
                        ' the whole display.
                        If Not Diagnostics.Debugger.IsAttached Then childforms(x).Size = globConnectedDisplays(x).Size

                    Else
                        lstMsg.Items.Add("childforms(" & x & ") was NOT NOTHING. No code here")
                    End If
                Next x

            End If

            Me.Hide()
        Else
            lstMsg.Items.Add("modGetCurrentDisplays=FALSE")
        End If

        lstMsg.Items.Add(" ")
        tmrAutoHide.Enabled = True

    End Sub

    Private Function CheckRegistryValues() As Boolean

        Return False
    End Function

    Private Function LoadMonitorLayout() As Boolean

        ' A missing or zero-length file returns False instead of letting deserialization throw, so
        ' the caller just logs False.
        If Not System.IO.File.Exists(sSettingPath) Then Return False

        Dim fi As New IO.FileInfo(sSettingPath)
        If Not fi Is Nothing Then
            If fi.Length <= 0 Then
                fi = Nothing 'empty file, not processing
                Return False
            Else
                fi = Nothing
            End If

        Else
            'not initialized? :-/
            Return False
        End If

        ' The serializer is typed from globDisplayControl's current Displays array, so the file
        ' must hold a serialized Display array.
        Dim xs As New System.Xml.Serialization.XmlSerializer(globDisplayControl.Displays.GetType())
        Dim sDisplay() As Display_Settings.Display

        ' Any read, deserialize or apply exception is reported as False with no detail.
        Try
            Using srMonitor As New System.IO.StreamReader(sSettingPath)
                sDisplay = CType(xs.Deserialize(srMonitor), Display_Settings.Display())
            End Using
            GC.Collect()

            Dim sRet As Display_Settings.WinAPI.DisplaySetting_Results
            sRet = globDisplayControl.UpdateSettings(sDisplay)

            ' Only DISP_CHANGE_SUCCESSFUL counts as success; every other result from
            ' UpdateSettings returns False.
            If sRet = Display_Settings.WinAPI.DisplaySetting_Results.DISP_CHANGE_SUCCESSFUL Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception

            Return False
        End Try

    End Function

    Public Sub Add2List(sMSG As String)
        lstMsg.Items.Add(sMSG)
    End Sub

    Private Sub frmHiddenStartup_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        lstMsg.Width = Me.Width
    End Sub

    Public Sub ControlAutoClose(bState As Boolean)
        tmrAutoHide.Enabled = bState
    End Sub

    ''' <summary>
    ''' Each tick decrements the counter until it reaches zero. The next tick stops the timer,
    ''' closes and disposes the form, and End terminates the process, closing every child form too.
    ''' </summary>
    Private Sub tmrAutoHide_Tick(sender As Object, e As EventArgs) Handles tmrAutoHide.Tick
        If iAutoCloseDelay > 0 Then
            iAutoCloseDelay -= 1
        Else
            tmrAutoHide.Enabled = False
            Me.Close()

            Me.Dispose()
            End
        End If
    End Sub
End Class
