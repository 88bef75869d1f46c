''' <summary>
''' The About box, and the dialog that tells of a newer version.
''' </summary>
Public Class frmAbout
    Inherits System.Windows.Forms.Form

    Private lMessage As New Label
    Private tNotes As New TextBox
    Private panButtons As New FlowLayoutPanel

    Public Sub New()
        lMessage.Dock = DockStyle.Top
        lMessage.Height = 48
        lMessage.TextAlign = ContentAlignment.MiddleCenter
        tNotes.Dock = DockStyle.Fill
        tNotes.Multiline = True
        tNotes.ReadOnly = True
        tNotes.ScrollBars = ScrollBars.Vertical
        panButtons.Dock = DockStyle.Bottom
        panButtons.Height = 36
        panButtons.FlowDirection = FlowDirection.RightToLeft
        Controls.AddRange(New Control() {tNotes, lMessage, panButtons})
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        Text = "Movica"
    End Sub

    Public Sub ShowNormal()
        ShowBox("Movica" & vbCrLf & "Version " & Application.ProductVersion, "", AddButton("OK", DialogResult.OK))
    End Sub

    ''' <summary>
    ''' With a Version, offers to get it, to skip it (saved as the "VersionIgnored" setting that
    ''' the automatic check reads) or to close; True only when the user gets it. Without one, just
    ''' shows Message.
    ''' </summary>
    Public Function UpdateAvailable(ByVal Message As String, ByVal Version As String, ByVal Notes As String) As Boolean
        If Len(Version) = 0 Then
            ShowBox(Message, "", AddButton("Close", DialogResult.Cancel))
            Return False
        End If

        Select Case ShowBox(Message, Notes, AddButton("Close", DialogResult.Cancel), AddButton("Skip this version", DialogResult.Ignore), AddButton("Get it", DialogResult.Yes))
            Case DialogResult.Yes
                ' The download page is the folder of the update feed.
                Try
                    Process.Start(New Uri(New Uri(GetSetting("Movica", "Preferences", "UpdateFeed", Main.mPADLoc)), ".").ToString)
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try
                Return True
            Case DialogResult.Ignore
                SaveSetting("Movica", "Preferences", "VersionIgnored", Version)
        End Select
        Return False
    End Function

    Private Function AddButton(ByVal Text As String, ByVal Result As DialogResult) As Button
        AddButton = New Button
        AddButton.AutoSize = True
        AddButton.Text = Text
        AddButton.DialogResult = Result
        panButtons.Controls.Add(AddButton)
    End Function

    Private Function ShowBox(ByVal Message As String, ByVal Notes As String, ByVal ParamArray Buttons() As Button) As DialogResult
        lMessage.Text = Message
        tNotes.Text = Notes
        tNotes.Visible = Len(Notes) > 0
        ClientSize = New Size(360, If(Len(Notes) > 0, 240, 90))
        CancelButton = Buttons(0)
        Return ShowDialog()
    End Function

End Class
