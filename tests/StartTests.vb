Public Class StartTests

    <Fact>
    Public Sub StartShowsMenusAndTabsAndStaysQuiet()
        Seen.Clear()
        Dim Form As frmMain = ShowMain()
        Assert.Equal({"&File", "&Play", "&Help"}, Form.Menu.MenuItems.Cast(Of MenuItem).Select(Function(M) M.Text))
        Assert.Equal({"Player", "Split", "Join", "Trace", "Settings"}, Form.mainTabs.TabPages.Cast(Of TabPage).Select(Function(T) T.Text))
        ' The one box is the refusal of the runner's argument: no update box.
        Assert.Equal(1, Seen.Count)
        Assert.Contains("Error in reading the MoviClip", Seen(0))
        Form.Close()
    End Sub

End Class
