' Drives the split-options panel, the trace pane and MoviClip files for the main form. The time,
' piece and size controls all route to UpdateEstSize, which turns the open file's length and the
' media duration into an estimated output size. Process output arrives line by line through
' MessageRecd, is gathered per stream, and is flushed in one colored append to rtfTrace when a
' Nothing text marks the end. SaveMask writes the chosen segments as MediaMask XML; LoadMask reads
' one back, finds the movie, refills lvPositions, opens it and plays the selections.
Option Explicit On 
Option Strict On

Imports System.IO
Imports System.Drawing.Imaging
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports System.Text
Imports System.Xml
Imports AsyncOps.modAsyncOps

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Private Structure SHFILEOPSTRUCT
        Dim hwnd As Integer
        Dim wFunc As Integer
        Dim pFrom As String
        Dim pTo As String
        Dim fFlags As Short
        Dim fAnyOperationsAborted As Boolean
        Dim hNameMappings As Integer
        Dim lpszProgressTitle As String
    End Structure

    Private Sub cSplitBrw_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cSplitBrw.Click
        ' dlgSaveFile is shared with the trace and MoviClip saves, so its folder, extension, name
        ' and filter are set anew each time it is shown.
        dlgSaveFile.InitialDirectory = dlgOpenFile.InitialDirectory
        dlgSaveFile.DefaultExt = mHandler.Extension(False)
        dlgSaveFile.FileName = mHandler.GetSplitName(tFile2Split.Text)
        dlgSaveFile.Filter = mHandler.Extension(IncludeDesc:=True) & " |*" & mHandler.Extension(False)
        If dlgSaveFile.ShowDialog = Windows.Forms.DialogResult.OK Then
            tSplitName.Text = dlgSaveFile.FileName
        End If

    End Sub


    Private Sub numPick_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles numSec.Enter, numMin.Enter, numHr.Enter, numPcs.Enter

        'set the radio button corresponding to the numeric control entered to select the option

        If sender Is numPcs Then
            radPieces.Checked = True
        Else
            radTime.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' CheckedChanged fires for the button being cleared as well as the one being set, so a switch
    ''' usually runs the estimate twice, the second time in the final state.
    ''' </summary>
    Private Sub radTime_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles radTime.CheckedChanged, radPieces.CheckedChanged, radSize.CheckedChanged
        UpdateEstSize()
    End Sub


    ''' <summary>
    ''' Recomputes the estimate in kilobytes for whichever option is checked and shows it rounded in
    ''' lSize; with no option checked the label reads 0 kb.
    ''' </summary>
    Private Sub UpdateEstSize()

        Dim OutSize As Double
        Dim FI As FileInfo
        Dim FileSize As Long

        If mHandler Is Nothing = True Then Exit Sub                 'no file has been opened yet
        If mPlayer.openState <> WMPLib.WMPOpenState.wmposMediaOpen Then Exit Sub        'no file has been opened yet

        FI = New FileInfo(mHandler.InputFile)
        FileSize = FI.Length

        If radTime.Checked = True Then          'time is specified

            Dim Time As Double

            Time = (numHr.Value * 3600) + (numMin.Value * 60) + numSec.Value

            If Time > mPlayer.currentMedia.duration Then
                OutSize = FileSize / 1024

            Else
                ' A piece keeps the share of the file that its time takes of the whole: a
                ' 10,240,000-byte file (10,000 kb) lasting 600 s, cut at 0:01:30 = 90 s, gives 90
                ' / 600 * 10,000 = 1,500 kb.
                OutSize = (Time / mPlayer.currentMedia.duration) * (FileSize / 1024)

            End If

        End If


        If radPieces.Checked = True Then

            ' Zero pieces would divide by zero, so the label keeps its previous text.
            If numPcs.Value = 0 Then Exit Sub

            ' The file is shared equally among the pieces: the same 10,240,000 bytes in 4 pieces
            ' give 10,240,000 / 4 / 1024 = 2,500 kb.
            OutSize = CDbl(FileSize / numPcs.Value / 1024)

        End If

        If radSize.Checked = True Then

            If Len(cbSize.Text) = 0 Then
                OutSize = 0
            Else
                ' Val reads the leading number and gives 0 when there is none, so "700 kb" reads
                ' as 700; the result is then capped at the file's own size.
                OutSize = Val(cbSize.Text)
                If OutSize > (FileSize / 1024) Then OutSize = (FileSize / 1024)
            End If

        End If

        lSize.Text = CInt(OutSize) & " kb"

    End Sub


    Private Sub numHr_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles numSec.ValueChanged, numMin.ValueChanged, numHr.ValueChanged, numPcs.ValueChanged
        UpdateEstSize()
    End Sub


    Private Sub cbSize_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbSize.TextChanged

        UpdateEstSize()

    End Sub

    Private Sub cbSize_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbSize.Enter

        radSize.Checked = True

    End Sub

    ''' <summary>
    ''' Type S marks standard output and any other type the error stream. A Nothing text ends a
    ''' stream: its buffer goes to the trace in one piece and is emptied by setting Length to 0 for
    ''' the next run.
    ''' </summary>
    Public Sub MessageRecd(ByVal sender As Object, ByVal e As AsyncOps.DataReceivedEventArgs)
        If e.Type = "S" Then        'std data coming?
            If e.Text Is Nothing Then         'indicates that 
                'all data has been received
                UpdateRTF(StrStd.ToString, MessageType.AsUsual)
                StrStd.Length = 0
            Else
                'the end has not been 
                'reached yet .. so continue buffering
                BufferOutput(e.Text, False)
            End If
        Else

            If e.Text Is Nothing Then
                UpdateRTF(StrErr.ToString, MessageType.Failure)
                StrErr.Length = 0
            Else
                BufferOutput(e.Text, True)
            End If

        End If
    End Sub


    ''' <summary>
    ''' Each line is followed by a CRLF so the flushed block shows one message per line.
    ''' </summary>
    Private Sub BufferOutput(ByVal Text As String, ByVal Err As Boolean)

        If Err = True Then
            StrErr.Append(Text & vbCrLf)
        Else
            StrStd.Append(Text & vbCrLf)
        End If

    End Sub

    Friend Sub UpdateRTF(ByVal Text As String, ByVal Err As MessageType)

        SyncLock Me           'ensure that if multiple delegates call this
            'sub at the same time .. the data is not
            'garbled because several appends are occuring
            'simutaneously 

            With rtfTrace

                ' Moving the caret to the end makes the later SelectedText assignment an append,
                ' and setting the color first makes only the new text take that color.
                .SelectionStart = .TextLength

                Select Case Err
                    Case MessageType.AsUsual
                        .SelectionColor = Color.Black

                    Case MessageType.Failure
                        .SelectionColor = Color.Red

                    Case MessageType.Success
                        .SelectionColor = Color.Blue

                End Select

                .SelectedText = Text
                .SelectionLength = 0

                .Refresh()

            End With

        End SyncLock
    End Sub

    ''' <summary>
    ''' Only Failure and Success change the status label and picture; any other value leaves them as
    ''' they were.
    ''' </summary>
    Private Sub ShowProcessStat(ByVal Stat As modMain.MessageType)

        Select Case Stat

            Case MessageType.Failure
                lMsgStat.Text = "Failed !!"
                lMsgStat.ForeColor = Color.Red
                picStat.Image = Me.ImageList1.Images(13)

            Case MessageType.Success
                lMsgStat.Text = "Success !"
                lMsgStat.ForeColor = Color.Blue
                picStat.Image = ImageList1.Images(12)

        End Select
    End Sub


    Private Sub tbTrace_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tbTrace.ButtonClick

        Dim Action As String
        Dim tEx As Exception

        Action = DirectCast(e.Button.Tag, String)


        Select Case Action

            Case "Clear"
                rtfTrace.Clear()
                rtfTrace.SelectionColor = Color.Black

            Case "Save"

                dlgSaveFile.InitialDirectory = dlgOpenFile.InitialDirectory
                dlgSaveFile.DefaultExt = ".rtf"
                dlgSaveFile.FileName = "TraceOut.rtf"
                dlgSaveFile.Filter = "Trace Output |*.rtf"

                If dlgSaveFile.ShowDialog = Windows.Forms.DialogResult.OK Then

                    Try
                        ' SaveFile with only a path writes rich text format, keeping the colors; a
                        ' write error is shown rather than passed on.
                        rtfTrace.SaveFile(dlgSaveFile.FileName)
                    Catch tEx
                        MsgBox(tEx.Message, Title:="Error in saving")
                    End Try
                End If
        End Select
    End Sub

    Private Sub mnuSaveMask_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSaveMask.Click

        SaveMask()

    End Sub


    Private Sub SaveMask()

        Dim CurrentMask As New MediaMask()
        Dim CurFileInfo As FileInfo
        Dim MaskOut As FileStream

        If lvPositions.Items.Count = 0 Then Exit Sub                'no selections to save

        CurFileInfo = New FileInfo(mInFile)

        CurrentMask.FileName = mInFile
        CurrentMask.RepeatPlay = mRepeatPlay

        Dim SelectedSegments() As Segment = GetSegmentArray(AbstractMediaHandler.Mode.SaveSelected)

        Dim i As Integer
        For i = 0 To UBound(SelectedSegments)
            CurrentMask.Segments.Add(SelectedSegments(i))
        Next


        dlgSaveFile.Filter = "Movica MoviClips|*.MoviClip"
        dlgSaveFile.InitialDirectory = CurFileInfo.DirectoryName
        dlgSaveFile.DefaultExt = ".MoviClip"
        dlgSaveFile.FileName = ""

        If dlgSaveFile.ShowDialog() = Windows.Forms.DialogResult.OK Then
            MaskOut = New FileStream(dlgSaveFile.FileName, FileMode.Create)

            Dim xSer As New XmlSerializer(GetType(MediaMask))
            Dim xTW As New XmlTextWriter(MaskOut, Encoding.UTF8)

            xTW.Formatting = Formatting.Indented

            ' The Finally closes the writer, and with it the file stream, even when Serialize
            ' throws; the exception still leaves this method, since nothing here catches it.
            Try

                xSer.Serialize(xTW, CurrentMask)

            Finally
                xTW.Close()

            End Try
        End If
    End Sub


    Public Sub LoadMask(ByVal File2Open As String)

        Dim xSer As New XmlSerializer(GetType(MediaMask))

        Dim MaskFile As FileStream = Nothing
        Dim loadMedia As MediaMask
        Dim fInfo As FileInfo
        Dim ActualFile As String
        Dim newItem As ListViewItem


        ' A missing file, a locked file and malformed or foreign XML all end in the same message,
        ' and the Finally closes the stream on every path, that early exit included.
        Try
            fInfo = New FileInfo(File2Open)

            MaskFile = New FileStream(File2Open, FileMode.Open, FileAccess.Read)

            loadMedia = DirectCast(xSer.Deserialize(MaskFile), MediaMask)

        Catch

            MsgBox("Error in reading the MoviClip")
            Exit Sub

        Finally

            If Not MaskFile Is Nothing Then MaskFile.Close()
        End Try

        statMain.Text = "Opening the MoviClip.."
        mMaskFile = True
        ' The toggle runs only when the current setting differs from the saved one: with
        ' mRepeatPlay True and a saved False, True = Not False holds and ToggleRepeatPlay flips
        ' it.
        If mRepeatPlay = Not (loadMedia.RepeatPlay) Then ToggleRepeatPlay()

        Try

            If File.Exists(loadMedia.FileName) = True Then
                ActualFile = loadMedia.FileName
            Else
                Dim NewFileName As String    'new file name incorporating the new location
                NewFileName = fInfo.DirectoryName & Path.DirectorySeparatorChar
                ' If the movie is not at the saved path, the name after the last "\" or "/" is
                ' looked for in the MoviClip's folder. For "C:\Movies\a.wmv", InStrRev gives
                ' 10, and Substring(10) gives "a.wmv"; "/x/a.wmv" gives 3 and "a.wmv".
                NewFileName = NewFileName & loadMedia.FileName.Substring(Math.Max(InStrRev(loadMedia.FileName, "\"), InStrRev(loadMedia.FileName, "/")))
                If File.Exists(NewFileName) = True Then
                    ActualFile = NewFileName
                Else

                    MsgBox("Cannot find file '" & loadMedia.FileName & "'." & Chr(13) & Chr(10) _
                                                       & "Please check to see if the file is available in the orginal location or " _
                                                       & vbCrLf & "alternatively, in the same folder as the MoviClip file", MsgBoxStyle.Exclamation, "Cannot find the Movie")
                    Exit Sub
                End If
            End If
        Catch tEx As Exception
            MsgBox("Error in reading the MoviClip")
            Exit Sub
        End Try

        'Load the Selected Mask
        lvPositions.Items.Clear()

        ' The list is refilled only after the movie has been found, so a failed load leaves the
        ' previous selections in place.
        For Each S As Segment In loadMedia.Segments
            newItem = lvPositions.Items.Add(SecToMin(S.Start))
            newItem.SubItems.Add(SecToMin(S.Finish))
        Next

        ' Nine characters are cut from the MoviClip's name to drop the .MoviClip extension, so
        ' Holiday.MoviClip is passed as Holiday; the movie then opens and its selected segments
        ' play.
        OpenFile(ActualFile, fInfo.Name.Remove(Len(fInfo.Name) - 9, 9))
        PlayAllSelected()
    End Sub

    Private Sub tbPositions_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tbPositions.ButtonClick

        Dim Action As String

        Action = DirectCast(e.Button.Tag, String)
        Select Case Action

            Case "Open"

                dlgOpenFile.Filter = "Movica MoviClips |*.moviclip"
                dlgOpenFile.Multiselect = False

                If dlgOpenFile.ShowDialog() = DialogResult.OK Then
                    If Len(dlgOpenFile.FileName) > 0 Then
                        LoadMask(dlgOpenFile.FileName)
                    End If
                End If

            Case "Save"

                SaveMask()
            Case "Play"

                PlayAllSelected()

            Case "PlayNotSelected"
                PlayAllNotSelected()

            Case "PlaySelected"

                TestSegment()

            Case "ToggleRepeat"

                ToggleRepeatPlay()
        End Select
    End Sub
End Class
