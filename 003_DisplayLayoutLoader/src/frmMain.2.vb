' Saves the current monitor arrangement as XML beside the executable, then periodically compares
' the live displays with that file and reapplies it when they differ. The load handler starts the
' timer only if the file already exists. The first ticks apply the saved layout without checking,
' until one load succeeds. After that, each tick calls VerifyLayout and reloads only when it
' reports a difference or fails. All three file routines use an XmlSerializer built for the type
' of Display_Settings1.Displays, so the saved file reads back as the same array type.
Imports Display_Settings
Imports Display_Settings.WinAPI
Imports System.Xml.Serialization
Imports System.IO
Public Class frmMain
    Dim _SPath As String = Application.StartupPath & "\MonitorLayout.xml"
    ''' <summary>
    ''' Stays True until LoadMonitorLayout succeeds, so failed loads are retried on every tick
    ''' without verification.
    ''' </summary>
    Private bFirstRun As Boolean = True
    Private HasPrimaryChanged() As Boolean
    Private Sub frmMain_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        lst("Application Started.")
        If System.IO.File.Exists(_SPath) Then
            ' A 10 ms first interval makes the first tick fire almost immediately; the tick
            ' handler then switches to 15000.
            tmrVerify.Interval = 10
            tmrVerify.Enabled = True
            btnPause.Visible = True
        End If
    End Sub

    Private Sub BuildLayout()
        Dim disp() = Display_Settings1.Displays
        Dim xmlSerializer As New XmlSerializer(disp.GetType())
        Dim sXML As String
        Dim writer As New StringWriter
        xmlSerializer.Serialize(writer, disp)
        sXML = writer.ToString()
        ' If the delete fails, the error is only shown and the write below still runs.
        If System.IO.File.Exists(_SPath) Then
            lst("Deleting existing MonitorLayout XML")
            Try
                System.IO.File.Delete(_SPath)
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        End If
        System.IO.File.WriteAllText(_SPath, sXML)
        MsgBox("Display Settings File has been created.", MsgBoxStyle.Information, "File Built")

    End Sub

    ''' <summary>
    ''' Returns False only when the file or current displays cannot be read, or no displays are
    ''' reported. True means the comparison ran, and bReloadNeeded is then set to True at the first
    ''' difference; it is never reset here.
    ''' </summary>
    Private Function VerifyLayout(ByVal sXMLPath As String, ByRef bReloadNeeded As Boolean) As Boolean
        Dim ds() As Display
        Dim CurrentLocation() As Display
        Dim xmlSerializer As New XmlSerializer(Display_Settings1.Displays.GetType())
        Try
            Using xmlReader As StreamReader = New StreamReader(sXMLPath)
                ds = xmlSerializer.Deserialize(xmlReader)
            End Using
        Catch ex As Exception
            lst("De-Serialization of Class: " & ex.Message)
            Return False
        End Try
        Try
            ' If either call throws, the check returns False, and the tick handler treats that as
            ' a reason to reload.
            Display_Settings1.InitializeDisplays()
            CurrentLocation = Display_Settings1.Displays
        Catch ex As Exception
            lst("Re-Init Displays & Assign: " & ex.Message)
            Return False
        End Try

        If CurrentLocation.Length <= 0 Then
            lst("Current display number is <=0")
            Return False
        End If

        lst("Current Display Count = " & CurrentLocation.Length & ", SavedDisplay Count = " & ds.Length)
        ' For example, 2 saved displays and 3 connected sets a reload without comparing any
        ' entries.
        If (CurrentLocation.Length <> ds.Length) Then
            lst("Length Mismatch")
            bReloadNeeded = True
            Return True
        End If
        ' Entries are compared by index, so saved and current arrays must list displays in the
        ' same order. The first mismatch in primary, attached, location, size or frequency ends
        ' the check.
        For i = 0 To CurrentLocation.Length - 1
            lst("Current Display [" & i.ToString & "] IsPrimary = " & CurrentLocation(i).m_Primary.ToString & " SavedDisplay[" & i.ToString & "] IsPrimary = " & ds(i).m_Primary.ToString)
            If CurrentLocation(i).m_Primary <> ds(i).m_Primary Then
                lst("Update Needed.")
                bReloadNeeded = True
                Return True
            End If
            lst("Current Display [" & i.ToString & "] Attached = " & CurrentLocation(i).m_Attached.ToString & " SavedDisplay[" & i.ToString & "] Attached = " & ds(i).m_Attached.ToString)
            If CurrentLocation(i).m_Attached <> ds(i).m_Attached Then
                bReloadNeeded = True
                Return True
            End If
            If CurrentLocation(i).m_Location <> ds(i).m_Location Then
                bReloadNeeded = True
                Return True
            End If
            If CurrentLocation(i).m_Size <> ds(i).m_Size Then
                bReloadNeeded = True
                Return True
            End If
            If CurrentLocation(i).m_Frequency <> ds(i).m_Frequency Then
                bReloadNeeded = True
                Return True
            End If
        Next
        Return True
    End Function

    Private Function LoadMonitorLayout(ByVal sXMLPath As String) As Boolean
        Dim ds() As Display
        Dim xmlSerializer As New XmlSerializer(Display_Settings1.Displays.GetType())
        Try
            Using xmlReader As StreamReader = New StreamReader(sXMLPath)
                ds = xmlSerializer.Deserialize(xmlReader)
            End Using
            ' Only DISP_CHANGE_SUCCESSFUL counts as success; any other result, or any exception
            ' while reading or applying, returns False.
            Dim iResults As DisplaySetting_Results = Display_Settings1.UpdateSettings(ds)
            lst("Monitor Load Returned - " & iResults.ToString())
            If iResults = WinAPI.DisplaySetting_Results.DISP_CHANGE_SUCCESSFUL Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            lst(ex.Message)
            Return False
        End Try

    End Function


    Private Sub lst(ByVal Text As String)
        ' Prefixes each entry with the time of day, and selecting the last item keeps the newest
        ' entry in view.
        Dim sText As String = "[" & Now.TimeOfDay.ToString & "] "
        lstStatus.Items.Add(sText & Text)
        lstStatus.SelectedIndex = lstStatus.Items.Count - 1
    End Sub

    Private Sub btnBuildLayout_Click(sender As System.Object, e As System.EventArgs) Handles btnBuildLayout.Click
        BuildLayout()
    End Sub

    Private Sub tmrVerify_Tick(sender As System.Object, e As System.EventArgs) Handles tmrVerify.Tick
        ' Timer Running every 15 seconds.
        tmrVerify.Interval = 15000
        ' Starts False on every tick, and VerifyLayout only ever sets it to True.
        Dim bReloadNeeded As Boolean
        If bFirstRun = False Then
            lst("Verifying Monitor Layout...")
            ' A False result, meaning verification could not run, falls through to reloading the
            ' layout.
            If VerifyLayout(_SPath, bReloadNeeded) Then
                lst("Is reload need? " & bReloadNeeded)
                If bReloadNeeded = False Then
                    Exit Sub
                End If
            End If
        End If
        lst("Checking current EXE directory for MonitorLayout.xml")
        If System.IO.File.Exists(_SPath) Then
            lst("File Found.")
            If LoadMonitorLayout(_SPath) Then
                lst("LoadMonitor Returned TRUE")
                ' Cleared only on a successful load, which enables verification on later ticks.
                bFirstRun = False
            Else
                lst("LoadMonitor Returned FALSE")
            End If
        Else
            lst("MonitorLayout.xml File was not found.")
        End If
    End Sub

    ''' <summary>
    ''' Restores the window that frmMain_HideWhenMinimized hid when it was minimized.
    ''' </summary>
    Private Sub NotifyIcon1_DoubleClick(sender As System.Object, e As System.EventArgs) Handles NotifyIcon1.DoubleClick
        Me.Show()
        Me.WindowState = FormWindowState.Normal
        Me.Activate()
        Me.Focus()

    End Sub

    Private Sub frmMain_Resize(sender As Object, e As System.EventArgs) Handles Me.Resize
        lstStatus.Width = Me.Width
    End Sub

    ''' <summary>
    ''' Runs on the same Resize event as frmMain_Resize, so a minimized form drops out of view.
    ''' </summary>
    Private Sub frmMain_HideWhenMinimized(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
        If Me.WindowState = FormWindowState.Minimized Then
            Me.Hide()
        End If
    End Sub

    Private Sub btnPause_Click(sender As System.Object, e As System.EventArgs) Handles btnPause.Click
        ' Toggles the timer. Resuming keeps the current interval, so the next tick comes one full
        ' interval later.
        If tmrVerify.Enabled = True Then
            tmrVerify.Enabled = False
            tmrVerify.Stop()
        Else
            tmrVerify.Enabled = True
        End If

    End Sub
End Class
