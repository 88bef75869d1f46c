Imports WMPLib

Public Class PlayerTests

    <Fact>
    Public Sub OpeningByMenuOrDropShowsTheFileAndStartsARowAtZero()
        Dim Clips As String = NewFolder()
        Dim Form As frmMain = ShowMain()
        OpenClip(Form, MakeClip(Clips, "clip.mpg", 10))
        Assert.Equal("Movica - [clip.mpg]", Form.Text)
        Assert.StartsWith("00:10.0", Form.statDur.Text)
        ' Opening a file starts a row at 0 whose end is still open.
        Assert.Equal("0", Rows(Form.lvPositions))
        Assert.Equal(WMPPlayState.wmppsPlaying, Form.mPlayer.playState)

        Drop(Form, MakeClip(Clips, "clip.wmv", 10))
        ' The player opens a file only after its URL setter has returned, so the test waits for
        ' it.
        WaitFor(Function() Form.mPlayer.openState = WMPOpenState.wmposMediaOpen)
        Assert.Equal("Movica - [clip.wmv]", Form.Text)
        Assert.Equal("Media file opened", Form.statMain.Text)
        Form.Close()
    End Sub

    <Fact>
    Public Sub KeysMarkSegmentsAndSteerThePlayer()
        Dim Form As frmMain = ShowMain()
        Dim Player As AxWMPLib.AxWindowsMediaPlayer = Form.mPlayer
        OpenClip(Form, MakeClip(NewFolder(), "clip.mpg", 10))

        Key(Player, Keys.Space)
        Assert.Equal(WMPPlayState.wmppsPaused, Player.playState)
        Player.Ctlcontrols.currentPosition = 3
        ' At 3 s, End closes the open row 0.15 s earlier, at 2.850.
        Key(Player, Keys.End)
        Key(Player, Keys.Right Or Keys.Control)
        Key(Form, Keys.Home)
        ' Ctrl+Right jumps 2 s ahead: Home marks 4.850 at 5 s, and after another jump End marks
        ' 6.850 at 7 s, whether the key came from the player or the form.
        Key(Form, Keys.Right Or Keys.Control)
        Key(Form, Keys.End)
        Assert.Equal("0-00:02.850 00:04.850-00:06.850", Rows(Form.lvPositions))
        Key(Form, Keys.Left Or Keys.Control)
        Key(Player, Keys.Left Or Keys.Control)
        ' Two Ctrl+Left jumps of 2 s each bring 7 s back to 3 s.
        Assert.Equal(3, Player.Ctlcontrols.currentPosition, 3)
        Key(Player, Keys.Delete Or Keys.Control)
        Key(Form, Keys.Delete Or Keys.Control)
        ' Each Ctrl+Delete removes one row, so both rows are gone.
        Assert.Equal(0, Form.lvPositions.Items.Count)

        ' Volume only while playing; fast forward and reverse turn each other off.
        Key(Form, Keys.Up)
        ' Paused, Up leaves the volume at 50.
        Assert.Equal(50, Player.settings.volume)
        Key(Form, Keys.Space)
        Key(Form, Keys.Up)
        Key(Player, Keys.Up)
        ' Playing, each Up adds 5: 50 to 60.
        Assert.Equal(60, Player.settings.volume)
        Key(Player, Keys.Down)
        ' Down takes 5 off, and the control bar's volume follows the change.
        Assert.Equal(55, Form.MPcontrols.Volume)
        Key(Player, Keys.Up Or Keys.Control)
        Assert.Equal(2, Player.settings.rate)
        Key(Form, Keys.Down Or Keys.Control)
        Assert.Equal(-2, Player.settings.rate)
        Assert.False(Form.MPcontrols.cFFwd.Pushed)
        Key(Form, Keys.Down Or Keys.Control)
        ' A second Ctrl+Down turns reverse off again, and the rate goes back to 1.
        Assert.Equal(1, Player.settings.rate)

        Form.mnuFullscreen.PerformClick()
        Assert.True(Player.fullScreen)
        Player.fullScreen = False
        Key(Form, Keys.Enter Or Keys.Alt)
        Assert.True(Player.fullScreen)
        Form.Close()
    End Sub

    ''' <summary>
    ''' A key released in the player reaches its own handler only, not also the form's: Space
    ''' pauses once instead of pausing and playing again.
    ''' </summary>
    <Fact>
    Public Sub KeysInThePlayerDoNotReachTheForm()
        Dim Form As frmMain = ShowMain()
        OpenClip(Form, MakeClip(NewFolder(), "clip.mpg", 5))
        ' A WM_KEYUP (&H101) for Space is handed straight to the player's WndProc, the way a real
        ' key press arrives.
        Dim KeyUp As Message = Message.Create(Form.mPlayer.Handle, &H101, New IntPtr(Keys.Space), IntPtr.Zero)
        Dim WndProc As Reflection.MethodInfo = GetType(Control).GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        WndProc.Invoke(Form.mPlayer, New Object() {KeyUp})
        Assert.Equal(WMPPlayState.wmppsPaused, Form.mPlayer.playState)
        Form.Close()
    End Sub

    <Fact>
    Public Sub MarkedSegmentsPlayToTheirEnds()
        Dim Form As frmMain = ShowMain()
        Dim Player As AxWMPLib.AxWindowsMediaPlayer = Form.mPlayer
        OpenClip(Form, MakeClip(NewFolder(), "clip.mpg", 10))
        Form.lvPositions.Items.Clear()
        Form.lvPositions.Items.Add("00:01.000").SubItems.Add("00:01.500")
        Form.lvPositions.Items.Add("00:05.000").SubItems.Add("00:05.500")

        ' Each segment ends at its Finish: the first jumps on to the second, which stops.
        Form.mnuPlaySel.PerformClick()
        ' The first segment ends at 1.5 s and play goes on from 5 s.
        WaitFor(Function() Player.Ctlcontrols.currentPosition >= 5)
        ' After the second segment's end at 5.5 s, play stops.
        WaitFor(Function() Player.playState = WMPPlayState.wmppsStopped)

        ' The parts between: from 0, the gaps, then the rest up to the end.
        Click(Form.cPlayNotSelected)
        Assert.InRange(Player.Ctlcontrols.currentPosition, 0, 0.5)
        WaitFor(Function() Player.Ctlcontrols.currentPosition >= 1.5)
        ' From 1 s play jumps over the first segment to its end at 1.5 s.
        Assert.InRange(Player.Ctlcontrols.currentPosition, 1.5, 2)

        ' The selected row alone, in a loop: it starts again after its end.
        Form.lvPositions.Items(1).Selected = True
        Click(Form.cLoop)
        Assert.True(Form.mnuLoop.Checked)
        Click(Form.cPlaySelected)
        WaitFor(Function() Player.Ctlcontrols.currentPosition >= 5.4)
        ' Past the row's end, play starts again at 5 s.
        WaitFor(Function() Player.Ctlcontrols.currentPosition < 5.2)
        Assert.Equal(WMPPlayState.wmppsPlaying, Player.playState)
        Form.mnuLoop.PerformClick()
        Assert.False(Form.cLoop.Pushed)
        ' With the loop off, the row plays to its end once more and play stops.
        WaitFor(Function() Player.playState = WMPPlayState.wmppsStopped)
        Form.Close()
    End Sub

    <Fact>
    Public Sub PlayingAnOpenLastRowEndsItAtTheMoviesLength()
        Dim Form As frmMain = ShowMain()
        OpenClip(Form, MakeClip(NewFolder(), "clip.mpg", 4))
        Form.lvPositions.Items(0).Selected = True
        Click(Form.cPlaySelected)
        ' Playing the open row gives it the movie's length, as shown in statDur, as its end.
        Assert.Equal("0-" & Form.statDur.Text, Rows(Form.lvPositions))
        Assert.Equal(WMPPlayState.wmppsPlaying, Form.mPlayer.playState)
        ' The row now covers the whole movie: no unmarked part is left to play.
        Click(Form.cPlayNotSelected)
        ' With nothing unmarked left to play, the player only pauses.
        Assert.Equal(WMPPlayState.wmppsPaused, Form.mPlayer.playState)
        Form.Close()
    End Sub

    <Fact>
    Public Sub StoppingClosesTheOpenLastRowAtTheEnd()
        Dim Form As frmMain = ShowMain()
        OpenClip(Form, MakeClip(NewFolder(), "clip.mpg", 2))
        ' The 2 s clip plays to its end, and the stop closes the open row.
        WaitFor(Function() Form.mPlayer.playState = WMPPlayState.wmppsStopped)
        Assert.Equal("0-" & Form.statDur.Text, Rows(Form.lvPositions))
        Form.Close()
    End Sub

    <Fact>
    Public Sub AFileThatIsNoVideoShowsThePlayerError()
        Dim Bad As String = Path.Combine(NewFolder(), "bad.mpg")
        File.WriteAllText(Bad, "no video")
        Dim Form As frmMain = ShowMain()
        Seen.Clear()
        Answer("Open", Bad)
        Answer("OK")
        Form.mnuOpen.PerformClick()
        ' Two dialogs are seen: the Open dialog and then the player's error box.
        WaitFor(Function() Seen.Count = 2)
        Assert.StartsWith("Player Error | Error ", Seen(1))
        Assert.Contains(Bad, Seen(1))
        Form.Close()
    End Sub

End Class
