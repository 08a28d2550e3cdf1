' Stores Display_Settings1's display configuration as indented XML in MonitorLayout.xml beside the
' executable, and keeps the live configuration matching it. When the file exists at load,
' tmrVerify's first tick (after 10 ms) applies the file outright; later ticks run every 15
' seconds. bFirstRun stays True until an apply succeeds, so until then each tick reapplies without
' comparing. After that, each tick runs VerifyLayout and reapplies only when it reports a
' difference or fails. Progress goes to lstStatus via lst, and the form hides on minimize until
' the tray icon is double-clicked.
Imports System.Xml.Serialization

Public Class frmMain

    ''' <summary>
    ''' The saved layout path is fixed to the application's startup folder and is used by load,
    ''' build and verify alike.
    ''' </summary>
    Dim _SPath As String = Application.StartupPath & "\MonitorLayout.xml"
    ''' <summary>
    ''' This flag is cleared only by a successful LoadMonitorLayout call in tmrVerify_Tick.
    ''' </summary>
    Dim bFirstRun As Boolean = True
    Dim HasPrimaryChanged() As Boolean

    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lst("Application Started.")
        ' Without a saved file, the verify timer and pause button are not activated here, so
        ' writing the file with BuildLayout does not start monitoring in this session.
        If System.IO.File.Exists(_SPath) Then
            tmrVerify.Interval = 10
            tmrVerify.Enabled = True
            btnPause.Visible = True
        End If
    End Sub

    Private Sub BuildLayout()
        ' This takes Display_Settings1's Displays as currently held; it does not call
        ' InitializeDisplays first.
        Dim sDisplay() As Display_Settings.Display = Display_Settings1.Displays

        Dim xs As XmlSerializer = Nothing
        Dim bFail As Boolean = False
        Try
            xs = New XmlSerializer(sDisplay.GetType())
        Catch ex As Exception
            bFail = True
        End Try

        If bFail = False Then
            ' FileMode.Create truncates any existing layout file before the new XML is written.
            Dim fs As New System.IO.FileStream(_SPath, System.IO.FileMode.Create)

            If Not xs Is Nothing And Not fs Is Nothing Then
                Using XmlWriter As New Xml.XmlTextWriter(fs, System.Text.Encoding.UTF8)
                    XmlWriter.Formatting = Xml.Formatting.Indented

                    xs.Serialize(XmlWriter, sDisplay)

                    XmlWriter.Flush()
                End Using

            End If
        End If
    End Sub

    ''' <summary>
    ''' The return value means the comparison finished. False means deserialization, display refresh
    ''' failed, or no current displays were found, and bReloadNeeded is left as it was. On True,
    ''' bReloadNeeded is True at the first difference, checked in order: count, then per index
    ''' Primary, Attached, Location, Size and Frequency. For example, two saved displays against one
    ''' current display returns True with a reload needed.
    ''' </summary>
    Private Function VerifyLayout(sXMLPath As String, ByRef bReloadNeeded As Boolean) As Boolean
        Dim xs As New XmlSerializer(Display_Settings1.Displays.GetType())
        Dim sDisplay() As Display_Settings.Display

        Try
            Using srMonitor As New System.IO.StreamReader(sXMLPath)
                sDisplay = CType(xs.Deserialize(srMonitor), Display_Settings.Display())
            End Using
        Catch ex As Exception
            lst("De-Serialization of Class: " & ex.Message)
            Return False
        End Try


        Dim sCurrentDisplay() As Display_Settings.Display
        Try
            ' This refreshes Display_Settings1 so the comparison uses live state rather than the
            ' state from the last load or build.
            Display_Settings1.InitializeDisplays()
            sCurrentDisplay = Display_Settings1.Displays
        Catch ex As Exception
            lst("Re-Init Displays & Assign: " & ex.Message)
            Return False
        End Try


        If sCurrentDisplay.Length <= 0 Then
            lst("Current display number is <=0")
            Return False
        Else
            lst("Current Display Count = " & sCurrentDisplay.Length & ", SavedDisplay Count = " & sDisplay.Length)
            If Not sCurrentDisplay.Length = sDisplay.Length Then
                lst("Length Mismatch")
                bReloadNeeded = True
                Return True 'Count Mismatch
            End If

            ' Displays are matched by array index, so the same monitors enumerated in a different
            ' order count as a difference.
            For iX As Integer = 0 To sCurrentDisplay.Length - 1
                lst("Current Display [" & iX.ToString & "] IsPrimary = " & sCurrentDisplay(iX).m_Primary.ToString & " SavedDisplay[" & iX.ToString & "] IsPrimary = " & sDisplay(iX).m_Primary.ToString)

                If Not sCurrentDisplay(iX).m_Primary = sDisplay(iX).m_Primary Then
                    '^^ Current != saved
                    lst("Update Needed.")
                    bReloadNeeded = True
                    Return True
                End If

                lst("Current Display [" & iX.ToString & "] Attached = " & sCurrentDisplay(iX).m_Attached.ToString & " SavedDisplay[" & iX.ToString & "] Attached = " & sDisplay(iX).m_Attached.ToString)

                If Not sCurrentDisplay(iX).m_Attached = sDisplay(iX).m_Attached Then
                    '^^ Current != saved
                    bReloadNeeded = True
                    Return True
                End If

                If Not sCurrentDisplay(iX).m_Location = sDisplay(iX).m_Location Then
                    '^^ Current != saved
                    bReloadNeeded = True
                    Return True
                End If

                If Not sCurrentDisplay(iX).m_Size = sDisplay(iX).m_Size Then
                    '^^ Current != saved
                    bReloadNeeded = True
                    Return True
                End If

                If Not sCurrentDisplay(iX).m_Frequency = sDisplay(iX).m_Frequency Then
                    '^^ Current != saved
                    bReloadNeeded = True
                    Return True
                End If
            Next

            Return True
        End If

    End Function

    Private Function LoadMonitorLayout(sXMLPath As String) As Boolean

        Dim xs As New XmlSerializer(Display_Settings1.Displays.GetType())
        Dim sDisplay() As Display_Settings.Display

        Try
            Using srMonitor As New System.IO.StreamReader(sXMLPath)
                sDisplay = CType(xs.Deserialize(srMonitor), Display_Settings.Display())
            End Using

            Dim sRet As Display_Settings.WinAPI.DisplaySetting_Results

            ' UpdateSettings applies the deserialized array; its result enum is logged by name.
            sRet = Display_Settings1.UpdateSettings(sDisplay)
            lst("Monitor Load Returned - " & sRet.ToString)

            If sRet = Display_Settings.WinAPI.DisplaySetting_Results.DISP_CHANGE_SUCCESSFUL Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            lst(ex.Message)
            Return False
        End Try

    End Function

    Private Sub lst(Text As String)
        ' Each entry is prefixed with the time of day. Selecting the last item keeps the newest
        ' entry in view.
        Dim sHeader As String = "[" & Now().TimeOfDay.ToString & "] "
        lstStatus.Items.Add(sHeader & Text)
        lstStatus.SelectedIndex = lstStatus.Items.Count - 1
    End Sub

    Private Sub btnBuildLayout_Click(sender As Object, e As EventArgs) Handles btnBuildLayout.Click
        BuildLayout()
    End Sub

    Private Sub tmrVerify_Tick(sender As Object, e As EventArgs) Handles tmrVerify.Tick
        ' The interval is reset on every tick, so only the first tick uses the 10 ms set at load;
        ' all later ticks are 15 seconds apart.
        tmrVerify.Interval = 15000

        If bFirstRun = False Then
            lst("Verifying Monitor Layout...")

            Dim bReloadNeeded As Boolean = False

            ' A False return (verification error) falls through to a reload. Only a completed
            ' check with no difference exits early.
            If VerifyLayout(_SPath, bReloadNeeded) Then
                lst("Is reload need? " & CStr(bReloadNeeded))
                If Not bReloadNeeded Then Exit Sub 'nope

            End If
        End If

        lst("Checking current EXE directory for MonitorLayout.xml")

        If System.IO.File.Exists(_SPath) Then
            lst("File Found.")
            If LoadMonitorLayout(_SPath) Then
                lst("LoadMonitor Returned TRUE")
                bFirstRun = False
            Else
                lst("LoadMonitor Returned FALSE")
            End If
        Else
            lst("MonitorLayout.xml File was not found.")
        End If
    End Sub

    Private Sub NotifyIcon1_DoubleClick(sender As Object, e As EventArgs) Handles NotifyIcon1.DoubleClick
        Me.Show()
        Me.WindowState = FormWindowState.Normal
        Me.Activate()
        Me.Focus()
    End Sub

    Private Sub frmMain_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize
        lstStatus.Width = Me.Width
    End Sub

    ''' <summary>
    ''' This second Resize handler sends a minimized form to the tray area, where NotifyIcon1's
    ''' double-click restores it.
    ''' </summary>
    Private Sub frmMain_HideWhenMinimized(sender As Object, e As EventArgs) Handles MyBase.Resize
        If Me.WindowState = FormWindowState.Minimized Then
            Me.Hide()
        End If
    End Sub

    ''' <summary>
    ''' This toggles verification. While it is paused, no checks or reloads happen, and resuming
    ''' waits the current interval before the next tick.
    ''' </summary>
    Private Sub btnPause_Click(sender As Object, e As EventArgs) Handles btnPause.Click
        If tmrVerify.Enabled = True Then
            tmrVerify.Enabled = False
            tmrVerify.Stop()
        Else
            tmrVerify.Enabled = True
        End If

    End Sub

End Class
