Imports WMPLib

Public Class ControlBarTests

    <Fact>
    Public Sub TheBarsButtonsAndSlidersSteerThePlayer()
        Dim Form As frmMain = ShowMain()
        Dim Player As AxWMPLib.AxWindowsMediaPlayer = Form.mPlayer
        Dim Sliders() As TrackBar = Form.MPcontrols.Controls.OfType(Of TrackBar).ToArray()
        OpenClip(Form, MakeClip(NewFolder(), "clip.mpg", 10))

        Click(BarButton(Form, "cPlay"))
        ' OpenClip leaves the clip playing, so the play button acts as a toggle and pauses it.
        Assert.Equal(WMPPlayState.wmppsPaused, Player.playState)
        Click(BarButton(Form, "cEnd"))
        ' cEnd seeks to the very end and cBegin below seeks back to 0.
        Assert.Equal(Player.currentMedia.duration, Player.Ctlcontrols.currentPosition)
        Click(BarButton(Form, "cBegin"))
        Assert.Equal(0, Player.Ctlcontrols.currentPosition)

        ' Dragging the position slider seeks, also while paused.
        WaitFor(Function() Sliders(0).Maximum = 100)
        ' With Maximum 100 on the 10 s clip, a slider value of 42 stands for 4.2 s.
        Sliders(0).Value = 42
        ' Setting Value from code raises ValueChanged but not Scroll, so the scroll handler is
        ' invoked directly, as a drag by the user would.
        Invoke(Sliders(0), "OnScroll", EventArgs.Empty)
        Assert.Equal(4.2, Player.Ctlcontrols.currentPosition, 3)
        Assert.Equal(WMPPlayState.wmppsPaused, Player.playState)
        Click(BarButton(Form, "cSelEnd"))
        Player.Ctlcontrols.currentPosition = 6
        Click(BarButton(Form, "cSelStrt"))
        ' A mark lands 0.15 s before the position: cSelEnd at 4.2 s closes the open first row at
        ' 4.050, and cSelStrt at 6 s starts a row at 5.850 that is still open.
        Assert.Equal("0-00:04.050 00:05.850", Rows(Form.lvPositions))

        Click(BarButton(Form, "cPlay"))
        Assert.Equal(WMPPlayState.wmppsPlaying, Player.playState)
        Form.MPcontrols.RefreshPositions()
        ' Refreshing after the seek to 6 s moves the position slider to 60.
        Assert.Equal(60, Sliders(0).Value)
        Click(Form.MPcontrols.cFFwd)
        Assert.Equal(2, Player.settings.rate)
        Assert.True(Form.MPcontrols.cFFwd.Pushed)
        Click(Form.MPcontrols.cFRev)
        ' Fast reverse sets the rate to -2 and releases the fast-forward button, so only one of
        ' the two is ever pushed.
        Assert.Equal(-2, Player.settings.rate)
        Assert.False(Form.MPcontrols.cFFwd.Pushed)

        Click(Form.MPcontrols.cMute)
        Assert.True(Player.settings.mute)
        Sliders(1).Value = 20
        Invoke(Sliders(1), "OnScroll", EventArgs.Empty)
        Assert.Equal(20, Player.settings.volume)
        ' Changing the volume by slider leaves mute as it was.
        Assert.True(Player.settings.mute)

        Click(BarButton(Form, "cStop"))
        Assert.Equal(WMPPlayState.wmppsStopped, Player.playState)
        ' Stop also brings the rate back to 1 after the reverse above.
        Assert.Equal(1, Player.settings.rate)
        Form.Close()
    End Sub

    <Fact>
    Public Sub FineAdjustMovesTheSelectedSegmentsEndsByTheStep()
        Dim Form As frmMain = ShowMain()
        OpenClip(Form, MakeClip(NewFolder(), "clip.mpg", 10))
        Form.lvPositions.Items.Clear()
        Dim Row As ListViewItem = Form.lvPositions.Items.Add("00:01.000")
        Row.SubItems.Add("00:03.000")

        ' Selecting the row seeks to its start and shows the fine controls.
        Row.Selected = True
        ' The player now stands at the row's start, 1 s.
        Assert.Equal(1, Form.mPlayer.Ctlcontrols.currentPosition, 3)
        Assert.True(Form.FineResolution.Visible)

        Form.cStrtFrFwd.PerformClick()
        Form.cEndFrRev.PerformClick()
        ' The default step is 0.04 s, so the start moves up from 1.000 to 1.040 and the end moves
        ' down from 3.000 to 2.960.
        Assert.Equal("00:01.040-00:02.960", Rows(Form.lvPositions))
        Key(Form.lvPositions, Keys.Left, "OnKeyDown")
        ' In the list, Left moves the start and Shift+Right moves the end, each by one step: back
        ' to 1.000 and 3.000.
        Key(Form.lvPositions, Keys.Right Or Keys.Shift, "OnKeyDown")
        Assert.Equal("00:01.000-00:03.000", Rows(Form.lvPositions))
        Form.cStrtFrRev.PerformClick()
        Form.cEndFrFwd.PerformClick()
        Assert.Equal("00:00.960-00:03.040", Rows(Form.lvPositions))

        ' The step stays within its range, and no end passes the other.
        Key(Form, Keys.Up Or Keys.Alt)
        ' Alt+Up raises the step by 0.01, from 0.04 to 0.05.
        Assert.Equal(0.05!, Form.FineResolution.Value)
        Form.FineResolution.Value = Form.FineResolution.Maximum
        Key(Form, Keys.Up Or Keys.Alt)
        Assert.Equal(Form.FineResolution.Maximum, Form.FineResolution.Value)
        Form.FineResolution.Value = Form.FineResolution.Minimum
        Key(Form, Keys.Down Or Keys.Alt)
        Assert.Equal(Form.FineResolution.Minimum, Form.FineResolution.Value)
        Form.FineResolution.Value = 0.05!
        Row.SubItems(1).Text = "00:01.000"
        Form.cEndFrRev.PerformClick()
        ' With the start at 0.960 and the end at 1.000, a 0.05 step would put the end at 0.950,
        ' before the start, so the end keeps its value.
        Assert.Equal("00:00.960-00:01.000", Rows(Form.lvPositions))
        Form.Close()
    End Sub

    <Fact>
    Public Sub SegmentRowsAreCopiedPastedDeletedAndMoved()
        Dim Form As frmMain = ShowMain()
        ' Before any file is open, the segment menu opens with nothing to paste.
        Invoke(Form.SegMenu, "OnPopup", EventArgs.Empty)
        ' MenuItem11 pastes, so it stays disabled until a row has been copied.
        Assert.False(Form.MenuItem11.Enabled)
        OpenClip(Form, MakeClip(NewFolder(), "clip.mpg", 10))
        Dim List As ListView = Form.lvPositions
        List.Items.Clear()
        For Each Second As String In {"1", "2", "3"}
            List.Items.Add("00:0" & Second & ".000").SubItems.Add("00:0" & Second & ".500")
        Next

        List.Items(0).Selected = True
        Form.MenuItem9.PerformClick()
        List.Items(0).Selected = False
        List.Items(2).Selected = True
        ' MenuItem9 copied row 0, and the paste appends it at the end of the list, not after the
        ' selected row.
        Form.MenuItem11.PerformClick()
        Assert.Equal("00:01.000-00:01.500 00:02.000-00:02.500 00:03.000-00:03.500 00:01.000-00:01.500", Rows(List))
        ' MenuItem10 deletes the selected row (3.000), and the Ctrl+V below appends the copied
        ' 2.000 row, giving 1, 2, 1, 2.
        Form.MenuItem10.PerformClick()
        List.Items(1).Selected = True
        Key(List, Keys.C Or Keys.Control, "OnKeyDown")
        List.Items(1).Selected = False
        List.Items(2).Selected = True
        Key(List, Keys.V Or Keys.Control, "OnKeyDown")
        Assert.Equal("00:01.000-00:01.500 00:02.000-00:02.500 00:01.000-00:01.500 00:02.000-00:02.500", Rows(List))

        Key(List, Keys.F12, "OnKeyDown")
        ' F12 moves the selected row at index 2 down one place.
        Assert.Equal("00:01.000-00:01.500 00:02.000-00:02.500 00:02.000-00:02.500 00:01.000-00:01.500", Rows(List))
        Key(List, Keys.F11, "OnKeyDown")
        Key(List, Keys.F11, "OnKeyDown")
        ' Each F11 moves the same row up one place, from index 3 to index 1.
        Assert.Equal("00:01.000-00:01.500 00:01.000-00:01.500 00:02.000-00:02.500 00:02.000-00:02.500", Rows(List))
        Key(List, Keys.Delete, "OnKeyDown")
        ' Delete removes the row now at index 1.
        Assert.Equal("00:01.000-00:01.500 00:02.000-00:02.500 00:02.000-00:02.500", Rows(List))

        ' Keys in the join tab's file list: Ctrl+C with no segment selected keeps what was copied,
        ' and Delete removes the selected file, not the selected segment.
        Form.mainTabs.SelectedTab = Form.tabJoin
        Form.lvFiles.Items.Add("a.mpg")
        Form.lvFiles.Items.Add("b.mpg").Selected = True
        List.SelectedItems.Clear()
        Key(Form.lvFiles, Keys.C Or Keys.Control)
        Form.MenuItem11.PerformClick()
        ' The paste adds the earlier copied row, taking the list from 3 rows to 4.
        Assert.Equal(4, List.Items.Count)
        List.Items(0).Selected = True
        Key(Form.lvFiles, Keys.Delete)
        Assert.Equal("a.mpg", Rows(Form.lvFiles))
        Assert.Equal(4, List.Items.Count)
        Form.Close()
    End Sub

End Class
