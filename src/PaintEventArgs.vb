''' <summary>
''' Passed to the painting handlers of the elements. A handler may set Brush, and the element then
''' fills or outlines with it instead of its Color. Disposing the arguments leaves the brush to its
''' owner.
''' </summary>
<DebuggerNonUserCode()> _
Public Class PaintEventArgs
    Inherits System.Windows.Forms.PaintEventArgs

    Private _brush As Brush

    Public Sub New(ByVal graphics As Graphics, ByVal clipRect As Rectangle)
        MyBase.New(graphics, clipRect)
    End Sub

    Public Property Brush As Brush
        Get
            Return _brush
        End Get
        Set(ByVal brush As Brush)
            _brush = brush
        End Set
    End Property

End Class
