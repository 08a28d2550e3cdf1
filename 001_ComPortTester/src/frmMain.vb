' A timer walks through four serial port names, one every half second. For each port not yet
' passed, it opens the port at 9600 baud, writes that port's pattern character three times, waits,
' then closes it. Any data received is searched for every port's pattern character, and each match
' marks that port as passed so later rounds skip it. After each attempt, even one that fails to
' open, the results label is rebuilt with every port's state. One SerialPort component is reused
' for all ports.
Imports System.IO.Ports
Imports System.Threading

Public Class frmMain
    Private ComNames() As String = {"COM1", "COM2", "COM3", "COM4"}
    Private TestPattern() As String = {"1", "2", "3", "4"}
    Private TestResults() As Boolean = {False, False, False, False}

    ''' <summary>
    ''' Once this reaches ComNames.Length, the next tick only resets it to 0, so indexes 0 to 3 are
    ''' tested and the fifth tick of each round does nothing.
    ''' </summary>
    Private iLastPort As Integer = 0             'Port last tested
    Private MatchText As String

    'Updates the results label
    Delegate Sub SetLabelText_Delegate(ByVal Label As Label, ByVal text As String)
    Private Sub SetLabelText_ThreadSafe(ByVal Label As Label, ByVal text As String)

        If Label.InvokeRequired Then
            Dim d As New SetLabelText_Delegate(AddressOf SetLabelText_ThreadSafe)
            ' BeginInvoke queues this same method onto the form's thread without waiting, and
            ' there InvokeRequired is false, so the Else branch sets the text.
            Me.BeginInvoke(d, New Object() {Label, text})
        Else
            Label.Text = text
        End If

    End Sub

    Private Sub frmMain_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        Timer1.Enabled = False
    End Sub

    Private Sub frmMain_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub frmMain_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Timer1.Interval = 500
        Timer1.Enabled = True
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick

        If ComNames.Length > iLastPort Then
            If TestResults(iLastPort) = False Then XmitTest(iLastPort)
            iLastPort = iLastPort + 1
        Else
            iLastPort = 0
        End If

    End Sub

    'Transmits the test pattern on a port
    Private Sub XmitTest(ByVal idx As Short)

        If SerialPort1.IsOpen = True Then SerialPort1.Close()

        Try
            SerialPort1.ReadBufferSize = 32
            SerialPort1.BaudRate = 9600

            SerialPort1.PortName = ComNames(idx)
            SerialPort1.Open()
            ' Both sleeps block the form's thread, so each tested port holds up the tick for about
            ' 600 ms.
            Thread.Sleep(100)

            If SerialPort1.IsOpen Then SerialPort1.Write(TestPattern(idx) & TestPattern(idx) & TestPattern(idx))
            Thread.Sleep(500)

            SerialPort1.Close()
            CompileResults()

        Catch ex As Exception
            ' A port that cannot be opened still shows in the results, as not passed.
            CompileResults()
        End Try


    End Sub


    Private Sub SerialPort1_DataReceived(ByVal sender As System.Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs) Handles SerialPort1.DataReceived

        Dim buff() As Byte = Nothing
        Dim mID As Integer = 0
        Dim mBytes As Integer = 0
        Dim sData As String = ""


        ' VB arrays take an upper bound, so this gives BytesToRead + 1 slots, and Read's return
        ' value limits the loop to the bytes actually read.
        ReDim buff(SerialPort1.BytesToRead)

        mBytes = SerialPort1.Read(buff, 0, buff.Length)

        For mID = 0 To mBytes - 1

            sData = sData & Chr(buff(mID))

        Next

        CompareResults(sData)

    End Sub

    Private Sub CompareResults(ByVal sResult As String)
        Dim idx As Short
        sResult = sResult.Trim()

        For idx = 0 To ComNames.Length - 1
            ' Every pattern is checked whatever the sending port, so receiving "111" marks COM1
            ' passed.
            If sResult.Contains(TestPattern(idx)) Then TestResults(idx) = True
        Next


    End Sub

    Private Sub CompileResults()
        Dim idx As Short
        Dim sStringResult As String = ""

        For idx = 0 To ComNames.Length - 1
            sStringResult = sStringResult & ComNames(idx) & " = " & TestResults(idx).ToString & vbCrLf
        Next
        SetLabelText_ThreadSafe(lblResults, sStringResult)
        ' This forces an immediate repaint, because the sleeps in XmitTest keep the form busy.
        Me.Refresh()

    End Sub
End Class
