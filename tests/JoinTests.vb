''' <summary>
''' Tests for the join tab: building and ordering the file list, joining the listed files in order
''' for each format, re-encoding files whose frame size differs from the first, reporting a failed
''' join, and sending joined files to the trash. Each test opens the main form, fills the list
''' through the Open dialog or a drop, and checks either the list by its names, through Listed, or
''' the joined file by its length and stream size. Listed leaves out folders, so its result reads as
''' names joined by spaces, and an empty list gives an empty string.
''' </summary>
Public Class JoinTests

    Private Shared Function Listed(ByVal Form As frmMain) As String
        Return String.Join(" ", Form.lvFiles.Items.Cast(Of ListViewItem).Select(Function(I) Path.GetFileName(I.Text)))
    End Function

    <Fact>
    Public Sub TheListIsBuiltAndOrdered()
        Dim Folder As String = NewFolder()
        Dim Parts() As String = Enumerable.Range(1, 3).Select(Function(I) MakeClip(Folder, "part" & I & ".mpg", 1)).ToArray()
        ' parade.mpg carries no number and part4.wmv has another format, so auto-detect has to
        ' skip both.
        MakeClip(Folder, "parade.mpg", 1)
        MakeClip(Folder, "part4.wmv", 1)
        Dim Form As frmMain = ShowMain()
        Form.mainTabs.SelectedTab = Form.tabJoin

        ' With auto-detect, one file brings its numbered siblings of the same format.
        Form.chkAuto.Checked = True
        Answer("Open", Parts(1))
        Click(Form.cOpen)
        ' The chosen file comes first, ahead of the siblings it brought in.
        Assert.Equal("part2.mpg", Listed(Form).Split(" "c)(0))
        Click(Form.cSort)
        Assert.Equal("part1.mpg part2.mpg part3.mpg", Listed(Form))
        Form.lvFiles.Items(0).Selected = True
        Click(Form.cDn)
        Assert.Equal("part2.mpg part1.mpg part3.mpg", Listed(Form))
        Click(Form.cUp)
        ' cUp puts part1 back first, so cRemove removes part1.
        Click(Form.cRemove)
        Assert.Equal("part2.mpg part3.mpg", Listed(Form))
        Click(Form.cClear)
        Assert.Equal("", Listed(Form))

        ' Several dropped files are listed on the join tab; Info tells of the selected ones.
        Form.mainTabs.SelectedTab = Form.tabPlayer
        Drop(Form, Parts)
        ' A drop of several files switches to the join tab.
        Assert.Same(Form.tabJoin, Form.mainTabs.SelectedTab)
        Form.lvFiles.Items(2).Selected = True
        Click(Form.cInfo)
        Assert.Contains("part3.mpg", Form.rtfTrace.Text)
        Assert.DoesNotContain("part1.mpg", Form.rtfTrace.Text)
        Form.Close()
    End Sub

    <Theory, InlineData("mpg"), InlineData("wmv"), InlineData("avi")>
    Public Sub TheListedFilesAreJoinedInOrder(ByVal Ext As String)
        Dim Folder As String = NewFolder()
        Dim Form As frmMain = ShowMain()
        Drop(Form, MakeClip(Folder, "a." & Ext, 1), MakeClip(Folder, "b." & Ext, 2))
        Answer("Save", Path.Combine(Folder, "joined." & Ext))
        Click(Form.cJoin)
        ' The joined length is 1 + 2 = 3 s, in the listed order.
        Assert.InRange(Seconds(Path.Combine(Folder, "joined." & Ext)), 2.9, 3.1)
        Assert.Contains("Success!!", Form.rtfTrace.Text)
        Form.Close()
    End Sub

    <Fact>
    Public Sub ForceJoinEncodesFilesThatDifferToTheFirstOnesSize()
        Dim Folder As String = NewFolder()
        Dim Form As frmMain = ShowMain()
        Drop(Form, MakeClip(Folder, "a.mpg", 2), MakeClip(Folder, "b.mpg", 1, Size:="320x240"))
        Form.chkForceJoin.Checked = True
        Answer("Save", Path.Combine(Folder, "joined.mpg"))
        Click(Form.cJoin)
        ' The first clip's 160×120 frame size wins, and the 320×240 clip is encoded to match it.
        Assert.Equal("160,120", Probe(Path.Combine(Folder, "joined.mpg"), "stream=width,height"))
        Assert.InRange(Seconds(Path.Combine(Folder, "joined.mpg")), 2.9, 3.1)
        Form.Close()
    End Sub

    <Fact>
    Public Sub AFailedJoinShowsTheFailure()
        Dim Folder As String = NewFolder()
        Dim Form As frmMain = ShowMain()
        ' gone.mpg does not exist, so the join fails.
        Drop(Form, MakeClip(Folder, "a.mpg", 1), Path.Combine(Folder, "gone.mpg"))
        Answer("Save", Path.Combine(Folder, "joined.mpg"))
        Click(Form.cJoin)
        Assert.Equal("Failed !!", Form.lMsgStat.Text)
        Assert.Contains("Joining Failed !!", Form.rtfTrace.Text)
        Form.Close()
    End Sub

    ''' <summary>
    ''' With "delete files" the joined files go to the trash; one listed twice is gone the second
    ''' time.
    ''' </summary>
    <Fact>
    Public Sub JoiningWithDeleteSendsTheFilesToTheTrash()
        Dim Folder As String = NewFolder()
        ' The trash folder under HOME from the freedesktop layout, with files and info subfolders.
        Dim Trash As String = Path.Combine(Environment.GetEnvironmentVariable("HOME"), ".local/share/Trash")
        ' The folder's name goes into each file name so that trash entries from different runs
        ' stay apart.
        Dim A As String = MakeClip(Folder, "a" & Path.GetFileName(Folder) & ".mpg", 1)
        Dim B As String = MakeClip(Folder, "b" & Path.GetFileName(Folder) & ".mpg", 1)
        Dim Form As frmMain = ShowMain()
        Drop(Form, A, B, A)
        Form.chkDel.Checked = True
        Answer("Save", Path.Combine(Folder, "joined.mpg"))
        Answer("OK")
        Click(Form.cJoin)
        ' A is joined twice, so the result holds all three 1 s clips.
        Assert.Equal(3, Seconds(Path.Combine(Folder, "joined.mpg")))
        Assert.Equal({"joined.mpg"}, Directory.GetFiles(Folder).Select(Function(F) Path.GetFileName(F)))
        Assert.True(File.Exists(Path.Combine(Trash, "files", Path.GetFileName(B))))
        ' The trashinfo entry records the original path of A.
        Assert.Contains("Path=" & A, File.ReadAllText(Path.Combine(Trash, "info", Path.GetFileName(A) & ".trashinfo")))
        ' The second deletion of A finds nothing and is reported.
        Assert.Contains("Could not find " & A, Seen.Last())
        Form.Close()
    End Sub

End Class
