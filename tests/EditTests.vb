''' <summary>
''' Saving, splitting and describing the open video, done by ffmpeg through its handler.
''' </summary>
Public Class EditTests

    <Theory, InlineData("mpg"), InlineData("wmv"), InlineData("avi")>
    Public Sub SaveWritesTheMarkedSegmentsOrAllButThem(ByVal Ext As String)
        Dim Folder As String = NewFolder()
        Dim Form As frmMain = ShowMain()
        OpenClip(Form, MakeClip(Folder, "clip." & Ext, 10))
        ' Two 2 s segments are marked on the 10 s clip.
        Mark(Form, "00:01.000-00:03.000", "00:05.000-00:07.000")

        Answer("Save", Path.Combine(Folder, "kept." & Ext))
        Form.mnuSave.PerformClick()
        Assert.Equal("Success !", Form.lMsgStat.Text)
        ' The kept file holds the two segments, 4 s in all; the range allows for cuts at key
        ' frames.
        Assert.InRange(Seconds(Path.Combine(Folder, "kept." & Ext)), 3.8, 4.5)

        Answer("Save", Path.Combine(Folder, "rest." & Ext))
        ' mnuSaveX writes everything outside the marks: 10 - 4 = 6 s.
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
        ' With the overwrite prompt off, choosing the input file brings up no dialog of its own,
        ' so the check made by the editor is what refuses it.
        Form.dlgSaveFile.OverwritePrompt = False
        Answer("Save", Clip)
        Answer("OK")
        Form.mnuSave.PerformClick()
        Assert.Contains("Output cannot be the same as the input file", Seen.Last())
        ' The input keeps its 4 s, so it was not written over.
        Assert.Equal(4, Seconds(Clip))
        Form.Close()
    End Sub

    <Fact>
    Public Sub InfoShowsTheStreamsAndDuration()
        Dim Form As frmMain = ShowMain()
        OpenClip(Form, MakeClip(NewFolder(), "clip.avi", 3))
        Form.mnuInfo.PerformClick()
        ' Info switches to the trace tab and writes the probe output there.
        Assert.Same(Form.tabTrace, Form.mainTabs.SelectedTab)
        Assert.Contains("codec_type=video", Form.rtfTrace.Text)
        Assert.Contains("codec_type=audio", Form.rtfTrace.Text)
        Assert.Contains("duration=3.0", Form.rtfTrace.Text)
        Form.Close()
    End Sub

    <Fact>
    Public Sub FrameAccurateCutsAtTheExactTimesInsteadOfAtKeyFrames()
        Dim Folder As String = NewFolder()
        Dim Form As frmMain = ShowMain()
        OpenClip(Form, MakeClip(Folder, "clip.mpg", 10, Gop:=50))
        Mark(Form, "00:05.300-00:07.000")
        ' Copied, the part plays from the key frame at 6 s.
        Answer("Save", Path.Combine(Folder, "keyframes.mpg"))
        Form.mnuSave.PerformClick()
        ' Cut by copying, the 5.3 to 7 s segment comes out at about 1 s.
        Assert.InRange(Seconds(Path.Combine(Folder, "keyframes.mpg")), 0.9, 1.2)

        Form.chkFrameAccurate.Checked = True
        Answer("Save", Path.Combine(Folder, "exact.mpg"))
        Form.mnuSave.PerformClick()
        ' Frame accurate, the same segment keeps its full 1.7 s.
        Assert.InRange(Seconds(Path.Combine(Folder, "exact.mpg")), 1.66, 1.74)
        Form.Close()
    End Sub

    <Theory, InlineData("mpg"), InlineData("wmv"), InlineData("avi")>
    Public Sub SplitByTimePiecesOrSizeCoversTheInput(ByVal Ext As String)
        Dim Folder As String = NewFolder()
        Dim Form As frmMain = ShowMain()
        Dim Clip As String = MakeClip(Folder, "clip." & Ext, 10)
        OpenClip(Form, Clip)
        Form.mainTabs.SelectedTab = Form.tabSplit
        ' The split name starts out as the open clip's path.
        Assert.Equal(Clip, Form.tSplitName.Text)
        Answer("Save", Path.Combine(Folder, "time"))
        Form.cSplitBrw.PerformClick()
        ' The chosen name gets the input's extension added.
        Assert.Equal(Path.Combine(Folder, "time." & Ext), Form.tSplitName.Text)

        Form.numSec.Value = 4
        ' The size label estimates one part as seconds / duration × file size / 1024, in kb.
        Assert.Equal(CInt(4 / Form.mPlayer.currentMedia.duration * New FileInfo(Clip).Length / 1024) & " kb", Form.lSize.Text)
        Form.cSplit.PerformClick()
        ' 10 s in 4 s parts gives parts numbered _001 to _003 of 4, 4 and 2 s.
        Assert.Equal({4.0, 4.0, 2.0}, Enumerable.Range(1, 3).Select(Function(I) Math.Round(Seconds(Path.Combine(Folder, "time_00" & I & "." & Ext)))))

        Form.mainTabs.SelectedTab = Form.tabSplit
        Form.tSplitName.Text = Path.Combine(Folder, "piece")
        Form.radPieces.Checked = True
        Form.numPcs.Value = 3
        ' By pieces, the estimate is the file size / 3 / 1024.
        Assert.Equal(CInt(New FileInfo(Clip).Length / 3 / 1024) & " kb", Form.lSize.Text)
        Form.cSplit.PerformClick()
        Assert.InRange(Enumerable.Range(1, 3).Sum(Function(I) Seconds(Path.Combine(Folder, "piece_00" & I & "." & Ext))), 10, 10.5)
        Assert.False(File.Exists(Path.Combine(Folder, "piece_004." & Ext)))

        Form.mainTabs.SelectedTab = Form.tabSplit
        ' A bare name puts the parts next to the input, which is the folder searched below.
        Form.tSplitName.Text = "size"
        Form.radSize.Checked = True
        ' The size is a quarter of the file in kb, so 4 to 6 parts of at most a quarter of the
        ' bytes each are expected.
        Form.cbSize.Text = CStr(New FileInfo(Clip).Length \ 4096)
        Form.cSplit.PerformClick()
        Dim Parts() As String = Directory.GetFiles(Folder, "size_*")
        Assert.InRange(Parts.Length, 4, 6)
        Assert.All(Parts, Sub(Part) Assert.InRange(New FileInfo(Part).Length, 1, New FileInfo(Clip).Length \ 4))
        Assert.InRange(Parts.Sum(Function(Part) Seconds(Part)), 10, 11)
        Assert.Equal("Success !", Form.lMsgStat.Text)
        Form.Close()
    End Sub

    <Fact>
    Public Sub SplitRefusesWhatItCannotDo()
        Dim Form As frmMain = ShowMain()
        OpenClip(Form, MakeClip(NewFolder(), "clip.mpg", 4))
        Form.mainTabs.SelectedTab = Form.tabSplit
        Seen.Clear()
        ' A name of blanks only counts as no name.
        Form.tSplitName.Text = " "
        Answer("OK")
        Form.cSplit.PerformClick()
        Form.tSplitName.Text = "part"
        ' One minute is longer than the 4 s clip.
        Form.numMin.Value = 1
        Answer("OK")
        Form.cSplit.PerformClick()
        Form.numMin.Value = 0
        Answer("OK")
        Form.cSplit.PerformClick()
        Form.radPieces.Checked = True
        ' One piece would be no split at all.
        Form.numPcs.Value = 1
        Answer("OK")
        Form.cSplit.PerformClick()
        Form.radSize.Checked = True
        Form.cbSize.Text = "0"
        Answer("OK")
        Form.cSplit.PerformClick()
        ' Each message seen is split at "|" and the part after it, trimmed, is compared, one per
        ' refused split, in order.
        Assert.Equal({"Please specify name for split parts", "Duration cannot be greater than media play time", "Duration should be at least 1 second !!", "Number of parts required should be more than 1", "Please use non-zero numeric values"}, Seen.Select(Function(S) S.Split("|"c)(1).Trim()))
        Form.Close()
    End Sub

End Class
