Imports AxWMPLib

''' <summary>
''' The player's control bar: its buttons, a position slider that follows the player, and a
''' volume slider.
''' </summary>
Public Class ucMPcontrols
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Name is the button's: cStop, cPlay, cBegin, cFRev, cFFwd, cEnd, cSelStrt, cSelEnd, cMute.
    ''' </summary>
    Public Event ButtonPress(ByVal Name As String)
    ''' <summary>
    ''' Raised only when the user moves the volume slider, because TrackBar raises Scroll for user
    ''' moves and not when the Volume property sets Value.
    ''' </summary>
    Public Event VolumeChanged(ByVal Value As Integer)
    ''' <summary>
    ''' Start is the position, in seconds, the user dragged the slider to.
    ''' </summary>
    Public Event SliderMoved(ByVal Start As Double)

    ''' <summary>
    ''' The host must set Player; until then RefreshPositions returns at once and the Mute button
    ''' toggles without changing the player.
    ''' </summary>
    Public Player As AxWindowsMediaPlayer
    Public cFRev As ToolBarButton
    Public cFFwd As ToolBarButton
    Public cMute As ToolBarButton

    Private WithEvents tbButtons As New ToolBar
    Private WithEvents tPosition As New TrackBar
    Private WithEvents tVolume As New TrackBar
    Private lTime As New Label
    ''' <summary>
    ''' The timer starts enabled when the control is built and polls the player every 200 ms, so the
    ''' slider follows playback.
    ''' </summary>
    Private WithEvents mFollow As New Timer With {.Interval = 200, .Enabled = True}

    Public Sub New()
        AddButton("cBegin", "|<")
        cFRev = AddButton("cFRev", "<<", True)
        AddButton("cPlay", "Play")
        AddButton("cStop", "Stop")
        cFFwd = AddButton("cFFwd", ">>", True)
        AddButton("cEnd", ">|")
        AddButton("cSelStrt", "[ Start")
        AddButton("cSelEnd", "End ]")
        cMute = AddButton("cMute", "Mute", True)
        tbButtons.Dock = DockStyle.Bottom
        tbButtons.Divider = False
        tPosition.Dock = DockStyle.Fill
        tPosition.TickStyle = TickStyle.None
        tVolume.Dock = DockStyle.Right
        tVolume.Width = 100
        tVolume.Maximum = 100
        tVolume.TickStyle = TickStyle.None
        lTime.Dock = DockStyle.Right
        lTime.Width = 160
        lTime.TextAlign = ContentAlignment.MiddleCenter
        ' WinForms docks the last-added controls first, so tPosition, added first, takes whatever
        ' space remains after the toolbar, volume and time label.
        Controls.AddRange(New Control() {tPosition, lTime, tVolume, tbButtons})
        Height = 76
        ' Every button and the position slider start disabled until the host calls
        ' SetToolbarMode(True).
        SetToolbarMode(False)
    End Sub

    ''' <summary>
    ''' The button's Name is what ButtonPress reports, and the return value lets the toggle buttons
    ''' be kept in fields.
    ''' </summary>
    Private Function AddButton(ByVal Name As String, ByVal Text As String, Optional ByVal Toggle As Boolean = False) As ToolBarButton
        AddButton = New ToolBarButton(Text)
        AddButton.Name = Name
        If Toggle Then AddButton.Style = ToolBarButtonStyle.ToggleButton
        tbButtons.Buttons.Add(AddButton)
    End Function

    Public Property Volume() As Integer
        Get
            Return tVolume.Value
        End Get
        Set(ByVal Value As Integer)
            ' Values outside 0 to 100 throw, since the slider's Minimum stays 0 and Maximum is
            ' 100.
            tVolume.Value = Value
        End Set
    End Property

    Public ReadOnly Property Mute() As Boolean
        Get
            Return cMute.Pushed
        End Get
    End Property

    Public Sub SetToolbarMode(ByVal Enable As Boolean)
        For Each Button As ToolBarButton In tbButtons.Buttons
            Button.Enabled = Enable
        Next
        ' The volume slider is left enabled in both modes.
        tPosition.Enabled = Enable
    End Sub

    ''' <summary>
    ''' Moves the slider and the time to the player's position, in tenths of a second.
    ''' </summary>
    Public Sub RefreshPositions()
        If Player Is Nothing OrElse Player.currentMedia Is Nothing Then Exit Sub
        Dim Position As Double = Player.Ctlcontrols.currentPosition
        ' The slider works in tenths of a second, so a duration of 125.37 s gives Maximum 1254,
        ' because CInt rounds.
        tPosition.Maximum = CInt(Player.currentMedia.duration * 10)
        ' Value is clamped to the Maximum set just above, so a position slightly past the duration
        ' does not throw.
        tPosition.Value = Math.Min(CInt(Position * 10), tPosition.Maximum)
        ' The "f" format shows tenths, so 83.25 s reads "00:01:23.2".
        lTime.Text = TimeSpan.FromSeconds(Position).ToString("hh\:mm\:ss\.f") & " / " & TimeSpan.FromSeconds(Player.currentMedia.duration).ToString("hh\:mm\:ss\.f")
    End Sub

    Private Sub mFollow_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles mFollow.Tick
        RefreshPositions()
    End Sub

    Private Sub tbButtons_ButtonClick(ByVal sender As Object, ByVal e As ToolBarButtonClickEventArgs) Handles tbButtons.ButtonClick
        ' The player's mute is changed before ButtonPress is raised, so handlers already see the
        ' new setting.
        If e.Button Is cMute AndAlso Player IsNot Nothing Then Player.settings.mute = cMute.Pushed
        RaiseEvent ButtonPress(e.Button.Name)
    End Sub

    Private Sub tPosition_Scroll(ByVal sender As Object, ByVal e As EventArgs) Handles tPosition.Scroll
        ' Tenths are turned back into seconds, so slider value 905 gives 90.5.
        RaiseEvent SliderMoved(tPosition.Value / 10)
    End Sub

    Private Sub tVolume_Scroll(ByVal sender As Object, ByVal e As EventArgs) Handles tVolume.Scroll
        RaiseEvent VolumeChanged(tVolume.Value)
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The timer is disposed so it stops calling RefreshPositions once the control is gone.
        If disposing Then mFollow.Dispose()
        MyBase.Dispose(disposing)
    End Sub

End Class
