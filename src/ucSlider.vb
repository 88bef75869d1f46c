''' <summary>
''' A slider for a value between Minimum and Maximum in steps of 0.01, shown beside it: the step,
''' in seconds, by which a segment's start or end is fine-adjusted.
''' </summary>
Public Class ucSlider
    Inherits System.Windows.Forms.UserControl

    Private WithEvents tSlider As New TrackBar
    Private lValue As New Label

    Public Sub New()
        tSlider.Dock = DockStyle.Fill
        tSlider.TickStyle = TickStyle.None
        lValue.Dock = DockStyle.Right
        lValue.Width = 50
        lValue.TextAlign = ContentAlignment.MiddleLeft
        Controls.Add(tSlider)
        Controls.Add(lValue)
    End Sub

    Public Property Minimum() As Single
        Get
            Return tSlider.Minimum / 100.0!
        End Get
        Set(ByVal Value As Single)
            tSlider.Minimum = CInt(Value * 100)
        End Set
    End Property

    Public Property Maximum() As Single
        Get
            Return tSlider.Maximum / 100.0!
        End Get
        Set(ByVal Value As Single)
            tSlider.Maximum = CInt(Value * 100)
        End Set
    End Property

    Public Property Value() As Single
        Get
            Return tSlider.Value / 100.0!
        End Get
        Set(ByVal Value As Single)
            tSlider.Value = CInt(Value * 100)
        End Set
    End Property

    Private Sub tSlider_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tSlider.ValueChanged
        lValue.Text = Value.ToString("0.00") & " s"
    End Sub

End Class
