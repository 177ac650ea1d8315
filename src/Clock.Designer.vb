<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Clock
    Inherits System.Windows.Forms.UserControl

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    ' Stop the UpdateTimer:
                    Me.UpdateTimer.Enabled = False

                    ' Release the collection objects:
                    Me._hourHand.Dispose()
                    Me._minuteHand.Dispose()
                    Me._secondHand.Dispose()
                    Me._centerPoint.Dispose()

                    ' A clock that was never shown holds no markers or symbols yet.
                    For Each m As Marker In _smallMarkers
                        If m Is Nothing Then Continue For
                        RemoveHandler m.PropertyChanged, AddressOf Element_PropertyChanged
                        RemoveHandler m.CustomElementRequest, AddressOf Elements_CustomElementRequest
                        RemoveHandler m.ElementPainting, AddressOf Me.SmallMarkers_ElementPainting
                        RemoveHandler m.ElementPainted, AddressOf Me.SmallMarkers_ElementPainted
                        m.Dispose()
                    Next
                    For Each m As Marker In _bigMarkers
                        If m Is Nothing Then Continue For
                        RemoveHandler m.PropertyChanged, AddressOf Element_PropertyChanged
                        RemoveHandler m.CustomElementRequest, AddressOf Elements_CustomElementRequest
                        RemoveHandler m.ElementPainting, AddressOf Me.BigMarkers_ElementPainting
                        RemoveHandler m.ElementPainted, AddressOf Me.BigMarkers_ElementPainted
                        m.Dispose()
                    Next
                    For Each m As Symbol In _symbols
                        If m Is Nothing Then Continue For
                        RemoveHandler m.PropertyChanged, AddressOf Element_PropertyChanged
                        RemoveHandler m.CustomSymbolPainting, AddressOf Me.Symbols_ElementCustomPainting
                        RemoveHandler m.ElementPainting, AddressOf Me.Symbols_ElementPainting
                        RemoveHandler m.ElementPainted, AddressOf Me.Symbols_ElementPainted
                        m.Dispose()
                    Next
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private WithEvents UpdateTimer As System.Windows.Forms.Timer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer. 
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.UpdateTimer = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'UpdateTimer
        '
        Me.UpdateTimer.Enabled = True
        '
        'Clock2
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.DoubleBuffered = True
        Me.Name = "Clock2"
        Me.ResumeLayout(False)

    End Sub

End Class
