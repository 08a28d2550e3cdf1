''' <summary>The GroupBox that frmSetPrimary's designer makes, joined to the form's container.</summary>
Public Class myGroupBox
    Inherits System.Windows.Forms.GroupBox

    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyBase.New()
        container.Add(Me)
    End Sub
End Class
