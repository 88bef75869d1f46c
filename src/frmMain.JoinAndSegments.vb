' Joins a list of video files, edits cut segments in a position list, and splits a loaded file,
' all through the shared mHandler object that CreateHandler picks from a file extension. For a
' join, the toolbar fills lvFiles from an open dialog, optionally adds sibling files with the same
' name stem, and lets the user reorder them. The handler is then built from the first file's
' extension, the option checkboxes are pushed into it, and the paths are passed to Join in list
' order. lvPositions rows hold a start text and an optional end subitem in mm:ss.fff form;
' StartSelection and EndSelection write them from the player position. The arrow keys and fine
' buttons nudge them through DoFrameAdjustment, which needs lvSelectionInit to have loaded
' mSelStrt and mSelStop first. Copy and paste share the mItems array, and cSplit_Click checks the
' chosen split mode before calling one of mHandler's Split overloads.
Imports AxWMPLib
Imports WMPLib
Imports System.Threading
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions


Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Dispatches on the Tag string of the clicked button; a tag not listed in the Select Case does
    ''' nothing.
    ''' </summary>
    Private Sub tbJoin_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tbJoin.ButtonClick
        Dim i As Integer, ii As Integer
        Dim iArr() As String
        Dim ipath As String
        Dim itm As ListViewItem
        Dim FileSar() As String
        Dim FileInfo As System.IO.FileInfo

        Select Case CStr(e.Button.Tag)
            Case "Open"
                OpenFilesForJoining()
            Case "Join"
                If lvFiles.Items.Count = 0 Then Exit Sub

                ' The handler is chosen from the extension of the first list item only; the other
                ' files' extensions are not checked here.
                FileInfo = New System.IO.FileInfo(lvFiles.Items(0).Text)
                ' CreateHandler shows a message and clears mHandler when the extension is
                ' unsupported, so nothing after this may run in that case.
                If CreateHandler(FileInfo.Extension) = False Then Exit Sub
                ' Options must be pushed after CreateHandler, because each call builds a new
                ' handler object that starts without them.
                UpdateHandlerOptions()

                With dlgSaveFile
                    .InitialDirectory = dlgOpenFile.InitialDirectory
                    .DefaultExt = mHandler.Extension(False)
                    .FileName = ""
                    ' The handler supplies both parts of the filter: Extension(True) is the
                    ' description and Extension(False) is the pattern suffix, so a handler
                    ' returning ".wmv" gives the pattern "*.wmv".
                    .Filter = mHandler.Extension(True) & " " & "|*" & mHandler.Extension(False)
                    If .ShowDialog() = DialogResult.OK Then
                        ipath = .FileName
                        With lvFiles
                            ' The paths are copied in display order, and that order is the join
                            ' order handed to mHandler.Join.
                            ReDim iArr(.Items.Count - 1)

                            For i = 0 To .Items.Count - 1
                                iArr(i) = .Items(i).Text
                            Next

                            statMain.Text = "Joining " & CStr(.Items.Count) & " files. Please wait..."
                            mainTabs.SelectedTab = tabTrace
                            rtfTrace.SelectedText = vbCrLf
                            If chkClearTrace.Checked Then rtfTrace.Clear()

                            ' Join takes the ordered input paths and the output path and reports
                            ' success as a Boolean.
                            If mHandler.Join(iArr, ipath) = True Then
                                UpdateRTF(vbCrLf & "Success!!" & vbCrLf, MessageType.Success)
                                ShowProcessStat(MessageType.Success)

                                'delete files 
                                If chkDel.Checked Then
                                    ' Inputs go to the Recycle Bin only after a successful join.
                                    ' The indices match iArr because the list is not changed
                                    ' between the copy and this loop.
                                    For i = 0 To lvFiles.Items.Count - 1
                                        TrashFile(iArr(i))
                                    Next
                                End If
                            Else
                                UpdateRTF(vbCrLf & "Joining Failed !!" & vbCrLf, MessageType.Failure)
                                ShowProcessStat(MessageType.Failure)
                            End If

                            statMain.Text = "Done!!"
                        End With
                    End If 'input file selected?
                End With 'dlgSaveFile

            Case "Remove"
                If lvFiles.Items.Count = 0 Then Exit Sub
                For Each itm In lvFiles.SelectedItems
                    lvFiles.Items.Remove(itm)
                Next

            Case "Sort"
                With lvFiles
                    ' Sorts by the full path text, not by numeric value, so "clip10.wmv" lands
                    ' before "clip2.wmv". On an empty list the array has no elements and nothing
                    ' is re-added.
                    ReDim FileSar(.Items.Count - 1)
                    For i = 0 To .Items.Count - 1
                        FileSar(i) = .Items(i).Text
                    Next
                    System.Array.Sort(FileSar)
                    .Items.Clear()
                    For ii = 0 To UBound(FileSar)
                        .Items.Add(FileSar(ii))
                    Next
                End With

            Case "Clear"
                lvFiles.Items.Clear()

            Case "Up"
                If lvFiles.Items.Count = 0 Then Exit Sub
                If lvFiles.SelectedItems.Count = 0 Then Exit Sub

                ' Moving needs at least one selected row; both Up and Dn bail out otherwise.
                MoveItemsUp(lvFiles)

            Case "Dn"
                If lvFiles.Items.Count = 0 Then Exit Sub
                If lvFiles.SelectedItems.Count = 0 Then Exit Sub

                MoveItemsDn(lvFiles)

            Case "Info"
                With lvFiles
                    If .Items.Count = 0 Then Exit Sub
                    ' Info picks the handler from the first item but reports on the selected
                    ' files, or on every file when none is selected.
                    FileInfo = New System.IO.FileInfo(lvFiles.Items(0).Text)
                    If CreateHandler(FileInfo.Extension) = False Then Exit Sub

                    mainTabs.SelectedTab = tabTrace
                    mHandler.ShowInfo(GetSelectedFilenames)
                End With 'lvFiles

        End Select
    End Sub

    ''' <summary>
    ''' Sets all seven join toolbar buttons to the same enabled state.
    ''' </summary>
    Private Sub UpdateToolbar(ByVal Enable As Boolean)
        If Enable Then
            cSort.Enabled = True
            cRemove.Enabled = True
            cClear.Enabled = True
            cJoin.Enabled = True
            cUp.Enabled = True
            cDn.Enabled = True
            cInfo.Enabled = True
        Else
            cSort.Enabled = False
            cRemove.Enabled = False
            cClear.Enabled = False
            cJoin.Enabled = False
            cUp.Enabled = False
            cDn.Enabled = False
            cInfo.Enabled = False
        End If

    End Sub

    Private Sub OpenFilesForJoining()
        Dim i As Integer, ii As Integer
        Dim iArr() As String

        With dlgOpenFile
            ' Only these four extensions are offered, although CreateHandler also accepts others.
            .Filter = "Video Files|*.wmv;*.asf;*.mpg;*.mpeg"
            .Multiselect = True
            If chkDialogView.Checked = True Then
                mOpenFileExtender.Enabled = True
            End If
            If .ShowDialog() = DialogResult.OK Then
                If Len(.FileName) > 0 Then
                    '.FileNames may not be used to get filename in singleselect mode, contains the directory in multi select mode too
                    If .FileNames.Length > 1 Then
                        ' In multi-select mode, paths that no longer exist on disk are skipped
                        ' without a message.
                        For i = 0 To .FileNames.GetUpperBound(0)
                            If System.IO.File.Exists(.FileNames(i)) Then
                                lvFiles.Items.Add(.FileNames(i))
                            End If
                        Next
                    Else 'user selected only a single file
                        If System.IO.File.Exists(.FileName) Then
                            lvFiles.Items.Add(.FileName)
                            ' With auto-find on, a single chosen file is followed by the files
                            ' FindLikeFiles returns, in the order it returns them.
                            If chkAuto.Checked Then
                                ' FindLikeFiles returns Nothing when it finds no other file, so
                                ' the result is tested before looping.
                                iArr = FindLikeFiles(.FileName)
                                If IsNothing(iArr) = False Then
                                    For ii = 0 To UBound(iArr)
                                        lvFiles.Items.Add(iArr(ii))
                                    Next
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            mOpenFileExtender.Enabled = False
        End With 'dlgOpenFile

    End Sub

    '----
    Private Function GetSelectedFilenames() As String()
        ' Returns the text of the selected rows, or of every row when nothing is selected. An
        ' empty list gives a zero-length array, not Nothing.
        Dim sArr() As String
        Dim i As Integer

        With lvFiles
            If .SelectedItems.Count = 0 Then
                'nothing selected, get names of all items
                ReDim sArr(.Items.Count - 1)
                For i = 0 To sArr.Length - 1
                    sArr(i) = .Items(i).Text
                Next
            Else
                'get names of only selected items
                ReDim sArr(.SelectedItems.Count - 1)
                For i = 0 To sArr.Length - 1
                    sArr(i) = .SelectedItems(i).Text
                Next
            End If
        End With

        Return sArr
    End Function

    Private Function FindLikeFiles(ByVal Filename As String) As String()
        'This function will return an array of filenames of files of the same type located in the folder containing filename

        Dim fInfo As New System.IO.FileInfo(Filename)
        Dim iChar As Integer
        Dim dInfo As System.IO.DirectoryInfo
        Dim sName As String
        Dim crt As Integer
        Dim iFound As Integer
        Dim fType As MediaTypes.Format
        Dim fCurr As System.IO.FileInfo
        Dim fMatches() As System.IO.FileInfo
        Dim DigitFound As Boolean
        Dim sReturn() As String

        ' Works in three steps: it cuts the extension and the numbered tail from the name, lists
        ' the folder entries starting with what is left, and keeps the ones of a compatible format
        ' other than the source file.
        dInfo = fInfo.Directory

        sName = fInfo.Name
        ' Removes the extension, so "clip_01.wmv" becomes "clip_01".
        sName = sName.Remove(sName.Length - fInfo.Extension.Length, fInfo.Extension.Length)

        'strip the trailing number (0-9 characters) from the name
        For iChar = sName.Length - 1 To 0 Step -1
            ' Scans from the end. The first digit sets DigitFound, and the first non-digit after
            ' that cuts the name just after it. So "clip_01" becomes "clip_", and "part2final"
            ' becomes "part". A name with no digits, or made only of digits, stays whole.
            crt = Asc(sName.Chars(iChar))
            If crt < 58 AndAlso crt > 47 Then DigitFound = True
            If DigitFound = True AndAlso ((crt > 57) Or (crt < 48)) Then
                sName = sName.Remove(iChar + 1, sName.Length - iChar - 1)
                Exit For
            End If
        Next
        'get all files in the folder which have the same start as the specified file
        fMatches = dInfo.GetFiles(sName & "*")

        ' The source file's format is looked up once; each candidate extension is then tested
        ' against it by ExtSupported.
        fType = mTypes.FindFormat(fInfo.Extension)

        If fMatches.Length > 1 Then 'there are other files, for sure :(
            ' The source file is among the matches, so at most Length-1 others can be kept;
            ' indices 0 to Length-2 hold them. With one match the array is never allocated.
            ReDim sReturn(fMatches.Length - 2)
            For Each fCurr In fMatches 'besides, these files have a lot of identical properties
                If StrComp(fCurr.FullName, Filename) <> 0 AndAlso _
                    mTypes.ExtSupported(fType, fCurr.Extension) Then
                    'getting the impression that there are better ways to to this :(
                    'also, decided against ReDim because of performance reasons

                    sReturn(iFound) = fCurr.FullName
                    ' iFound is both the next free slot and the count of kept files.
                    iFound += 1
                End If
            Next
        End If

        ' The array is trimmed to the kept count. When nothing was kept the result is Nothing,
        ' which callers test with IsNothing. Kept files stay in the order GetFiles gave them.
        If iFound > 0 Then
            ReDim Preserve sReturn(iFound - 1)
        Else
            sReturn = Nothing
        End If

        Return sReturn
    End Function

    ''' <summary>
    ''' Handles KeyDown for lvPositions and KeyUp for lvFiles. Delete removes rows, F11 and F12 move
    ''' them, and Ctrl+C and Ctrl+V copy and paste. Copy, paste and the arrow nudges always act on
    ''' lvPositions, whichever list sent the key.
    ''' </summary>
    Private Sub lvPositions_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lvPositions.KeyDown, lvFiles.KeyUp
        Dim iCtrl As ListView

        iCtrl = CType(sender, ListView)

        With iCtrl
            If .Items.Count = 0 Then Exit Sub
            If .SelectedItems.Count = 0 Then Exit Sub
            ' The flag lets lvPositions_SelectedIndexChanged react to selection changes. The arrow
            ' branches clear it, so selection moves caused by those keys do not seek the player
            ' until the next key sets it again.
            mAllowListIndexChange = True
            Select Case e.KeyCode
                Case Keys.Delete
                    DeleteSelected(iCtrl)
                Case Keys.F11
                    MoveItemsUp(iCtrl)
                Case Keys.F12
                    MoveItemsDn(iCtrl)
                Case Keys.C
                    If e.Control = True Then CopySelected()
                Case Keys.V
                    If e.Control = True Then PasteSelected()
                Case Keys.Left
                    If e.Control = True Then
                        ' Ctrl plus an arrow leaves the flag set and changes nothing else.
                        Exit Sub
                    Else
                        mAllowListIndexChange = False
                        If e.Shift = True Then
                            ' Shift with an arrow moves the end time; a plain arrow moves the
                            ' start time.
                            DoFrameAdjustment(False, False)
                        Else
                            DoFrameAdjustment(True, False)
                        End If
                    End If
                Case Keys.Right
                    If e.Control = True Then
                        Exit Sub
                    Else
                        mAllowListIndexChange = False
                        If e.Shift = True Then
                            DoFrameAdjustment(False, True)
                        Else
                            DoFrameAdjustment(True, True)
                        End If
                    End If
            End Select

        End With 'lvPositions

    End Sub
    '----

    Private Sub DoFrameAdjustment(ByVal ChangeStart As Boolean, ByVal Forward As Boolean)
        ' Nudges the start or end of the one selected segment by FineResolution seconds. It needs
        ' exactly one selected row that already has an end subitem.
        Dim newPos As Double, currPosition As Double, ForwardVal As Integer
        Dim lvItem As ListViewItem

        If lvPositions.SelectedItems.Count <> 1 Then Exit Sub
        If lvPositions.SelectedItems(0).SubItems.Count = 1 Then Exit Sub

        If Forward = True Then
            ForwardVal = 1
        Else
            ForwardVal = -1
        End If

        ' Reloads mSelStrt and mSelStop from the row text, since earlier edits may have changed
        ' it.
        lvSelectionInit()

        If ChangeStart = True Then
            currPosition = mSelStrt
        Else
            currPosition = mSelStop
        End If

        ' The player first jumps to the current edge. If the nudge is refused below, it stays
        ' there.
        mPlayer.Ctlcontrols.currentPosition = currPosition

        ' For example, a start of 12.5 stepped back with FineResolution 0.04 gives 12.46.
        newPos = currPosition + (ForwardVal * FineResolution.Value)
        lvItem = lvPositions.SelectedItems(0)

        ' A start at or past the end, or an end at or before the start, is refused and the row
        ' keeps its old text.
        If ChangeStart Then
            'adjust start time
            If newPos >= MinToSec(lvItem.SubItems(1).Text) Then Exit Sub
            ' The new time is rounded to milliseconds before formatting, so the text matches what
            ' MinToSec reads back.
            lvItem.SubItems(0).Text = SecToMin(Math.Round(newPos, 3))
        Else
            'adjust end time
            If newPos <= MinToSec(lvItem.SubItems(0).Text) Then Exit Sub
            lvItem.SubItems(1).Text = SecToMin(Math.Round(newPos, 3))
        End If

        MPcontrols.RefreshPositions()
        ' The player ends on the new edge so the user sees the frame just picked.
        mPlayer.Ctlcontrols.currentPosition = newPos
    End Sub

    ''' <summary>
    ''' Moves the selection up one row by moving each unselected row just above a group to just
    ''' below that group. With A B C D E and B, C selected, Jump2Pos is 3. The i=0 step moves A to
    ''' index 3, which after removal gives B C A D E.
    ''' </summary>
    Private Overloads Sub MoveItemsUp(ByVal lvControl As ListView)
        Dim i As Integer, iSelCount As Integer, Jump2Pos As Integer

        With lvControl 'lvPositions
            iSelCount = .SelectedIndices.Count - 1

            ' If the top row is selected, no group moves, not even the groups lower down.
            If .SelectedIndices.Contains(0) Then Exit Sub 'can't move up
            'first element should go next before last element of selection
            'if coming back in a group, this should be an index one less than the previous index of first non-selected item
            Jump2Pos = .SelectedIndices(iSelCount) + 1
            For i = .SelectedIndices.Count - 1 To 0 Step -1
                If i > 0 Then
                    If .SelectedIndices(i - 1) <> .SelectedIndices(i) - 1 Then
                        'move immidiate non-selected item from current position
                        'of last selected item to before the first current selected
                        JumpItem(lvControl, .Items(.SelectedIndices(i) - 1), Jump2Pos)
                        ' After a gap, the target becomes the slot just below the next selected
                        ' group up.
                        Jump2Pos = .SelectedIndices(i - 1) + 1
                    End If
                Else 'all selected in sequence
                    JumpItem(lvControl, .Items(.SelectedIndices(i) - 1), Jump2Pos)
                End If
            Next

        End With 'lvPositions

    End Sub

    ''' <summary>
    ''' Mirror of MoveItemsUp: each unselected row just below a group is moved to that group's first
    ''' index. With A B C D E and B, C selected, D is inserted at index 1, giving A D B C E.
    ''' </summary>
    Private Overloads Sub MoveItemsDn(ByVal lvControl As ListView)
        Dim i As Integer, iSelCount As Integer, Jump2Pos As Integer

        With lvControl 'lvPositions
            iSelCount = .SelectedIndices.Count

            ' If the last row is selected, no group moves.
            If .SelectedIndices.Contains(.Items.Count - 1) Then Exit Sub
            'first element should go next before first element of selection
            Jump2Pos = .SelectedIndices(0)
            For i = 0 To .SelectedIndices.Count - 1
                If i < iSelCount - 1 Then
                    If .SelectedIndices(i + 1) <> .SelectedIndices(i) + 1 Then
                        'move immidiate non-selected item from current position
                        'of next selected item to before the first selected of current group
                        JumpItem(lvControl, .Items(.SelectedIndices(i) + 1), Jump2Pos)
                        ' The next target is the first index of the following selected group.
                        Jump2Pos = .SelectedIndices(i + 1)
                    End If
                Else 'end of list or all selected in sequence
                    JumpItem(lvControl, .Items(.SelectedIndices(i) + 1), Jump2Pos)
                End If
            Next

        End With 'lvPositions

    End Sub

    ''' <summary>
    ''' A single selected row loads its edges, seeks to its start and pauses. Any other selection
    ''' count hides the fine controls. The timer is switched off afterwards, unless the flag made
    ''' the handler exit early.
    ''' </summary>
    Private Sub lvPositions_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvPositions.SelectedIndexChanged
        If mAllowListIndexChange = False Then Exit Sub
        If lvPositions.SelectedItems.Count = 1 Then
            lvSelectionInit()
            mPlayer.Ctlcontrols.currentPosition = mSelStrt
            mPlayer.Ctlcontrols.pause()
            MPcontrols.RefreshPositions()
        Else
            DisplayFineControls(False)
        End If
        Timer.Enabled = False
    End Sub

    ''' <summary>
    ''' Expects at least one selected row and reads the first one. When the row has no end, mSelStop
    ''' keeps its previous value and the fine controls are left as they were.
    ''' </summary>
    Private Sub lvSelectionInit()
        'selection initializer
        Dim lvItem As ListViewItem

        lvItem = lvPositions.SelectedItems(0)
        'store start and end seconds for later use
        'gotta be careful with the order
        mSelStrt = MinToSec(lvItem.Text)
        'in case the user did not specify end point, there is no end to store
        If lvItem.SubItems.Count = 1 Then Exit Sub

        mSelStop = MinToSec(lvItem.SubItems(1).Text)

        lvItem = Nothing
        DisplayFineControls(True)
    End Sub
    '----

    Private Sub lvPositions_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvPositions.GotFocus, lvFiles.GotFocus
        ' Selects the first row when a list gains focus with nothing selected, so key actions have
        ' a target.
        Dim iCtrl As ListView

        iCtrl = CType(sender, ListView)

        With iCtrl
            If .Items.Count = 0 Then Exit Sub

            If .SelectedIndices.Count = 0 Then .Items(0).Selected = True
        End With
    End Sub


#Region "Popup"
    Private Sub SegMenu_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles SegMenu.Popup
        ' Paste is offered only when the first copied slot holds an item.
        If IsNothing(mItems(0)) Then
            MenuItem11.Enabled = False
        Else
            MenuItem11.Enabled = True
        End If

        ' Copy and Delete need a selected row.
        If lvPositions.SelectedItems.Count = 0 Then
            MenuItem9.Enabled = False
            MenuItem10.Enabled = False
        Else
            MenuItem9.Enabled = True
            MenuItem10.Enabled = True
        End If
    End Sub

    Private Sub MenuItem9_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem9.Click
        If lvPositions.SelectedItems.Count = 0 Then Exit Sub
        CopySelected()
    End Sub

    Private Sub MenuItem10_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem10.Click
        If lvPositions.SelectedItems.Count = 0 Then Exit Sub
        DeleteSelected(lvPositions)
    End Sub
    '----

    '----
    Private Sub MenuItem11_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem11.Click
        PasteSelected()
    End Sub
#End Region


    '----
    Private Overloads Sub DeleteSelected(ByVal lvControl As ListView)
        ' Removes every selected row of the given list.
        Dim itm As ListViewItem

        With lvControl
            For Each itm In .SelectedItems
                .Items.Remove(itm)
            Next
        End With
    End Sub

    ''' <summary>
    ''' Stores references to the selected rows, not copies. Clones are made only at paste time, so
    ''' edits to a source row before pasting show up in the pasted row.
    ''' </summary>
    Private Overloads Sub CopySelected()
        Dim i As Integer

        With lvPositions
            If .SelectedItems.Count = 0 Then Exit Sub
            ReDim mItems(.SelectedItems.Count - 1)
            For i = 0 To .SelectedItems.Count - 1
                mItems(i) = .SelectedItems(i)
            Next
        End With
    End Sub

    Private Overloads Sub PasteSelected()
        ' Nothing is pasted while the first copied slot is empty.
        If IsNothing(mItems(0)) Then Exit Sub

        Dim lvItem As ListViewItem
        Dim i As Integer, iIndex As Integer

        With lvPositions
            If .SelectedItems.Count = 0 Then
                ' With nothing selected, iIndex is the last index, so the pasted rows go after the
                ' last row. Otherwise they go right after the first selected row.
                iIndex = .Items.Count - 1
            Else
                iIndex = .SelectedItems(0).Index
            End If

            For i = 1 To mItems.Length
                'insert clones
                lvItem = mItems(i - 1).Clone
                ' Row i goes to iIndex+i, so two items pasted after a selected row 2 land at 3 and
                ' 4. With an empty list iIndex is -1 and they start at 0.
                .Items.Insert(iIndex + i, lvItem)
            Next
        End With
    End Sub
    '----

    Private Sub cStrtFrRev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cStrtFrRev.Click
        DoFrameAdjustment(True, False)
    End Sub

    Private Sub cStrtFrFwd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cStrtFrFwd.Click
        DoFrameAdjustment(True, True)
    End Sub

    Private Sub cEndFrFwd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cEndFrFwd.Click
        DoFrameAdjustment(False, True)
    End Sub

    Private Sub cEndFrRev_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cEndFrRev.Click
        DoFrameAdjustment(False, False)
    End Sub

    Private Sub DisplayFineControls(ByVal Show As Boolean)
        Label9.Visible = Show
        FineResolution.Visible = Show
        cStrtFrFwd.Visible = Show
        cStrtFrRev.Visible = Show
        cEndFrFwd.Visible = Show
        cEndFrRev.Visible = Show

    End Sub

    ''' <summary>
    ''' True only for exactly one selected row that has an end subitem, the same condition
    ''' DoFrameAdjustment checks.
    ''' </summary>
    Private Function Safe2ShowTuner() As Boolean
        Dim iCount As Integer

        iCount = lvPositions.SelectedItems.Count
        If iCount = 0 Then
            Return False
        ElseIf iCount > 1 Then
            Return False
        ElseIf iCount = 1 Then
            If lvPositions.SelectedItems(0).SubItems.Count = 1 Then
                Return False
            Else
                Return True
            End If
        End If

        Return False
    End Function
    '----

    Private Sub JumpItem(ByVal lvControl As ListView, ByVal Item As ListViewItem, ByVal Jump2Pos As Integer)
        ' The clone is inserted before the original is removed, so Jump2Pos counts the original.
        ' When the original sits above Jump2Pos, the item ends one slot higher: A moved from 0 to
        ' 3 finishes at index 2.
        Dim lvNewItem As ListViewItem

        With lvControl
            'clone and insert
            lvNewItem = Item.Clone
            .Items.Insert(Jump2Pos, lvNewItem)
            'delete
            .Items.Remove(Item)
        End With
    End Sub

    Private Overloads Function CreateHandler(ByVal Extension As String) As Boolean
        ' Matches the extension case-insensitively and builds a new handler for the form and
        ' mInFile on each call. On failure it clears the player URL and mHandler.
        Select Case LCase(Extension)
            Case ".mpg", ".mpeg"
                mHandler = New MPGhandler(Me, mInFile)
                Return True
            Case ".wmv", ".asf"
                mHandler = New ASFhandler(Me, mInFile)
                Return True
            Case ".avi"
                mHandler = New AVIhandler(Me, mInFile)
                Return True
            Case Else
                MsgBox("Filetype not supported: " & Extension)
                mPlayer.URL = ""
                mHandler = Nothing
                Return False
        End Select

    End Function

    Private Function SecToMin(ByVal Sec As Double) As String
        Dim dTime As Date

        ' Turns the seconds into a fraction of a day so Date formatting can print them. 75.5 gives
        ' "01:15.500", and 3725.25 gives "01:02:05.250" through the hours format.
        dTime = Date.FromOADate(Sec / 86400)
        If Sec >= 3600 Then 'sorry
            Return dTime.ToString("HH:mm:ss.fff")
        Else
            Return dTime.ToString("mm:ss.fff")
        End If
    End Function

    ''' <summary>
    ''' Reads "s", "m:s" or "h:m:s". Val takes the leading number of each field, so "01:15.500"
    ''' gives 60 + 15.5 = 75.5. With more than two colons no case matches and the Double default 0
    ''' is returned.
    ''' </summary>
    Private Function MinToSec(ByVal Min As String) As Double
        Dim iVal As Double
        Dim sFields() As String

        sFields = Split(Min, ":")

        Select Case UBound(sFields)
            Case 0
                Return Val(sFields(0))
            Case 1
                iVal = Val(sFields(0)) * 60
                iVal += Val(sFields(1))
                Return iVal
            Case 2
                iVal = Val(sFields(0)) * 3600
                iVal += Val(sFields(1)) * 60
                iVal += Val(sFields(2))
                Return iVal
        End Select

    End Function

    'Recycle functions 
    Private Function TrashFile(ByRef sPath As String) As Boolean
        'Send file to the Recycle Bin so it may be recovered at a later date 
        Dim SHFileOpApp As SHFILEOPSTRUCT

        ' A missing file shows a message and returns True without touching the shell.
        If Not System.IO.File.Exists(sPath) Then
            MsgBox("Could not find " & sPath & "." & vbCrLf & "Please verify the path.")
            Return True
        End If

        With SHFileOpApp
            'Command types are given by short constants 
            .wFunc = wFuncs.FO_DELETE
            'Strings passed to the Sub MUST end in vbNullChar 
            .pFrom = sPath & vbNullChar
            'Only >>really<< necessary for FO_MOVE, FO_COPY commands 
            .pTo = vbNullChar
            ' FOF_ALLOWUNDO sends the file to the Recycle Bin instead of deleting it outright, and
            ' FOF_NOCONFIRMATION suppresses the shell's prompt.
            .fFlags = FILEOP_FLAGS.FOF_ALLOWUNDO Or FILEOP_FLAGS.FOF_NOCONFIRMATION
            .lpszProgressTitle = "Sending " & sPath & " to the Recycle Bin"
        End With

        Try
            ' Exceptions raised by the call are shown to the user, not passed up.
            SHFileOperation(SHFileOpApp)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

    Private Sub ToggleFastForward()
        ' Fast forward and fast reverse exclude each other, so reverse is cleared here. The rate
        ' toggles between 1 and 2, and the toolbar button is synced to the new state.
        mPlayer.Ctlcontrols.pause()
        mFRev = False
        MPcontrols.cFRev.Pushed = False
        If mFFwd Then
            mFFwd = False
            mPlayer.settings.rate = 1
        Else
            mFFwd = True
            mPlayer.settings.rate = 2
        End If
        mPlayer.Ctlcontrols.play()
        MPcontrols.cFFwd.Pushed = mFFwd
    End Sub

    ''' <summary>
    ''' Same as ToggleFastForward, but the fast rate is -2 and fast forward is the mode cleared.
    ''' </summary>
    Private Sub ToggleFastReverse()
        mPlayer.Ctlcontrols.pause()
        mFFwd = False
        MPcontrols.cFFwd.Pushed = False
        mPlayer.Ctlcontrols.pause()
        If mFRev Then
            mFRev = False
            mPlayer.settings.rate = 1
        Else
            mFRev = True
            mPlayer.settings.rate = -2
        End If
        mPlayer.Ctlcontrols.play()
        MPcontrols.cFRev.Pushed = mFRev
    End Sub

    Private Sub StartSelection()
        'start time to be selected
        Dim currPos As Double, LVI As ListViewItem

        ' The start is the player position minus mReactTime, written as "0" when that would be
        ' negative. For example 10.25 with 0.5 gives "00:09.750".
        currPos = Math.Round(mPlayer.Ctlcontrols.currentPosition, 3)
        With lvPositions
            ' A new row is added when the list is empty or the last row already has an end.
            ' Otherwise the start of the last open row is overwritten.
            If .Items.Count - 1 < 0 Then
                LVI = New ListViewItem
                If currPos < mReactTime Then
                    LVI.Text = "0"
                Else
                    LVI.Text = SecToMin(currPos - mReactTime)
                End If
                lvPositions.Items.Add(LVI)
                LVI = Nothing
            ElseIf .Items.Item(.Items.Count - 1).SubItems.Count > 1 Then
                LVI = New ListViewItem
                If currPos < mReactTime Then
                    LVI.Text = "0"
                Else
                    LVI.Text = SecToMin(currPos - mReactTime)
                End If
                lvPositions.Items.Add(LVI)
                LVI = Nothing
            Else
                If currPos < mReactTime Then
                    .Items.Item(.Items.Count - 1).Text = "0"
                Else
                    .Items.Item(.Items.Count - 1).Text = SecToMin(currPos - mReactTime)
                End If
            End If
        End With 'lvPositions

    End Sub

    ''' <summary>
    ''' Sets the end of the last row to the position minus mReactTime, but only when that comes
    ''' after the row's start. An earlier end, or an empty list, changes nothing.
    ''' </summary>
    Private Sub EndSelection()
        'end time to be selected
        Dim currPos As Double
        Dim LVI As ListViewItem
        Dim iCount As Integer

        'get current Segment
        currPos = Math.Round(mPlayer.Ctlcontrols.currentPosition, 3)
        iCount = lvPositions.Items.Count - 1

        If iCount >= 0 Then
            LVI = lvPositions.Items.Item(iCount)
            If currPos - mReactTime > MinToSec(LVI.Text) Then
                ' The end subitem is created the first time and overwritten after that.
                If LVI.SubItems.Count = 1 Then
                    LVI.SubItems.Add(SecToMin(currPos - mReactTime))
                Else
                    LVI.SubItems(1).Text = SecToMin(currPos - mReactTime)
                End If
            End If
        End If 'lviCount > 0

    End Sub

    Private Sub UpdateHandlerOptions()
        ' Pushes the checkbox states into the handler through its string-keyed default property.
        mHandler("FrameAccurate") = chkFrameAccurate.Checked
        mHandler("ForceJoin") = chkForceJoin.Checked
    End Sub

    Private Sub UpdateEditorOptions()
        Dim bIsSupported As Boolean
        ' The "Editing" capability gates saving, info and the split button, while "SizeSplit"
        ' separately gates size-based splitting.
        bIsSupported = mHandler.IsSupported("Editing")
        mnuSave.Enabled = bIsSupported
        mnuSaveX.Enabled = bIsSupported
        mnuInfo.Enabled = bIsSupported

        'Split controls also inherit Edit limits
        radSize.Enabled = mHandler.IsSupported("SizeSplit")
        cbSize.Enabled = radSize.Enabled
        'If a file is loaded, look up the corresponding handler and see what it can do
        tSplitName.Text = mHandler.GetSplitName(tFile2Split.Text, 0)
        cSplitBrw.Enabled = True
        cSplit.Enabled = bIsSupported
    End Sub

    Private Sub cSplit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cSplit.Click
        Dim blnSplitResult As Boolean, sPartname As String
        Dim aPartSize As Double, iPartSize As Integer

        ' Returns at once unless a file is loaded.
        If Not mFileLoaded Then Exit Sub

        If Len(Trim(tSplitName.Text)) = 0 Then
            MsgBox("Please specify name for split parts")
            Exit Sub
        End If
        sPartname = Trim(tSplitName.Text)

        If radTime.Checked Then
            ' Time mode: for example 0 h 2 min 30 s gives 150 seconds. This must be above 0 and no
            ' longer than the media duration.
            aPartSize = (numHr.Value * 3600) + (numMin.Value * 60) + numSec.Value
            If aPartSize > mPlayer.currentMedia.duration Then
                MsgBox("Duration cannot be greater than media play time")
                Exit Sub
            End If
            If aPartSize <= 0 Then
                MsgBox("Duration should be at least 1 second !!")
                Exit Sub
            End If
        End If
        ' Pieces mode needs at least 2 parts.
        If radPieces.Checked AndAlso numPcs.Value <= 1 Then
            MsgBox("Number of parts required should be more than 1")
            Exit Sub
        End If
        If radSize.Checked Then
            ' Val takes the leading number of the combobox text, so "650" gives 650. A valid size
            ' is remembered in the list.
            iPartSize = Val(cbSize.Text)
            If iPartSize <= 0 Then
                MsgBox("Please use non-zero numeric values")
                Exit Sub
            Else
                AddToList(iPartSize)
            End If
        End If

        mainTabs.SelectedTab = tabTrace
        rtfTrace.SelectedText = vbCrLf
        statMain.Text = "Saving output..."
        If chkClearTrace.Checked Then rtfTrace.Clear()

        If radTime.Checked Then
            'this would also cause time-precision to be lost
            aPartSize = (numHr.Value * 3600) + (numMin.Value * 60) + numSec.Value
            ' Each split mode calls its own Split overload. If no mode button is checked,
            ' blnSplitResult stays False and failure is reported.
            blnSplitResult = mHandler.Split(sPartname, aPartSize, mPlayer.currentMedia.duration)
        End If
        If radPieces.Checked Then blnSplitResult = _
            mHandler.Split(sPartname, CShort(numPcs.Value), mPlayer.currentMedia.duration)
        If radSize.Checked Then blnSplitResult = _
            mHandler.Split(sPartname, CInt(Val(cbSize.Text)))

        If blnSplitResult = True Then
            UpdateRTF(vbCrLf & "Success !" & vbCrLf, MessageType.Success)
            ShowProcessStat(MessageType.Success)
        Else
            UpdateRTF(vbCrLf & "Failure !" & vbCrLf, MessageType.Failure)
            ShowProcessStat(MessageType.Failure)
        End If

        statMain.Text = "Done !"
    End Sub

    ''' <summary>
    ''' Adds a size to the combobox only when no existing entry has the same integer value.
    ''' UpdateEstSize runs only when a value is actually added.
    ''' </summary>
    Private Sub AddToList(ByVal Value As Integer)
        Dim aEach As Object

        'check if value already exists, if so, just exit
        For Each aEach In cbSize.Items
            If CInt(aEach) = Value Then Exit Sub
        Next
        cbSize.Items.Add(Value)
        UpdateEstSize()
    End Sub

End Class
