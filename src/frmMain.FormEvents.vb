' Runs the main window of a video cutting and joining tool: its life cycle, menus, drag and drop,
' keyboard shortcuts and the embedded Windows Media Player control. Marks are rows of lvPositions,
' each holding a start time as text and an optional end time in SubItems(1). FinishTheList closes
' an open last row at the movie's length, and GetSegmentArray turns the rows into Segment arrays
' holding either the marked spans or the gaps between them. Those arrays feed both saving through
' mHandler and preview playback, where PlaySelectedSegments seeks to the first span and Timer_Tick
' polls the position to step from span to span. OpenFile clears mFileLoaded until the player's
' OpenStateChange reports the media open, and the key handlers do nothing before that. Options are
' restored with GetSetting when the form loads and written with SaveSetting when it closes.
Imports AsyncOps
Imports System.Threading
Imports System.IO
Imports AxWMPLib
Imports WMPLib
Imports System.ComponentModel

Partial Public Class frmMain

    Inherits System.Windows.Forms.Form

#Region "Declarations"

#End Region

#Region "Form Events"

    ''' <summary>
    ''' Prepares the controls, restores settings, may close for an update, and otherwise opens a
    ''' mask file named as the first command-line argument.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        DisplayFineControls(False)

        ' The toolbar control is bound to the player and starts at the player's current volume, so
        ' the two agree before any media is opened.
        MPcontrols.Player = mPlayer
        MPcontrols.Volume = mPlayer.settings.volume

        ' The settings are read first, so that closing for an update saves them as they were. The
        ' window closes once Load is over, as Mono fails on one closed within it.
        LoadSettings()
        ' CheckUpdate(True) returns True when the program should close; the menu's
        ' CheckUpdate(False) call ignores the result.
        If Main.CheckUpdate(True) Then
            BeginInvoke(New MethodInvoker(AddressOf Close))
            Exit Sub
        End If

        ' GetCommandLineArgs puts the program path at index 0, so a file argument exists only when
        ' Length is over 1, and only the first one is used.
        Dim Args() As String = Environment.GetCommandLineArgs()
        If Args.Length > 1 Then
            ' Any failure to load the mask is swallowed, so a bad argument leaves the form open
            ' with nothing loaded.
            Try
                LoadMask(Args(1))
            Catch ex As Exception

            End Try
        End If


        ' Thumbnail view is the starting setting for the extended open dialog; it only takes
        ' effect while mnuOpen_Click enables the extender.
        mOpenFileExtender.DialogViewType = cOpenFileDialogExt.DialogViewTypes.Thumbnails

    End Sub

    ''' <summary>
    ''' Restores the options that frmMain_Closing wrote. Each lookup defaults to an empty string, so
    ''' on a first run or with an unknown value the player tab is selected, the check boxes keep
    ''' their designer state and the window keeps its normal state.
    ''' </summary>
    Private Sub LoadSettings()
        ' The stored value is a tab's Name; anything other than the two names tested here falls
        ' back to the player tab.
        Select Case GetSetting("Movica", "View", "SelectedTab", "")
            Case "tabJoin"
                Me.mainTabs.SelectedTab = Me.tabJoin
            Case "tabSplit"
                Me.mainTabs.SelectedTab = Me.tabSplit
            Case Else
                Me.mainTabs.SelectedTab = Me.tabPlayer
        End Select

        If GetSetting("Movica", "Joining", "AutoDetect", "") = "True" Then
            Me.chkAuto.Checked = True
        End If
        If GetSetting("Movica", "Advanced", "ClearTrace", "") = "True" Then
            Me.chkClearTrace.Checked = True
        End If

        If GetSetting("Movica", "View", "DialogView", "") = "Default" Then
            Me.chkDialogView.Checked = False
        End If

        ' Only "Maximized" is acted on; a saved "Normal" or "Minimized" leaves the designer's
        ' state in place.
        If GetSetting("Movica", "View", "WindowState", "") = "Maximized" Then
            Me.WindowState = FormWindowState.Maximized
        End If

    End Sub

    ''' <summary>
    ''' Each check box is written as its Boolean ToString text, "True" or "False", which is what
    ''' LoadSettings compares against.
    ''' </summary>
    Private Sub frmMain_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        SaveSetting("Movica", "Joining", "AutoDetect", Me.chkAuto.Checked.ToString)
        SaveSetting("Movica", "Joining", "AutoDelete", Me.chkDel.Checked.ToString)
        SaveSetting("Movica", "Advanced", "ClearTrace", Me.chkClearTrace.Checked.ToString)
        SaveSetting("Movica", "Player", "Mute", Me.MPcontrols.cMute.Pushed.ToString)
        ' The dialog view is written as "Default" when the box is unchecked, the one value
        ' LoadSettings acts on.
        If chkDialogView.Checked = False Then
            SaveSetting("Movica", "View", "DialogView", "Default")
        Else
            SaveSetting("Movica", "View", "DialogView", "Thumbnails")
        End If
        ' WindowState.ToString gives names such as "Maximized" and "Normal"; LoadSettings restores
        ' only the first.
        SaveSetting("Movica", "View", "WindowState", Me.WindowState.ToString)
        ' The tab's Name is stored, matching the names that LoadSettings tests.
        SaveSetting("Movica", "View", "SelectedTab", Me.mainTabs.SelectedTab.Name)

    End Sub

    ''' <summary>
    ''' Each message is handled by the base form first and then passed to mOpenFileExtender as well,
    ''' so the extender sees the form's whole message stream.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        MyBase.WndProc(m)
        mOpenFileExtender.WndProc(m)
    End Sub

    ''' <summary>
    ''' On the join tab the Open command picks files for joining instead; on any other tab it opens
    ''' one video for the player.
    ''' </summary>
    Private Sub mnuOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOpen.Click
        If Me.mainTabs.SelectedTab Is Me.tabJoin Then
            OpenFilesForJoining()
            Return
        End If

        Me.dlgOpenFile.Filter = "Video Files|*.wmv;*.asf;*.mpg;*.mpeg;*.avi"
        Me.dlgOpenFile.Multiselect = False

        ' The extender is switched off at the end of this handler whatever the dialog result, so
        ' it is active only while this dialog is shown.
        If Me.chkDialogView.Checked = True Then
            Me.mOpenFileExtender.Enabled = True
        End If


        If Me.dlgOpenFile.ShowDialog = Windows.Forms.DialogResult.OK Then
            If Len(Me.dlgOpenFile.FileName) > 0 Then
                OpenFile(Me.dlgOpenFile.FileName)
                ' mMaskFile is cleared after a plain open, so the next media-open event starts a
                ' fresh mark list instead of playing saved marks.
                mMaskFile = False
            End If
        End If

        Me.mOpenFileExtender.Enabled = False
    End Sub

    ''' <summary>
    ''' Opens a media file in the player, or hands a .moviclip file to LoadMask. mFileLoaded stays
    ''' False until mPlayer_OpenStateChange reports the media open, which keeps the key handlers
    ''' idle meanwhile.
    ''' </summary>
    Private Sub OpenFile(ByVal Filename As String, Optional ByVal MaskName As String = "")
        Dim FI As New FileInfo(Filename)
        ' The extension test ignores case, so "a.MoviClip" also goes to LoadMask.
        If UCase$(FI.Extension) = ".MOVICLIP" Then
            LoadMask(Filename)
            Exit Sub
        End If

        mFileLoaded = False
        mInFile = Filename

        mPlayer.URL = mInFile
        ' With file "c:\v\clip.mpg" and MaskName "cut1" the title becomes "Movica - [clip.mpg :
        ' cut1]"; without a mask name it becomes "Movica - [clip.mpg]".
        Me.Text = "Movica - [" & FI.Name
        If Len(MaskName) > 0 Then
            Me.Text = Me.Text & " : " & MaskName
        End If
        Me.Text = Me.Text & "]"
        Me.tFile2Split.Text = Trim(FI.Name)

        Me.mainTabs.SelectedTab = Me.tabPlayer


        ' The handler is chosen from the extension with its dot, e.g. ".avi", and the editor
        ' options are refreshed after it is created.
        Me.CreateHandler(FI.Extension)
        UpdateEditorOptions()

    End Sub

    ''' <summary>
    ''' Does nothing before a file has created mHandler; otherwise the handler writes its info and
    ''' the trace tab is shown.
    ''' </summary>
    Private Sub mnuInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuInfo.Click
        If Not IsNothing(mHandler) Then
            mHandler.ShowInfo()
            Me.mainTabs.SelectedTab = Me.tabTrace
        End If
    End Sub

    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
        If MsgBox("Are you sure you want to close the application?", MsgBoxStyle.YesNo, "Exit ?") = MsgBoxResult.Yes Then
            Close()
        End If
    End Sub

    Private Sub mnuSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSave.Click
        SaveOutput()
    End Sub

    Private Sub mnuSaveX_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSaveX.Click
        SaveOutput(AbstractMediaHandler.Mode.DeleteSelected)
    End Sub

    ''' <summary>
    ''' Writes the current marks to a new file through mHandler. Mode picks what is kept:
    ''' SaveSelected keeps the marked spans, DeleteSelected keeps the gaps between them.
    ''' </summary>
    Private Overloads Sub SaveOutput(Optional ByVal Mode As AbstractMediaHandler.Mode = AbstractMediaHandler.Mode.SaveSelected)
        ' FinishTheList returns False when there are no marks, which ends the save before any
        ' dialog appears; otherwise it closes an open last row and pauses playback.
        If Not FinishTheList() Then
            Exit Sub
        End If

        UpdateHandlerOptions()

        Me.dlgSaveFile.InitialDirectory = Me.dlgOpenFile.InitialDirectory
        Me.dlgSaveFile.DefaultExt = mHandler.Extension(False)
        Me.dlgSaveFile.FileName = ""
        ' The filter pairs the handler's Extension(True) text with a "*" pattern on
        ' Extension(False), so only files of the handler's own type are listed.
        Me.dlgSaveFile.Filter = mHandler.Extension(True) & " |*" & mHandler.Extension(False)

        If Me.dlgSaveFile.ShowDialog = Windows.Forms.DialogResult.OK Then
            Dim OutFile As String

            OutFile = Me.dlgSaveFile.FileName
            ' Only an exact string match with the handler's input path is rejected.
            If OutFile = mHandler.InputFile Then
                MsgBox("Output cannot be the same as the input file")
                Exit Sub
            End If

            If Len(OutFile) > 0 Then
                Me.mainTabs.SelectedTab = Me.tabTrace
                Me.statMain.Text = "Saving output..."

                If Me.chkClearTrace.Checked Then
                    Me.rtfTrace.Clear()
                End If

                Try
                    Dim s() As Segment
                    s = GetSegmentArray(Mode)
                    ' GetSegmentArray has already turned DeleteSelected into the spans to keep, so
                    ' the handler is always asked to save those spans with SaveSelected.
                    If mHandler.Save(OutFile, s, AbstractMediaHandler.Mode.SaveSelected) Then
                        UpdateRTF("Success !!" & vbNewLine & vbNewLine, MessageType.Success)
                        ShowProcessStat(MessageType.Success)
                    Else
                        UpdateRTF(vbNewLine & "Conversion Failed !!" & vbNewLine & vbNewLine, MessageType.Failure)
                        ShowProcessStat(MessageType.Failure)
                    End If
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try

                Me.statMain.Text = "Done !"

            End If
        End If
    End Sub

    ''' <summary>
    ''' Turns the lvPositions rows into Segment start and finish times in seconds, or returns
    ''' Nothing for an empty list. A row's Text is the start and SubItems(1) the end, both in the
    ''' form that MinToSec reads.
    ''' </summary>
    Private Function GetSegmentArray(ByVal Mode As AbstractMediaHandler.Mode) As Segment()
        If lvPositions.Items.Count = 0 Then
            Return Nothing
        End If
        ' An open last row counts as ended at the movie's length, as File > Save ends it.
        FinishTheList()

        Dim Segments(lvPositions.Items.Count - 1) As Segment
        Dim i As Integer
        Dim iOffset As Integer

        Select Case Mode
            ' DeleteSelected returns the gaps around the marks. With marks 10–20 and 30–40 in a 60
            ' s movie, the first mark starts after 0, so the array gets three slots and 0–10 goes
            ' first. The loop adds 20–30, and since the last end of 40 is not the length, 40–60
            ' fills the last slot.
            Case AbstractMediaHandler.Mode.DeleteSelected
                iOffset = 1
                ' A leading gap exists only when the first mark starts after 0. Then the array
                ' grows by one slot and iOffset becomes 0, so loop slot i maps to index i. Otherwise
                ' iOffset stays 1 and slot i maps to index i-1.
                If MinToSec(Me.lvPositions.Items(0).Text) > 0 Then
                    ReDim Segments(lvPositions.Items.Count)
                    Segments(0) = New Segment
                    Segments(0).Start = 0
                    Segments(0).Finish = MinToSec(Me.lvPositions.Items(0).Text)
                    iOffset = 0
                End If

                ' When this loop ends, i equals Items.Count, so Items(i - 1) below is the last row
                ' and i - iOffset is the slot after the last gap written.
                For i = 1 To lvPositions.Items.Count - 1
                    Segments(i - iOffset) = New Segment
                    Segments(i - iOffset).Start = MinToSec(Me.lvPositions.Items(i - 1).SubItems(1).Text)
                    Segments(i - iOffset).Finish = MinToSec(Me.lvPositions.Items(i).Text)
                Next

                ' The last end is compared as text with the length in the same rounded SecToMin
                ' form that FinishTheList writes. With marks 0–20 and 30–60 in a 60 s movie,
                ' iOffset is 1 and the loop writes 20–30 into slot 0. Then i is 2, the end
                ' matches, and ReDim Preserve to 0 leaves one slot. A single mark of 0–60 trims to
                ' -1, which gives an empty array.
                If Me.lvPositions.Items(i - 1).SubItems(1).Text = SecToMin(Math.Round(Me.mPlayer.currentMedia.duration, 3)) Then
                    ReDim Preserve Segments(i - iOffset - 1)
                Else
                    Segments(i - iOffset) = New Segment
                    Segments(i - iOffset).Start = MinToSec(Me.lvPositions.Items(i - 1).SubItems(1).Text)
                    Segments(i - iOffset).Finish = Math.Round(Me.mPlayer.currentMedia.duration, 3)
                End If

            ' SaveSelected copies the rows one to one: row i gives slot i.
            Case AbstractMediaHandler.Mode.SaveSelected
                For i = 0 To lvPositions.Items.Count - 1
                    Segments(i) = New Segment
                    Segments(i).Start = MinToSec(Me.lvPositions.Items(i).Text)
                    Segments(i).Finish = MinToSec(Me.lvPositions.Items(i).SubItems(1).Text)
                Next
        End Select


        Return Segments
    End Function

    ''' <summary>
    ''' Gives an open last row an end at the movie's length, then pauses the player. It returns True
    ''' when there is at least one row; with none it does neither step and the function's default
    ''' False is returned.
    ''' </summary>
    Private Function FinishTheList() As Boolean
        Dim n As Integer
        Dim eTime As String

        n = Me.lvPositions.Items.Count - 1
        If n >= 0 Then

            If lvPositions.Items(n).SubItems.Count = 1 Then
                'the last entry had not been ended
                'End it now
                eTime = SecToMin(Math.Round(Me.mPlayer.currentMedia.duration, 3))
                lvPositions.Items(n).SubItems.Add(eTime)
            End If

            Me.mPlayer.Ctlcontrols.pause()

            Return True
        End If
    End Function

    Private Sub mnuHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelp.Click
        ShowHelp()
    End Sub

    Public Sub ShowHelp()
        ' The help file is given by name alone, with no folder.
        Help.ShowHelp(Me, "Movica.chm")

    End Sub

    Private Sub MenuItem6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem6.Click
        Dim f As New frmAbout
        f.ShowNormal()
        f = Nothing
    End Sub

    Private Sub mnuCheckUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCheckUpdate.Click
        Main.CheckUpdate(False)
    End Sub

    ''' <summary>
    ''' One handler serves both play commands, and sender tells them apart.
    ''' </summary>
    Private Sub mnuPlaySel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPlaySel.Click, mnuPlayUns.Click
        If Me.lvPositions.Items.Count = 0 Then
            Exit Sub
        End If

        If sender Is Me.mnuPlaySel Then
            PlayAllSelected()
        Else
            PlayAllNotSelected()
        End If

    End Sub

    ''' <summary>
    ''' Plays the marked spans in list order.
    ''' </summary>
    Private Sub PlayAllSelected()
        If Me.lvPositions.Items.Count = 0 Then
            Exit Sub
        End If

        mPlaySegments = GetSegmentArray(AbstractMediaHandler.Mode.SaveSelected)
        PlaySelectedSegments()
    End Sub

    ''' <summary>
    ''' Plays only the parts of the movie that lie between marks.
    ''' </summary>
    Private Sub PlayAllNotSelected()
        If Me.lvPositions.Items.Count = 0 Then
            Exit Sub
        End If

        mPlaySegments = GetSegmentArray(AbstractMediaHandler.Mode.DeleteSelected)
        ' Marks that cover the whole movie leave no unmarked part to play.
        If mPlaySegments.Length = 0 Then Exit Sub
        PlaySelectedSegments()
    End Sub

    ''' <summary>
    ''' Starts segment playback. The flag, index and Timer are set before seeking, and Timer_Tick
    ''' then moves from span to span. mPlaySegments must hold at least one segment, because index 0
    ''' is read here.
    ''' </summary>
    Private Sub PlaySelectedSegments()
        mPlaySelected = True
        mPlaySelIndex = 0
        Me.Timer.Enabled = True

        mPlayer.Ctlcontrols.currentPosition = mPlaySegments(0).Start
        mPlayer.Ctlcontrols.play()
    End Sub

    Private Sub mnuTestSeg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuTestSeg.Click
        TestSegment()
    End Sub

    ''' <summary>
    ''' Previews only the rows selected in lvPositions, in SelectedItems order, rather than the
    ''' whole list.
    ''' </summary>
    Private Sub TestSegment()
        Dim i As Integer
        If Me.lvPositions.Items.Count = 0 Then
            Exit Sub
        End If

        With Me.lvPositions.SelectedItems

            If .Count = 0 Then
                Exit Sub
            End If

            ' Only the selected rows are played; FinishTheList gives the last row its end
            ' sub-item.
            FinishTheList()
            ReDim mPlaySegments(.Count - 1)
            For i = 0 To .Count - 1
                mPlaySegments(i) = New Segment
                mPlaySegments(i).Start = MinToSec(.Item(i).Text)
                mPlaySegments(i).Finish = MinToSec(.Item(i).SubItems(1).Text)
            Next
        End With
        PlaySelectedSegments()
    End Sub

    ''' <summary>
    ''' Polls the player while segments play. When the position reaches the current segment's
    ''' finish, it jumps to the next start; after the last segment it restarts from the first when
    ''' repeat is on, or else stops and turns itself off. With segments 0–10 and 20–30, the first
    ''' tick that sees 10 or more seeks to 20, and one that sees 30 or more stops or seeks back to
    ''' 0.
    ''' </summary>
    Private Sub Timer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer.Tick
        If mPlaySelected Then
            If mPlayer.Ctlcontrols.currentPosition >= mPlaySegments(mPlaySelIndex).Finish Then
                If UBound(mPlaySegments) > mPlaySelIndex Then
                    mPlaySelIndex = mPlaySelIndex + 1
                    mPlayer.Ctlcontrols.currentPosition = mPlaySegments(mPlaySelIndex).Start
                ElseIf mRepeatPlay Then
                    mPlaySelIndex = 0
                    mPlayer.Ctlcontrols.currentPosition = mPlaySegments(mPlaySelIndex).Start
                Else
                    ' Stopping also raises PlayStateChange with the stopped state, whose handler
                    ' clears the same flag and the Timer.
                    mPlayer.Ctlcontrols.stop()
                    mPlaySelected = False
                    Me.Timer.Enabled = False
                End If
            End If
        Else
            ' A tick with no segment playback in progress only turns the Timer off.
            Me.Timer.Enabled = False
        End If
    End Sub

    Private Sub mnuLoop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuLoop.Click
        ToggleRepeatPlay()
    End Sub

    ''' <summary>
    ''' mnuLoop.Checked is the state that is read. mRepeatPlay, the menu check and the cLoop button
    ''' are set together, so they stay in step.
    ''' </summary>
    Private Sub ToggleRepeatPlay()
        If mnuLoop.Checked Then
            mRepeatPlay = False
            mnuLoop.Checked = False
            cLoop.Pushed = False
        Else
            mRepeatPlay = True
            mnuLoop.Checked = True
            cLoop.Pushed = True
        End If
    End Sub

    Private Sub mnuFullscreen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFullscreen.Click
        mPlayer.fullScreen = True
    End Sub

    ''' <summary>
    ''' Dispatches the toolbar buttons by their control name; names not listed are ignored.
    ''' </summary>
    Private Sub Mpcontrols_ButtonPress(ByVal Name As String) Handles MPcontrols.ButtonPress
        Select Case Name
            Case "cStop"
                mPlayer.Ctlcontrols.stop()
                ' Turning off the Timer ends segment stepping together with playback.
                Me.Timer.Enabled = False
            Case "cPlay"
                If mPlayer.playState = WMPPlayState.wmppsPlaying Then
                    mPlayer.Ctlcontrols.pause()
                Else
                    mPlayer.Ctlcontrols.play()
                End If
                mPlayer.Focus()
            Case "cBegin"
                mPlayer.Ctlcontrols.currentPosition = 0
            Case "cFRev"
                ToggleFastReverse()
            Case "cFFwd"
                ToggleFastForward()
            Case "cEnd"
                ' The player is paused first and then moved to the media duration, so it rests at
                ' the end.
                mPlayer.Ctlcontrols.pause()
                mPlayer.Ctlcontrols.currentPosition = mPlayer.currentMedia.duration
            Case "cSelStrt"
                StartSelection()
            Case "cSelEnd"
                EndSelection()
            Case "cMute"
                ' Only the flag is stored here; it is applied to the player when media opens and
                ' on each volume change.
                mPlayMuted = MPcontrols.Mute
        End Select
    End Sub

    ''' <summary>
    ''' Each volume change also reapplies the stored mute flag to the player.
    ''' </summary>
    Private Sub Mpcontrols_VolumeChanged(ByVal Value As Integer) Handles MPcontrols.VolumeChanged
        mPlayer.settings.volume = Value
        mPlayer.settings.mute = mPlayMuted
    End Sub

    ''' <summary>
    ''' The slider sends a position in seconds. When the player is paused, a play followed at once
    ''' by a pause leaves it paused at the new position.
    ''' </summary>
    Private Sub Mpcontrols_SliderMoved(ByVal Start As Double) Handles MPcontrols.SliderMoved
        mPlayer.Ctlcontrols.currentPosition = Start
        If mPlayer.playState = WMPPlayState.wmppsPaused Then
            mPlayer.Ctlcontrols.play()
            mPlayer.Ctlcontrols.pause()
        End If
    End Sub

    ''' <summary>
    ''' Only file-list drags are accepted, and they are shown as a copy.
    ''' </summary>
    Private Sub frmMain_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' A single dropped file is opened at once. Several files fill the join list with the supported
    ''' ones: with more than one the join tab is shown, with exactly one it is opened like a single
    ''' drop, and with none the list is emptied and a status message is shown.
    ''' </summary>
    Private Sub frmMain_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop
        Dim myFiles As Array
        Dim filename As String
        Dim i As Integer
        Dim cnt As Integer
        Dim s As String

        ' The dropped paths are read through the general Array type, so GetValue and
        ' Convert.ToString are used to reach each one.
        myFiles = e.Data.GetData(DataFormats.FileDrop)
        If myFiles.GetLength(0) = 1 Then
            filename = Convert.ToString(myFiles.GetValue(0))
            Try
                'accept only clip files
                If isValidExtension(filename, ".mpg") Then
                    OpenFile(filename)
                End If
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Invalid file format")
            End Try
        Else
            Me.lvFiles.Items.Clear()
            For i = 0 To UBound(myFiles)
                filename = Convert.ToString(myFiles.GetValue(i))
                ' An unsupported file shows a message for that file only, and the loop carries on
                ' with the rest.
                Try
                    'accept only clip files
                    If isValidExtension(filename, ".mpg") Then
                        Me.lvFiles.Items.Add(filename)
                        cnt += 1
                        s = filename
                    End If
                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Invalid file format")
                End Try
            Next

            If cnt > 1 Then
                Me.mainTabs.SelectedTab = Me.tabJoin
            ElseIf cnt = 1 Then
                mMaskFile = False
                OpenFile(s)
            Else
                lvFiles.Items.Clear()
                Me.statMain.Text = "No files could be opened !"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True for a supported extension and throws ArgumentException otherwise, so it never
    ''' returns False; callers catch the exception to show its message. The check ignores case, and
    ''' as a side effect it sets mMaskFile to True only for .moviclip.
    ''' </summary>
    Private Function isValidExtension(ByVal Filename As String, Optional ByVal TestExt As String = ".mpg") As Boolean
        Dim fi As New FileInfo(Filename)
        Dim ext As String
        Dim ValidExts() As String
        Dim i As Integer

        ext = LCase$(fi.Extension)
        ValidExts = Split(".mpg|.wmv|.asf|.mpeg|.avi|.moviclip", "|")

        mMaskFile = ext = ".moviclip"

        For i = 0 To UBound(ValidExts)
            If ext = ValidExts(i) Then
                Return True
            End If
        Next i
        Throw New ArgumentException("Error in reading file " & Filename & vbNewLine & vbNewLine & "Files with extension '" & ext & "' are not supported" & vbNewLine & "Only .avi, .wmv, .asf, .mpg, .mpeg and .moviclip files are allowed")
    End Function

    ''' <summary>
    ''' Form-level shortcuts that work only once media has opened. Home and End start and end a
    ''' span, Ctrl+Delete removes the last row, and Space toggles pause.
    ''' </summary>
    Private Sub frmMain_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        If Not mFileLoaded Then
            Exit Sub
        End If

        Select Case e.KeyCode
            Case Keys.Home
                StartSelection()
            Case Keys.End
                EndSelection()
            Case Keys.Delete
                If e.Control Then
                    If lvPositions.Items.Count = 0 Then
                        Exit Sub
                    End If
                    ' Only the last row is removed, whichever rows are selected.
                    lvPositions.Items.RemoveAt(lvPositions.Items.Count - 1)
                End If
            Case Keys.Space
                If mPlayer.playState <> WMPPlayState.wmppsPaused Then
                    mPlayer.Ctlcontrols.pause()
                Else
                    mPlayer.Ctlcontrols.play()
                End If
                mPlayer.Focus()
            Case Keys.Left
                ' Ctrl+Left and Ctrl+Right move the position by 2, and currentPosition is measured
                ' in seconds.
                If e.Control Then
                    'go to the preceding frame
                    mPlayer.Ctlcontrols.currentPosition -= 2


                End If
            Case Keys.Right
                If e.Control Then
                    'go to the next frame
                    mPlayer.Ctlcontrols.currentPosition += 2
                End If
            Case Keys.Up
                If e.Control Then
                    'fast forward
                    ToggleFastForward()
                ElseIf e.Alt Then
                    ' Alt+Up and Alt+Down change FineResolution by 0.01 when exactly one row is
                    ' selected. A step that would pass Maximum or Minimum is dropped and leaves
                    ' the value unchanged.
                    If lvPositions.SelectedItems.Count = 1 Then
                        ' CHANGE POSITION OF SELECTED ITEM
                        With Me.FineResolution
                            Dim v As Single = .Value
                            v += 0.01F
                            If v <= .Maximum Then
                                .Value = v
                            End If
                        End With
                    End If

                Else
                    ' Plain Up and Down change the volume by 5 only while playing. MPcontrols is
                    ' then set from the player's resulting volume, so both show the same value.
                    If Me.mPlayer.playState = WMPPlayState.wmppsPlaying Then
                        mPlayer.settings.volume += 5
                        MPcontrols.Volume = mPlayer.settings.volume
                    End If
                End If
            Case Keys.Down
                If e.Control Then
                    'fast reverse
                    ToggleFastReverse()
                ElseIf e.Alt Then
                    If lvPositions.SelectedItems.Count = 1 Then
                        ' CHANGE POSITION OF SELECTED ITEM
                        With Me.FineResolution
                            Dim v As Single = .Value
                            v -= 0.01F
                            If v >= .Minimum Then
                                .Value = v
                            End If
                        End With
                    End If

                Else
                    If Me.mPlayer.playState = WMPPlayState.wmppsPlaying Then
                        mPlayer.settings.volume -= 5
                        MPcontrols.Volume = mPlayer.settings.volume
                    End If
                End If
            Case Keys.Enter
                If e.Alt Then
                    mPlayer.fullScreen = True
                End If

        End Select
    End Sub

    '*********************************************************************************
    'PLAYER CONTROL EVENTS
    '*********************************************************************************
    Private Sub mPlayer_OpenStateChange(ByVal sender As Object, ByVal e As _WMPOCXEvents_OpenStateChangeEvent) Handles mPlayer.OpenStateChange
        ' On media open, the length is shown, mFileLoaded is set so the key handlers work, and the
        ' stored mute flag is applied.
        Select Case mPlayer.openState
            Case WMPOpenState.wmposMediaOpen
                Me.statMain.Text = "Media file opened"
                Me.statDur.Text = SecToMin(mPlayer.currentMedia.duration)
                Me.mPlayer.Focus()
                mFileLoaded = True
                mPlayer.settings.mute = Me.mPlayMuted

                'keyboard control
                mItems = New ListViewItem(0) {}
                ' SetToolbarMode(True) is called only in the media-open case; every other open
                ' state passes False.
                MPcontrols.SetToolbarMode(True)

                ' For a plain file, the mark list is cleared and a Home key press is passed to
                ' mPlayer_KeyUpEvent, which calls StartSelection to begin a new open row. For a
                ' mask file, the loaded marks are kept and played.
                If Not mMaskFile Then
                    Dim ev As AxWMPLib._WMPOCXEvents_KeyUpEvent
                    Me.lvPositions.Items.Clear()

                    ev = New _WMPOCXEvents_KeyUpEvent(CShort(Keys.Home), 0)
                    mPlayer_KeyUpEvent(mPlayer, ev)
                Else
                    'selection was done already so jump ahead and play them
                    PlayAllSelected()
                End If

                ' Media that opens while another tab is shown is stopped at once.
                If Not mainTabs.SelectedTab Is Me.tabPlayer Then
                    mPlayer.Ctlcontrols.stop()
                End If

            Case WMPOpenState.wmposMediaChanging
                Me.statMain.Text = "Changing media file"
                MPcontrols.SetToolbarMode(False)
            Case Else
                MPcontrols.SetToolbarMode(False)
        End Select

    End Sub

    ''' <summary>
    ''' Handles shortcuts raised by the player control itself, in the same way as frmMain_KeyUp but
    ''' without the Alt branches. nShiftState holds modifier bits, and 2 is Ctrl alone, so Ctrl
    ''' pressed together with Shift or Alt does not match.
    ''' </summary>
    Private Sub mPlayer_KeyUpEvent(ByVal sender As Object, ByVal e As _WMPOCXEvents_KeyUpEvent) Handles mPlayer.KeyUpEvent
        If Not mFileLoaded Then
            Exit Sub
        End If

        Select Case e.nKeyCode
            Case Keys.Home
                StartSelection()
            Case Keys.End
                EndSelection()
            Case Keys.Delete
                'if ctrl is pressed also
                If e.nShiftState = 2 Then
                    If lvPositions.Items.Count = 0 Then
                        Exit Sub
                    End If
                    lvPositions.Items.RemoveAt(lvPositions.Items.Count - 1)
                End If
            Case Keys.Space
                'play/pause video
                If mPlayer.playState <> WMPPlayState.wmppsPaused Then
                    mPlayer.Ctlcontrols.pause()
                Else
                    mPlayer.Ctlcontrols.play()
                End If
            Case Keys.Left
                'go to the preceding frame
                If e.nShiftState = 2 Then
                    With mPlayer.Ctlcontrols
                        .currentPosition -= 2
                    End With
                End If
            Case Keys.Right
                'go to the next frame
                If e.nShiftState = 2 Then
                    With mPlayer.Ctlcontrols
                        .currentPosition += 2
                    End With
                End If
            Case Keys.Up
                If e.nShiftState = 2 Then
                    'fast forward
                    ToggleFastForward()
                Else
                    If mPlayer.playState = WMPPlayState.wmppsPlaying Then
                        mPlayer.settings.volume += 5
                        MPcontrols.Volume = mPlayer.settings.volume
                    End If
                End If
            Case Keys.Down
                If e.nShiftState = 2 Then
                    'fast reverse
                    ToggleFastReverse()
                Else
                    If mPlayer.playState = WMPPlayState.wmppsPlaying Then
                        mPlayer.settings.volume -= 5
                        MPcontrols.Volume = mPlayer.settings.volume
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' On a stop, fast forward and reverse are cleared and the rate is reset to 1. FinishTheList
    ''' then closes an open last row at the movie's length, focus goes to the mark list, and segment
    ''' playback ends.
    ''' </summary>
    Private Sub mPlayer_PlayStateChange(ByVal sender As Object, ByVal e As _WMPOCXEvents_PlayStateChangeEvent) Handles mPlayer.PlayStateChange
        With Me.mPlayer
            Select Case .playState
                Case WMPPlayState.wmppsStopped
                    mFFwd = False
                    mFRev = False
                    .settings.rate = 1
                    FinishTheList()
                    Me.lvPositions.Select()
                    mPlaySelected = False
                    Me.Timer.Enabled = False
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Shows the failing media's source URL with the error code in hexadecimal and its description.
    ''' </summary>
    Private Sub mPlayer_MediaError(ByVal sender As Object, ByVal e As _WMPOCXEvents_MediaErrorEvent) Handles mPlayer.MediaError
        Dim pMediaObject As WMPLib.IWMPMedia2
        Dim pErrorItem As WMPLib.IWMPErrorItem
        Dim desc As String
        Dim s As String

        pMediaObject = CType(e.pMediaObject, WMPLib.IWMPMedia2)
        pErrorItem = pMediaObject.Error

        desc = pErrorItem.errorDescription

        s = "Error " & pErrorItem.errorCode.ToString("X") & " in " & pMediaObject.sourceURL & vbNewLine & desc
        MessageBox.Show(s, "Player Error")
    End Sub

    ''' <summary>
    ''' Lays out the window for each tab index. Only index 0 shows the 140-pixel segment panel and,
    ''' when Safe2ShowTuner allows, the fine controls; every other index hides both.
    ''' </summary>
    Private Sub mainTabs_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mainTabs.SelectedIndexChanged
        Select Case Me.mainTabs.SelectedIndex
            Case 0
                Me.panSegments.Width = 140
                If Me.Safe2ShowTuner() Then
                    Me.DisplayFineControls(True)
                End If

            Case 1
                Me.panSegments.Width = 0
                Me.DisplayFineControls(False)
            Case 2
                Me.panSegments.Width = 0
                ' The first column of lvFiles is widened to the list's full width.
                Me.lvFiles.Columns(0).Width = Me.lvFiles.Width
                Me.DisplayFineControls(False)
            Case 3
                ' Index 3 also pauses the player.
                Me.mPlayer.Ctlcontrols.pause()
                Me.panSegments.Width = 0
                Me.DisplayFineControls(False)
            Case 4
                Me.panSegments.Width = 0
                Me.DisplayFineControls(False)
        End Select

    End Sub
    '*********************************************************************************

#End Region


End Class
