Public Class StartTests

    <Fact>
    Public Sub StartShowsMenusAndTabsAndStaysQuiet()
        Dim Form As frmMain = ShowMain()
        Assert.Equal({"&File", "&Play", "&Help"}, Form.Menu.MenuItems.Cast(Of MenuItem).Select(Function(M) M.Text))
        Assert.Equal({"Player", "Split", "Join", "Trace", "Settings"}, Form.mainTabs.TabPages.Cast(Of TabPage).Select(Function(T) T.Text))
        ' The one box is the refusal of the runner's argument: no update box.
        Assert.Equal(1, Seen.Count)
        Assert.Contains("Error in reading the MoviClip", Seen(0))
        Form.Close()
    End Sub

    ''' <summary>
    ''' A segment list saved from the toolbar opens its movie, marks and loop again: from the
    ''' toolbar, and as the first argument of a new start of the program.
    ''' </summary>
    <Fact>
    Public Sub ASavedSegmentListOpensAgain()
        Dim Folder As String = NewFolder()
        Dim List As String = Path.Combine(Folder, "trip.MoviClip")
        Dim Form As frmMain = ShowMain()
        OpenClip(Form, MakeClip(Folder, "clip.mpg", 4))
        Mark(Form, "00:01.000-00:02.000", "00:03.000-00:03.500")
        Click(Form.cLoop)
        Answer("Save", List)
        Click(Form.cSaveMask)
        Form.Close()

        Form = ShowMain()
        Answer("Open", List)
        ' Another program holds the list open for reading only: opening it only reads it. Answers
        ' the box that says it can't be read, should it come.
        Answer("OK")
        Using Reader As New FileStream(List, FileMode.Open, FileAccess.Read, FileShare.Read)
            Click(Form.cOpenMask)
        End Using
        Assert.Equal("00:01.000-00:02.000 00:03.000-00:03.500", Rows(Form.lvPositions))
        Assert.True(Form.cLoop.Pushed)
        WaitFor(Function() Form.mPlayer.Ctlcontrols.currentPosition >= 3)
        Assert.Equal("Movica - [clip.mpg : trip]", Form.Text)
        Form.Close()

        Dim Start As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Editor.exe") & """ """ & List & """")
        Start.UseShellExecute = False
        Using Editor As Process = Process.Start(Start)
            WaitFor(Function() Output("xwininfo", "-root -tree").Contains("""Movica - [clip.mpg : trip]"""))
            Editor.Kill()
        End Using
    End Sub

    ''' <summary>
    ''' The row that opening starts has no end yet: the list is saved with it ended at the movie's length.
    ''' </summary>
    <Fact>
    Public Sub AnOpenLastRowIsSavedEndedAtTheMoviesLength()
        Dim Folder As String = NewFolder()
        Dim List As String = Path.Combine(Folder, "open.MoviClip")
        Dim Form As frmMain = ShowMain()
        OpenClip(Form, MakeClip(Folder, "clip.mpg", 4))
        Answer("Save", List)
        Click(Form.cSaveMask)
        Answer("Open", List)
        Click(Form.cOpenMask)
        Assert.Equal("00:00.000-" & Form.statDur.Text, Rows(Form.lvPositions))
        Form.Close()
    End Sub

    ''' <summary>
    ''' A list saved here names its movie with "/": moved together, the movie is found beside the list.
    ''' </summary>
    <Fact>
    Public Sub AListMovedWithItsMovieFindsItBesideIt()
        Dim Folder As String = NewFolder()
        Dim Moved As String = NewFolder()
        Dim Form As frmMain = ShowMain()
        OpenClip(Form, MakeClip(Folder, "clip.mpg", 4))
        Mark(Form, "00:01.000-00:02.000")
        Answer("Save", Path.Combine(Folder, "trip.MoviClip"))
        Click(Form.cSaveMask)
        For Each Name As String In {"clip.mpg", "trip.MoviClip"}
            File.Move(Path.Combine(Folder, Name), Path.Combine(Moved, Name))
        Next
        Answer("Open", Path.Combine(Moved, "trip.MoviClip"))
        ' Answers the box that says the movie can't be found, should it come.
        Answer("OK")
        Click(Form.cOpenMask)
        Assert.Equal(Path.Combine(Moved, "clip.mpg"), Form.mPlayer.URL)
        Assert.Equal("Movica - [clip.mpg : trip]", Form.Text)
        Form.Close()
    End Sub

    <Fact>
    Public Sub ClosingKeepsTheViewAndChoicesForTheNextStart()
        Dim Form As frmMain = ShowMain()
        Form.mainTabs.SelectedTab = Form.tabJoin
        Form.chkAuto.Checked = True
        Form.chkClearTrace.Checked = True
        Form.chkDialogView.Checked = False
        Form.Close()
        Assert.Equal("Default", GetSetting("Movica", "View", "DialogView"))

        Form = ShowMain(Fresh:=False)
        Assert.Same(Form.tabJoin, Form.mainTabs.SelectedTab)
        Assert.True(Form.chkAuto.Checked)
        Assert.True(Form.chkClearTrace.Checked)
        Assert.False(Form.chkDialogView.Checked)
        Form.mainTabs.SelectedTab = Form.tabSplit
        Form.chkAuto.Checked = False
        Form.Close()

        Form = ShowMain(Fresh:=False)
        Assert.Same(Form.tabSplit, Form.mainTabs.SelectedTab)
        Assert.False(Form.chkAuto.Checked)
        Form.Close()
    End Sub

    <Fact>
    Public Sub TheTraceIsSavedAsRtfAndCleared()
        Dim Folder As String = NewFolder()
        Dim Form As frmMain = ShowMain()
        OpenClip(Form, MakeClip(Folder, "clip.mpg", 1))
        Form.mnuInfo.PerformClick()
        Answer("Save", Path.Combine(Folder, "trace.rtf"))
        Click(Form.tcSaveTrace)
        Assert.StartsWith("{\rtf", File.ReadAllText(Path.Combine(Folder, "trace.rtf")))
        Assert.Contains("codec_type=video", File.ReadAllText(Path.Combine(Folder, "trace.rtf")))
        Click(Form.tcClearTrace)
        Assert.Equal("", Form.rtfTrace.Text)
        Form.Close()
    End Sub

    <Fact>
    Public Sub ExitAsksFirst()
        Dim Form As frmMain = ShowMain()
        Answer("No")
        Form.mnuExit.PerformClick()
        Assert.True(Form.Visible)
        Answer("Yes")
        Form.mnuExit.PerformClick()
        Assert.False(Form.Visible)
        Assert.Contains("Are you sure you want to close the application?", Seen.Last())
    End Sub

    <Fact>
    Public Sub OpenWorksWithTheDialogViewOnOrOff()
        Dim Folder As String = NewFolder()
        Dim Form As frmMain = ShowMain()
        OpenClip(Form, MakeClip(Folder, "a.mpg", 2))
        Form.chkDialogView.Checked = False
        OpenClip(Form, MakeClip(Folder, "b.mpg", 2))
        Assert.Equal("Movica - [b.mpg]", Form.Text)
        Form.mainTabs.SelectedTab = Form.tabJoin
        Answer("Open", Path.Combine(Folder, "a.mpg"))
        Click(Form.cOpen)
        Form.chkDialogView.Checked = True
        Answer("Open", Path.Combine(Folder, "b.mpg"))
        Click(Form.cOpen)
        Assert.Equal(2, Form.lvFiles.Items.Count)
        Form.Close()
    End Sub

    <Fact>
    Public Sub HelpRunsAndItsFileHoldsThePage()
        ' Mono hands the file to the help viewer that MONO_HELP_VIEWER names.
        Environment.SetEnvironmentVariable("MONO_HELP_VIEWER", "true")
        Dim Form As frmMain = ShowMain()
        Form.mnuHelp.PerformClick()
        Assert.Equal(1, Seen.Count)
        Form.Close()
        Assert.Contains("/index.html", Output("enum_chmLib", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Movica.chm")))
    End Sub

End Class
