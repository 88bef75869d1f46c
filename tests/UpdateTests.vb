''' <summary>
''' Tests the About box and the update check. The update check reads a feed file named by the
''' UpdateFeed setting. Each test queues its answers before the click that opens a box, then reads
''' the box's text from Seen.
''' </summary>
Public Class UpdateTests

    <Fact>
    Public Sub AboutShowsTheNameAndVersion()
        Dim Form As frmMain = ShowMain()
        Answer("OK")
        Form.MenuItem6.PerformClick()
        Assert.Contains("Movica" & vbCrLf & "Version 1.0.0", Seen.Last())
        Form.Close()
    End Sub

    <Theory>
    <InlineData("9.0", "Close", "Notes of 9.0 | A newer version (9.0) is available")>
    <InlineData("1.0.0", "Close", "You have the latest version")>
    <InlineData("0.9", "Close", "You have the latest version")>
    <InlineData("soon", "OK", "Cannot check right now.")>
    Public Sub CheckForUpdateTellsWhatTheFeedHolds(ByVal Version As String, ByVal Button As String, ByVal Told As String)
        Dim Form As frmMain = ShowMain()
        ' This replaces the feed that ShowMain wrote at 1.0.0, so only the menu check reads
        ' Version.
        SaveSetting("Movica", "Preferences", "UpdateFeed", WriteFeed(Version))
        Answer(Button)
        Form.mnuCheckUpdate.PerformClick()
        Assert.Contains(Told, Seen.Last())
        Form.Close()
    End Sub

    <Fact>
    Public Sub TheCheckAtStartShowsANewerVersionUntilItIsSkipped()
        Dim Form As frmMain = ShowMain("9.0", "Skip this version")
        Assert.Contains("A newer version (9.0) is available", Seen(0))
        Form.Close()
        Form = ShowMain("9.0", Fresh:=False)
        ' One box means only the refusal of the runner's argument came: the skipped 9.0 raised no
        ' update box.
        Assert.Equal(1, Seen.Count)
        Form.Close()
        ' A version above the skipped one shows the box again.
        Form = ShowMain("9.1", "Close", Fresh:=False)
        Assert.Contains("A newer version (9.1) is available", Seen(0))
        Form.Close()
    End Sub

    ''' <summary>
    ''' Getting the newer version at start closes the editor, and the saved settings stay as they were.
    ''' </summary>
    <Fact>
    Public Sub GettingTheNewerVersionAtStartClosesTheEditorAndKeepsTheSettings()
        ShowMain().Close()
        Seen.Clear()
        SaveSetting("Movica", "Joining", "AutoDetect", "True")
        SaveSetting("Movica", "Preferences", "UpdateFeed", WriteFeed("9.0"))
        ' New rather than ShowMain, whose Fresh start would delete the settings just saved.
        Dim Form As New frmMain
        Answer("Get it")
        ' Answers the box that says the feed's folder can't be shown, and the one that refuses the
        ' runner's argument, should they come.
        Answer("OK")
        Answer("OK")
        Form.Show()
        ' Getting the newer version disposes the window, so this waits on that rather than on
        ' Visible.
        WaitFor(Function() Form.IsDisposed)
        Assert.Equal("True", GetSetting("Movica", "Joining", "AutoDetect"))
        ' No box naming MoviClip means the runner's argument was never refused.
        Assert.DoesNotContain(Seen, Function(Box) Box.Contains("MoviClip"))
    End Sub

End Class
