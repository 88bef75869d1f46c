Imports System.Reflection
Imports System.Threading

''' <summary>
''' Drives the editor as a user would: shows its window, pumps its messages, clicks, drops and
''' answers the modal boxes it opens; makes the clips the tests work on.
''' </summary>
Friend Module Ui

    ''' <summary>
    ''' What each answered box said: its caption and texts.
    ''' </summary>
    Friend Seen As New List(Of String)
    Private Answers As New Queue(Of String())
    Private WithEvents Clicker As New System.Windows.Forms.Timer With {.Interval = 50}

    Function NewFolder() As String
        NewFolder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(NewFolder)
    End Function

    ''' <summary>
    ''' A clip of Seconds with sound, its format by its extension, a key frame every Gop frames.
    ''' </summary>
    Function MakeClip(ByVal Folder As String, ByVal Name As String, ByVal Seconds As Integer, Optional ByVal Size As String = "160x120", Optional ByVal Gop As Integer = 5) As String
        Dim Ext As String = Path.GetExtension(Name)
        Dim Codecs As String = If(Ext = ".wmv", "-c:v wmv2 -c:a wmav2", If(Ext = ".avi", "-c:v mpeg4 -c:a libmp3lame", "-c:v mpeg1video -c:a mp2"))
        MakeClip = Path.Combine(Folder, Name)
        Using P As Process = Process.Start("ffmpeg", "-v error -f lavfi -i testsrc=duration=" & Seconds & ":size=" & Size & ":rate=25 -f lavfi -i sine=duration=" & Seconds & " -g " & Gop & " " & Codecs & " " & MakeClip)
            P.WaitForExit()
        End Using
    End Function

    ''' <summary>
    ''' What a program writes to its standard output; what it complains of, such as xwininfo of a window that closed as it read, stays out of the log.
    ''' </summary>
    Function Output(ByVal Program As String, ByVal Arguments As String) As String
        Dim Start As New ProcessStartInfo(Program, Arguments)
        Start.UseShellExecute = False
        Start.RedirectStandardOutput = True
        Start.RedirectStandardError = True
        Using P As Process = Process.Start(Start)
            Return P.StandardOutput.ReadToEnd().Trim()
        End Using
    End Function

    ''' <summary>
    ''' What ffprobe reads of a file's first video stream, such as "stream=width".
    ''' </summary>
    Function Probe(ByVal File As String, ByVal Entry As String) As String
        Return Output("ffprobe", "-v quiet -count_frames -select_streams v:0 -show_entries " & Entry & " -of csv=p=0 """ & File & """")
    End Function

    ''' <summary>
    ''' How long the video of a file lasts, by its frames (25 a second).
    ''' </summary>
    Function Seconds(ByVal File As String) As Double
        Return Val(Probe(File, "stream=nb_read_frames")) / 25
    End Function

    Function WriteFeed(ByVal Version As String) As String
        WriteFeed = Path.GetTempFileName()
        File.WriteAllText(WriteFeed, "<XML_DIZ_INFO><Program_Info><Program_Version>" & Version & "</Program_Version><Program_Change_Info>Notes of " & Version & "</Program_Change_Info></Program_Info></XML_DIZ_INFO>")
    End Function

    ''' <summary>
    ''' Shows a new main window, its update feed at FeedVersion; UpdateAnswer answers the update
    ''' box. Fresh starts it without the settings of earlier windows. The runner's own first
    ''' argument is opened as a segment list at start, and the box that refuses it is answered.
    ''' </summary>
    Function ShowMain(Optional ByVal FeedVersion As String = "1.0.0", Optional ByVal UpdateAnswer As String = Nothing, Optional ByVal Fresh As Boolean = True) As frmMain
        If Fresh Then
            SaveSetting("Movica", "View", "SelectedTab", "")
            DeleteSetting("Movica")
        End If
        SaveSetting("Movica", "Preferences", "UpdateFeed", WriteFeed(FeedVersion))
        Answers.Clear()
        Seen.Clear()
        ShowMain = New frmMain
        If UpdateAnswer IsNot Nothing Then Answer(UpdateAnswer)
        Answer("OK")
        ShowMain.Show()
        Dim Form As frmMain = ShowMain
        WaitFor(Function() Form.Visible AndAlso Answers.Count = 0)
    End Function

    ''' <summary>
    ''' Opens a file through File > Open and waits until the player has opened it.
    ''' </summary>
    Sub OpenClip(ByVal Form As frmMain, ByVal File As String)
        Answer("Open", File)
        Form.mnuOpen.PerformClick()
        WaitFor(Function() Form.mPlayer.openState = WMPLib.WMPOpenState.wmposMediaOpen)
    End Sub

    ''' <summary>
    ''' Segments, such as "00:01.000-00:02.000", as the list of marks.
    ''' </summary>
    Sub Mark(ByVal Form As frmMain, ByVal ParamArray Segments() As String)
        Form.lvPositions.Items.Clear()
        For Each Segment As String In Segments
            Form.lvPositions.Items.Add(Segment.Split("-"c)(0)).SubItems.Add(Segment.Split("-"c)(1))
        Next
    End Sub

    ''' <summary>
    ''' The next modal box gets Button clicked, after FileName is typed into a file dialog.
    ''' </summary>
    Sub Answer(ByVal Button As String, Optional ByVal FileName As String = Nothing)
        Answers.Enqueue(New String() {Button, FileName})
        Clicker.Start()
    End Sub

    Private Sub Clicker_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Clicker.Tick
        For Each Box As Form In Application.OpenForms.Cast(Of Form).Reverse()
            If Box.Modal AndAlso Box.Visible Then
                Dim Reply() As String = Answers.Dequeue()
                Dim Texts As New List(Of String)
                Dim Message As FieldInfo = Box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                Texts.Add(Box.Text)
                If Message IsNot Nothing Then Texts.Add(CStr(Message.GetValue(Box)))
                For Each C As Control In AllControls(Box)
                    If TypeOf C Is Label OrElse TypeOf C Is TextBox Then Texts.Add(C.Text)
                    If C.GetType() Is GetType(ComboBox) AndAlso Reply(1) IsNot Nothing AndAlso CType(C, ComboBox).DropDownStyle = ComboBoxStyle.DropDown Then C.Text = Reply(1)
                Next
                Seen.Add(String.Join(" | ", Texts))
                ' Clicked once the tick is over, so that a box the click opens is answered too.
                Box.BeginInvoke(New MethodInvoker(AddressOf AllControls(Box).OfType(Of Button).First(Function(B) B.Text = Reply(0)).PerformClick))
                Exit For
            End If
        Next
        If Answers.Count = 0 Then Clicker.Stop()
    End Sub

    Private Function AllControls(ByVal Parent As Control) As List(Of Control)
        AllControls = New List(Of Control)
        For Each C As Control In Parent.Controls
            AllControls.Add(C)
            AllControls.AddRange(Ui.AllControls(C))
        Next
    End Function

    ''' <summary>
    ''' Pumps the window's messages until Condition holds; fails after 30 seconds.
    ''' </summary>
    Sub WaitFor(ByVal Condition As Func(Of Boolean))
        Dim Clock As Stopwatch = Stopwatch.StartNew()
        Do Until Condition()
            If Clock.Elapsed.TotalSeconds > 30 Then Throw New TimeoutException("Waited in vain; boxes seen: " & String.Join(" / ", Seen))
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
    End Sub

    Sub Pause(ByVal Seconds As Double)
        Dim Clock As Stopwatch = Stopwatch.StartNew()
        WaitFor(Function() Clock.Elapsed.TotalSeconds >= Seconds)
    End Sub

    ''' <summary>
    ''' A mouse click on a toolbar button.
    ''' </summary>
    Sub Click(ByVal Button As ToolBarButton)
        Dim Center As Point = Button.Rectangle.Location + New Size(Button.Rectangle.Width \ 2, Button.Rectangle.Height \ 2)
        Invoke(Button.Parent, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, Center.X, Center.Y, 0))
        Invoke(Button.Parent, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, Center.X, Center.Y, 0))
    End Sub

    ''' <summary>
    ''' A key released on Target, with its modifiers in KeyData.
    ''' </summary>
    Sub Key(ByVal Target As Control, ByVal KeyData As Keys, Optional ByVal Press As String = "OnKeyUp")
        Invoke(Target, Press, New KeyEventArgs(KeyData))
    End Sub

    ''' <summary>
    ''' A button of the player's control bar, by its name.
    ''' </summary>
    Function BarButton(ByVal Form As frmMain, ByVal Name As String) As ToolBarButton
        Return Form.MPcontrols.cMute.Parent.Buttons.Cast(Of ToolBarButton).First(Function(B) B.Name = Name)
    End Function

    ''' <summary>
    ''' Files dropped on the window.
    ''' </summary>
    Sub Drop(ByVal Form As frmMain, ByVal ParamArray Files() As String)
        Invoke(Form, "OnDragDrop", New DragEventArgs(New DataObject(DataFormats.FileDrop, Files), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))
    End Sub

    Sub Invoke(ByVal Target As Object, ByVal Method As String, ByVal Args As EventArgs)
        Dim T As Type = Target.GetType()
        Do Until T.GetMethod(Method, BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.DeclaredOnly) IsNot Nothing
            T = T.BaseType
        Loop
        T.GetMethod(Method, BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.DeclaredOnly).Invoke(Target, New Object() {Args})
    End Sub

    Function Rows(ByVal List As ListView) As String
        Return String.Join(" ", List.Items.Cast(Of ListViewItem).Select(Function(I) String.Join("-", I.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(S) S.Text))))
    End Function

End Module
