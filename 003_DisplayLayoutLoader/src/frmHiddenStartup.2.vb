' Restores a saved display layout and then opens one frmSetPrimary window for each display found,
' logging every step into lstMsg. On Shown, outside the debugger, LoadMonitorLayout reads the XML
' file at sSettingPath and applies it through globDisplayControl. The form then reads
' globConnectedDisplays, gives each child window its display's location, size, device name and the
' primary device name, and hides itself. Finally tmrAutoHide counts down iAutoCloseDelay ticks and
' ends the whole application.
Imports Display_Settings

Public Class frmHiddenStartup
    ''' <summary>
    ''' Ticks left before the application ends; tmrAutoHide_Tick takes one per tick, so a value of
    ''' 30 means the 31st tick closes it.
    ''' </summary>
    Private iAutoCloseDelay As Integer = 30

    Private Sub frmHiddenStartup_Shown(ByVal sender As Object, _
                ByVal e As System.EventArgs) Handles Me.Shown
        lstMsg.Items.Add("")
        lstMsg.Items.Add("Starting")

        ' With a debugger attached the saved layout is not applied, so the current monitor
        ' arrangement stays as it is.
        If Debugger.IsAttached = False Then
            lstMsg.Items.Add("Attempt to load previous layout..")
            Dim bl As Boolean
            bl = LoadMonitorLayout()
            lstMsg.Items.Add("Load Layout returned " & bl.ToString)
        End If


        'get info about each screen
        If modGetCurrentDisplays() Then
            lstMsg.Items.Add("modGetCurrentDisplays=TRUE")
            Dim iNumChildren As Integer
            iNumChildren = globConnectedDisplays.Length

            lstMsg.Items.Add("globConnectedDisplays.Length=" & globConnectedDisplays.Length.ToString)

            If iNumChildren > 0 Then
                lstMsg.Items.Add("DIM " & (iNumChildren - 1))

                Dim childforms(iNumChildren - 1) As frmSetPrimary
                Dim sPrimaryScreenName As String = ""

                ' Only the first display flagged Primary is used; if none is flagged,
                ' sPrimaryScreenName stays empty for every child.
                For iIndex As Integer = 0 To iNumChildren - 1
                    'we can treat locations as they were connected
                    If globConnectedDisplays(iIndex).Primary Then
                        sPrimaryScreenName = globConnectedDisplays(iIndex).DeviceName.Trim
                        lstMsg.Items.Add("Primary Screen Name = [" & sPrimaryScreenName & "]")
                        Exit For
                    End If
                Next

                For iIndex As Integer = 0 To iNumChildren - 1
                    lstMsg.Items.Add("Working with screen index = " & iIndex)
                    If childforms(iIndex) Is Nothing Then
                        lstMsg.Items.Add("childforms(" & iIndex & ") NEW form")
                        childforms(iIndex) = New frmSetPrimary

                        ' A display that is not attached still gets a configured form, but that
                        ' form is never shown.
                        If globConnectedDisplays(iIndex).Attached Then
                            lstMsg.Items.Add("childforms(" & iIndex & ") Attached. Show()")
                            childforms(iIndex).Show()
                        Else
                            lstMsg.Items.Add("childforms(" & iIndex & ") NOT ATTACHED.")
                        End If

                        lstMsg.Items.Add("childforms(" & iIndex & ") Set Loc " & globConnectedDisplays(iIndex).Location.ToString)
                        childforms(iIndex).Location = globConnectedDisplays(iIndex).Location

                        lstMsg.Items.Add("Save Primary Screen Name as " & sPrimaryScreenName)
                        childforms(iIndex).CurrentPrimaryDisplay = sPrimaryScreenName

                        lstMsg.Items.Add("Tell child the device it was shown on " & globConnectedDisplays(iIndex).DeviceName)
                        childforms(iIndex).CurrentDisplayFormIsOn = globConnectedDisplays(iIndex).DeviceName

                        lstMsg.Items.Add("childforms(" & iIndex & ") Set Size " & globConnectedDisplays(iIndex).Size.ToString)
                        ' Under the debugger each child keeps its designer size instead of filling
                        ' its display.
                        If Debugger.IsAttached = False Then
                            childforms(iIndex).Size = globConnectedDisplays(iIndex).Size
                        End If
                    Else
                        lstMsg.Items.Add("childforms(" & iIndex & ") was NOT NOTHING. No code here")
                    End If
                Next
            End If
            ' Hide only runs when the display query succeeds; the auto-close timer below is
            ' started either way.
            Hide()
        Else
            lstMsg.Items.Add("modGetCurrentDisplays=FALSE")
        End If
        lstMsg.Items.Add(" ")
        tmrAutoHide.Enabled = True
    End Sub

    Private Function CheckRegistryValues() As Boolean
        Dim bInst As Boolean
        Return bInst
    End Function

    Private Function LoadMonitorLayout() As Boolean
        Dim eResult As WinAPI.DisplaySetting_Results
        ' A missing or zero-length settings file makes this return False before any deserializing
        ' is attempted.
        If IO.File.Exists(sSettingPath) = False Then
            Return False
        Else
            Dim fInfo As New IO.FileInfo(sSettingPath)
            If fInfo Is Nothing = False Then
                If fInfo.Length <= 0 Then
                    fInfo = Nothing
                    Return False
                Else
                    fInfo = Nothing
                End If
            Else
                Return False
            End If
        End If

        Dim xmlSerial As Xml.Serialization.XmlSerializer
        ' The serializer's type comes from globDisplayControl.Displays, so the file must hold that
        ' same type; the result is then cast to Display().
        xmlSerial = New System.Xml.Serialization.XmlSerializer(globDisplayControl.Displays.GetType())

        Try
            Dim disps() As Display
            Using sw As New IO.StreamReader(sSettingPath)
                disps = DirectCast(xmlSerial.Deserialize(sw), Display())
            End Using
            GC.Collect()
            ' Returns True only when UpdateSettings reports OK; any exception while reading or
            ' applying the file also yields False.
            eResult = globDisplayControl.UpdateSettings(disps)

            disps = Nothing

            If eResult = WinAPI.DisplaySetting_Results.OK Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Public so other code can write its own progress lines into this form's log.
    ''' </summary>
    Public Sub Add2List(ByVal sMSG As String)
        lstMsg.Items.Add(sMSG)
    End Sub

    Private Sub frmHiddenStartup_Resize(ByVal sender As Object, _
                ByVal e As System.EventArgs) Handles Me.Resize
        lstMsg.Width = Me.Width
    End Sub

    ''' <summary>
    ''' Pausing does not reset iAutoCloseDelay, so re-enabling the timer resumes the countdown from
    ''' the ticks already used.
    ''' </summary>
    Public Sub ControlAutoClose(ByVal bState As Boolean)
        tmrAutoHide.Enabled = bState
    End Sub
    Private Sub tmrAutoHide_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrAutoHide.Tick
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
