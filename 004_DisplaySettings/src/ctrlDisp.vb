''' <summary>
''' The panel's preview of one display: numbered from 1, highlighted when selected, and drawn grey
''' with a dashed border when the display is detached.
''' </summary>
Public Class ctrlDisp
    Inherits Windows.Forms.Control

    ''' <summary>
    ''' The setters below always repaint, even when the new value equals the old one.
    ''' </summary>
    Private m_Selected As Boolean
    Private m_Attached As Boolean

    Public Sub New(ByVal ScreenNumber As Integer, ByVal Attached As Boolean)
        Me.ScreenNumber = ScreenNumber
        Me.m_Attached = Attached
        ' ResizeRedraw is needed because the border is drawn from Width and Height. Double
        ' buffering keeps each repaint from flickering.
        Me.SetStyle(Windows.Forms.ControlStyles.ResizeRedraw Or Windows.Forms.ControlStyles.OptimizedDoubleBuffer, True)
    End Sub

    ''' <summary>
    ''' ScreenNumber is zero-based; the number painted is ScreenNumber + 1.
    ''' </summary>
    Public Property ScreenNumber As Integer

    Public Property Selected As Boolean
        Get
            Return Me.m_Selected
        End Get
        Set(ByVal value As Boolean)
            Me.m_Selected = value
            Me.Invalidate()
        End Set
    End Property

    Public Property Attached As Boolean
        Get
            Return Me.m_Attached
        End Get
        Set(ByVal value As Boolean)
            Me.m_Attached = value
            Me.Invalidate()
        End Set
    End Property

    Protected Overrides Sub OnPaint(ByVal e As Windows.Forms.PaintEventArgs)
        ' There are three cases. A detached display is Gainsboro whatever its selection. An
        ' attached selected display is RoyalBlue, and an attached unselected one is SteelBlue.
        Dim lBack As Drawing.Color = If(Not Me.m_Attached, Drawing.Color.Gainsboro, If(Me.m_Selected, Drawing.Color.RoyalBlue, Drawing.Color.SteelBlue))
        Dim lFore As Drawing.Color = If(Me.m_Attached, Drawing.Color.White, Drawing.Color.Gray)
        e.Graphics.Clear(lBack)
        ' A selected preview gets a 3-pixel orange pen, and an unselected one a 1-pixel black pen.
        Using lPen As New Drawing.Pen(If(Me.m_Selected, Drawing.Color.Orange, Drawing.Color.Black), If(Me.m_Selected, 3, 1))
            If Not Me.m_Attached Then lPen.DashStyle = Drawing.Drawing2D.DashStyle.Dash
            ' The rectangle starts at (1,1) and is 3 pixels smaller than the control. On a 100×60
            ' control it spans (1,1) to (98,58), keeping a 1-pixel stroke inside the client area.
            e.Graphics.DrawRectangle(lPen, 1, 1, Me.Width - 3, Me.Height - 3)
        End Using
        Using lBrush As New Drawing.SolidBrush(lFore)
            Dim lFormat As New Drawing.StringFormat With {.Alignment = Drawing.StringAlignment.Center, .LineAlignment = Drawing.StringAlignment.Center}
            ' For example, ScreenNumber 0 paints "1", centred both ways across the whole control.
            e.Graphics.DrawString((Me.ScreenNumber + 1).ToString, Me.Font, lBrush, New Drawing.RectangleF(0, 0, Me.Width, Me.Height), lFormat)
        End Using
        MyBase.OnPaint(e)
    End Sub
End Class
