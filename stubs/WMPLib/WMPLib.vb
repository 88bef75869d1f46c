' Stand-in for the Windows Media Player ActiveX control (AxWMPLib, WMPLib), which this machine
' lacks. It draws no video: it shows the file name and the position, plays on a clock and reads
' the duration of a file with ffprobe. Only the members the editor calls are here.
Imports System.Globalization
Imports WMPLib

Namespace WMPLib

    ''' <summary>
    ''' Only these four states exist here, numbered from 0 in order, while the library's open-state
    ''' enum has many more states in between, so only the names match the library, not the numbers.
    ''' </summary>
    Public Enum WMPOpenState
        wmposUndefined
        wmposMediaChanging
        wmposMediaOpen
    End Enum

    Public Enum WMPPlayState
        wmppsUndefined
        wmppsStopped
        wmppsPaused
        wmppsPlaying
    End Enum

    Public Interface IWMPControls
        Sub play()
        Sub pause()
        Sub [stop]()
        Property currentPosition() As Double
    End Interface

    Public Class IWMPSettings
        Private mVolume As Integer = 50
        Public mute As Boolean
        Public rate As Double = 1

        ''' <summary>
        ''' Kept within 0 and 100.
        ''' </summary>
        Public Property volume() As Integer
            Get
                Return mVolume
            End Get
            Set(ByVal Value As Integer)
                mVolume = Math.Max(0, Math.Min(100, Value))
            End Set
        End Property
    End Class

    Public Class IWMPMedia
        Public duration As Double
        Public sourceURL As String
    End Class

    Public Class IWMPMedia2
        Inherits IWMPMedia
        Public [Error] As IWMPErrorItem
    End Class

    Public Class IWMPErrorItem
        Public errorCode As Integer
        Public errorDescription As String
    End Class

End Namespace

Namespace AxWMPLib

    ''' <summary>
    ''' Empty in this stub, while the library's event arguments carry the new state in newState;
    ''' handlers here must read openState from the player instead.
    ''' </summary>
    Public Class _WMPOCXEvents_OpenStateChangeEvent
    End Class

    ''' <summary>
    ''' Empty here, unlike the library, whose arguments carry newState; the player's playState has
    ''' to be read instead.
    ''' </summary>
    Public Class _WMPOCXEvents_PlayStateChangeEvent
    End Class

    Public Class _WMPOCXEvents_KeyUpEvent
        Public nKeyCode As Short
        ''' <summary>
        ''' 1 Shift, 2 Ctrl, 4 Alt, added together.
        ''' </summary>
        Public nShiftState As Short

        Public Sub New(ByVal nKeyCode As Short, ByVal nShiftState As Short)
            Me.nKeyCode = nKeyCode
            Me.nShiftState = nShiftState
        End Sub
    End Class

    Public Class _WMPOCXEvents_MediaErrorEvent
        Public pMediaObject As Object

        Public Sub New(ByVal pMediaObject As Object)
            Me.pMediaObject = pMediaObject
        End Sub
    End Class

    Public Class AxWindowsMediaPlayer
        Inherits Control
        Implements IWMPControls

        Public Event OpenStateChange(ByVal sender As Object, ByVal e As _WMPOCXEvents_OpenStateChangeEvent)
        Public Event PlayStateChange(ByVal sender As Object, ByVal e As _WMPOCXEvents_PlayStateChangeEvent)
        Public Event KeyUpEvent(ByVal sender As Object, ByVal e As _WMPOCXEvents_KeyUpEvent)
        Public Event MediaError(ByVal sender As Object, ByVal e As _WMPOCXEvents_MediaErrorEvent)

        Public ReadOnly settings As New IWMPSettings
        Public fullScreen As Boolean
        Public currentMedia As IWMPMedia
        Public openState As WMPOpenState
        Public playState As WMPPlayState

        Private mURL As String = ""
        ' The position when the clock last started, and the clock since then.
        Private mPosition As Double
        Private mClock As New Stopwatch
        Private WithEvents mTicker As New Timer With {.Interval = 100, .Enabled = True}

        Public Sub New()
            DoubleBuffered = True
            BackColor = Color.Black
            ForeColor = Color.White
        End Sub

        Public ReadOnly Property Ctlcontrols() As IWMPControls
            Get
                Return Me
            End Get
        End Property

        ''' <summary>
        ''' Setting a file opens it once the setter has returned, as the control does; an empty
        ''' URL closes the media.
        ''' </summary>
        Public Property URL() As String
            Get
                Return mURL
            End Get
            Set(ByVal Value As String)
                [stop]()
                mURL = Value
                currentMedia = Nothing
                openState = WMPOpenState.wmposUndefined
                If Len(Value) > 0 Then BeginInvoke(New MethodInvoker(AddressOf OpenMedia))
            End Set
        End Property

        Private Sub OpenMedia()
            Dim Probe As New ProcessStartInfo("ffprobe", "-v error -show_entries format=duration -of csv=p=0 """ & mURL & """")
            Dim Duration As Double
            Probe.UseShellExecute = False
            Probe.RedirectStandardOutput = True
            Probe.RedirectStandardError = True

            openState = WMPOpenState.wmposMediaChanging
            RaiseEvent OpenStateChange(Me, New _WMPOCXEvents_OpenStateChangeEvent)

            Using P As Process = Process.Start(Probe)
                Dim Output As String = P.StandardOutput.ReadToEnd()
                Dim Errors As String = P.StandardError.ReadToEnd()
                P.WaitForExit()
                If P.ExitCode <> 0 OrElse Not Double.TryParse(Output, NumberStyles.Float, CultureInfo.InvariantCulture, Duration) Then
                    Dim Media As New IWMPMedia2
                    Media.sourceURL = mURL
                    Media.Error = New IWMPErrorItem
                    Media.Error.errorCode = P.ExitCode
                    Media.Error.errorDescription = Trim(Errors & Output)
                    RaiseEvent MediaError(Me, New _WMPOCXEvents_MediaErrorEvent(Media))
                    Exit Sub
                End If
            End Using

            currentMedia = New IWMPMedia
            currentMedia.duration = Duration
            currentMedia.sourceURL = mURL
            mPosition = 0
            openState = WMPOpenState.wmposMediaOpen
            RaiseEvent OpenStateChange(Me, New _WMPOCXEvents_OpenStateChangeEvent)
            ' Plays every file once it is open, while the library does so only while
            ' settings.autoStart is set.
            play()
        End Sub

        Private Sub SetPlayState(ByVal State As WMPPlayState)
            playState = State
            Invalidate()
            RaiseEvent PlayStateChange(Me, New _WMPOCXEvents_PlayStateChangeEvent)
        End Sub

        Private Sub play() Implements IWMPControls.play
            If currentMedia Is Nothing Then Exit Sub
            mClock.Restart()
            SetPlayState(WMPPlayState.wmppsPlaying)
        End Sub

        Private Sub pause() Implements IWMPControls.pause
            If playState <> WMPPlayState.wmppsPlaying Then Exit Sub
            mPosition = currentPosition
            mClock.Reset()
            SetPlayState(WMPPlayState.wmppsPaused)
        End Sub

        Private Sub [stop]() Implements IWMPControls.stop
            If playState = WMPPlayState.wmppsStopped OrElse playState = WMPPlayState.wmppsUndefined Then Exit Sub
            mPosition = 0
            mClock.Reset()
            SetPlayState(WMPPlayState.wmppsStopped)
        End Sub

        ''' <summary>
        ''' While playing, the clock's time times the rate is added; a position is kept within 0
        ''' and the duration.
        ''' </summary>
        Private Property currentPosition() As Double Implements IWMPControls.currentPosition
            Get
                If currentMedia Is Nothing Then Return 0
                Return Math.Max(0, Math.Min(currentMedia.duration, mPosition + mClock.Elapsed.TotalSeconds * settings.rate))
            End Get
            Set(ByVal Value As Double)
                If currentMedia Is Nothing Then Exit Property
                mPosition = Math.Max(0, Math.Min(currentMedia.duration, Value))
                If mClock.IsRunning Then mClock.Restart()
                Invalidate()
            End Set
        End Property

        Private Sub mTicker_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles mTicker.Tick
            If playState <> WMPPlayState.wmppsPlaying Then Exit Sub
            ' Reaching the end goes straight to Stopped, while the library passes through
            ' wmppsMediaEnded first.
            If currentPosition >= currentMedia.duration Then [stop]()
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim Shown As String = IO.Path.GetFileName(mURL)
            If currentMedia IsNot Nothing Then
                Shown &= vbCrLf & currentPosition.ToString("0.0") & " / " & currentMedia.duration.ToString("0.0") & " s  " & playState.ToString().Substring(5)
            End If
            TextRenderer.DrawText(e.Graphics, Shown, Font, ClientRectangle, ForeColor, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
        End Sub

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            Focus()
            MyBase.OnMouseDown(e)
        End Sub

        Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
            Return True
        End Function

        ''' <summary>
        ''' The control keeps its keys: the form's KeyPreview does not see them.
        ''' </summary>
        Protected Overrides Function ProcessKeyMessage(ByRef m As Message) As Boolean
            Return ProcessKeyEventArgs(m)
        End Function

        Protected Overrides Sub OnKeyUp(ByVal e As KeyEventArgs)
            Dim ShiftState As Integer = If(e.Shift, 1, 0) + If(e.Control, 2, 0) + If(e.Alt, 4, 0)
            MyBase.OnKeyUp(e)
            RaiseEvent KeyUpEvent(Me, New _WMPOCXEvents_KeyUpEvent(CShort(e.KeyCode), CShort(ShiftState)))
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then mTicker.Dispose()
            MyBase.Dispose(disposing)
        End Sub

    End Class

End Namespace
