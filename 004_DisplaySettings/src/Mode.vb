''' <summary>One display mode: its size, colour depth and refresh rate.</summary>
Public Class Mode
    Public Property Size As System.Drawing.Size
    Public Property BitsPerPixel As Integer
    Public Property Frequency As Integer

    Public Sub New(ByVal Size As System.Drawing.Size, ByVal BitsPerPixel As Integer, ByVal Frequency As Integer)
        Me.Size = Size
        Me.BitsPerPixel = BitsPerPixel
        Me.Frequency = Frequency
    End Sub
End Class
