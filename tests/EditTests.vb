''' <summary>
''' Saving, splitting and describing the open video, done by ffmpeg through its handler.
''' </summary>
Public Class EditTests

    Private Shared Sub Mark(ByVal Form As frmMain, ByVal ParamArray Segments() As String)
        Form.lvPositions.Items.Clear()
        For Each Segment As String In Segments
            Form.lvPositions.Items.Add(Segment.Split("-"c)(0)).SubItems.Add(Segment.Split("-"c)(1))
        Next
    End Sub

    <Theory, InlineData("mpg"), InlineData("wmv"), InlineData("avi")>
    Public Sub SaveWritesTheMarkedSegmentsOrAllButThem(ByVal Ext As String)
        Dim Folder As String = NewFolder()
        Dim Form As frmMain = ShowMain()
        OpenClip(Form, MakeClip(Folder, "clip." & Ext, 10))
        Mark(Form, "00:01.000-00:03.000", "00:05.000-00:07.000")

        Answer("Save", Path.Combine(Folder, "kept." & Ext))
        Form.mnuSave.PerformClick()
        Assert.Equal("Success !", Form.lMsgStat.Text)
        Assert.InRange(Seconds(Path.Combine(Folder, "kept." & Ext)), 3.8, 4.5)

        Answer("Save", Path.Combine(Folder, "rest." & Ext))
        Form.mnuSaveX.PerformClick()
        Assert.InRange(Seconds(Path.Combine(Folder, "rest." & Ext)), 5.8, 6.7)
        Form.Close()
    End Sub

    <Fact>
    Public Sub SavingOverTheInputIsRefused()
        Dim Form As frmMain = ShowMain()
        Dim Clip As String = MakeClip(NewFolder(), "clip.mpg", 4)
        OpenClip(Form, Clip)
        Seen.Clear()
        Form.dlgSaveFile.OverwritePrompt = False
        Answer("Save", Clip)
        Answer("OK")
        Form.mnuSave.PerformClick()
        Assert.Contains("Output cannot be the same as the input file", Seen.Last())
        Assert.Equal(4, Seconds(Clip))
        Form.Close()
    End Sub

    <Fact>
    Public Sub InfoShowsTheStreamsAndDuration()
        Dim Form As frmMain = ShowMain()
        OpenClip(Form, MakeClip(NewFolder(), "clip.avi", 3))
        Form.mnuInfo.PerformClick()
        Assert.Same(Form.tabTrace, Form.mainTabs.SelectedTab)
        Assert.Contains("codec_type=video", Form.rtfTrace.Text)
        Assert.Contains("codec_type=audio", Form.rtfTrace.Text)
        Assert.Contains("duration=3.0", Form.rtfTrace.Text)
        Form.Close()
    End Sub

End Class
