#Region " References / Options"
Option Strict Off
Imports System.IO.File
Imports System.Threading
Imports System.Math

#End Region

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.MainMenu1 = New System.Windows.Forms.MainMenu(Me.components)
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.mnuOpen = New System.Windows.Forms.MenuItem
        Me.mnuSave = New System.Windows.Forms.MenuItem
        Me.mnuSaveX = New System.Windows.Forms.MenuItem
        Me.mnuSaveMask = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.mnuInfo = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.mnuExit = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.mnuPlaySel = New System.Windows.Forms.MenuItem
        Me.mnuPlayUns = New System.Windows.Forms.MenuItem
        Me.mnuTestSeg = New System.Windows.Forms.MenuItem
        Me.MenuItem8 = New System.Windows.Forms.MenuItem
        Me.mnuLoop = New System.Windows.Forms.MenuItem
        Me.mnuFullscreen = New System.Windows.Forms.MenuItem
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.mnuHelp = New System.Windows.Forms.MenuItem
        Me.mnuCheckUpdate = New System.Windows.Forms.MenuItem
        Me.MenuItem7 = New System.Windows.Forms.MenuItem
        Me.MenuItem6 = New System.Windows.Forms.MenuItem
        Me.SegMenu = New System.Windows.Forms.ContextMenu
        Me.MenuItem9 = New System.Windows.Forms.MenuItem
        Me.MenuItem10 = New System.Windows.Forms.MenuItem
        Me.MenuItem11 = New System.Windows.Forms.MenuItem
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.Timer = New System.Windows.Forms.Timer(Me.components)
        Me.ToolTips = New System.Windows.Forms.ToolTip(Me.components)
        Me.Helper = New System.Windows.Forms.HelpProvider
        Me.dlgOpenFile = New System.Windows.Forms.OpenFileDialog
        Me.dlgSaveFile = New System.Windows.Forms.SaveFileDialog
        Me.statBar = New System.Windows.Forms.StatusBar
        Me.statMain = New System.Windows.Forms.StatusBarPanel
        Me.statDur = New System.Windows.Forms.StatusBarPanel
        Me.panSegments = New System.Windows.Forms.Panel
        Me.tbPositions = New System.Windows.Forms.ToolBar
        Me.cOpenMask = New System.Windows.Forms.ToolBarButton
        Me.cSaveMask = New System.Windows.Forms.ToolBarButton
        Me.cPlayAll = New System.Windows.Forms.ToolBarButton
        Me.cPlayNotSelected = New System.Windows.Forms.ToolBarButton
        Me.cPlaySelected = New System.Windows.Forms.ToolBarButton
        Me.cLoop = New System.Windows.Forms.ToolBarButton
        Me.lvPositions = New System.Windows.Forms.ListView
        Me.colStart = New System.Windows.Forms.ColumnHeader
        Me.colEnd = New System.Windows.Forms.ColumnHeader
        Me.mainTabs = New System.Windows.Forms.TabControl
        Me.tabPlayer = New System.Windows.Forms.TabPage
        Me.mPlayer = New AxWMPLib.AxWindowsMediaPlayer
        Me.PanelFine = New System.Windows.Forms.Panel
        Me.Label9 = New System.Windows.Forms.Label
        Me.FineResolution = New Editor.ucSlider
        Me.cStrtFrRev = New System.Windows.Forms.Button
        Me.cStrtFrFwd = New System.Windows.Forms.Button
        Me.cEndFrRev = New System.Windows.Forms.Button
        Me.cEndFrFwd = New System.Windows.Forms.Button
        Me.MPcontrols = New Editor.ucMPcontrols
        Me.tabSplit = New System.Windows.Forms.TabPage
        Me.Label1 = New System.Windows.Forms.Label
        Me.tFile2Split = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.tSplitName = New System.Windows.Forms.TextBox
        Me.cSplitBrw = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.radTime = New System.Windows.Forms.RadioButton
        Me.numHr = New System.Windows.Forms.NumericUpDown
        Me.numMin = New System.Windows.Forms.NumericUpDown
        Me.numSec = New System.Windows.Forms.NumericUpDown
        Me.radPieces = New System.Windows.Forms.RadioButton
        Me.numPcs = New System.Windows.Forms.NumericUpDown
        Me.radSize = New System.Windows.Forms.RadioButton
        Me.cbSize = New System.Windows.Forms.ComboBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.lSize = New System.Windows.Forms.Label
        Me.cSplit = New System.Windows.Forms.Button
        Me.tabJoin = New System.Windows.Forms.TabPage
        Me.tbJoin = New System.Windows.Forms.ToolBar
        Me.cOpen = New System.Windows.Forms.ToolBarButton
        Me.cJoin = New System.Windows.Forms.ToolBarButton
        Me.cRemove = New System.Windows.Forms.ToolBarButton
        Me.cSort = New System.Windows.Forms.ToolBarButton
        Me.cClear = New System.Windows.Forms.ToolBarButton
        Me.cUp = New System.Windows.Forms.ToolBarButton
        Me.cDn = New System.Windows.Forms.ToolBarButton
        Me.cInfo = New System.Windows.Forms.ToolBarButton
        Me.lvFiles = New System.Windows.Forms.ListView
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.chkAuto = New System.Windows.Forms.CheckBox
        Me.chkDel = New System.Windows.Forms.CheckBox
        Me.tabTrace = New System.Windows.Forms.TabPage
        Me.tbTrace = New System.Windows.Forms.ToolBar
        Me.tcClearTrace = New System.Windows.Forms.ToolBarButton
        Me.tcSaveTrace = New System.Windows.Forms.ToolBarButton
        Me.rtfTrace = New System.Windows.Forms.RichTextBox
        Me.panStatus = New System.Windows.Forms.Panel
        Me.picStat = New System.Windows.Forms.PictureBox
        Me.lMsgStat = New System.Windows.Forms.Label
        Me.tabSettings = New System.Windows.Forms.TabPage
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.chkFrameAccurate = New System.Windows.Forms.CheckBox
        Me.chkForceJoin = New System.Windows.Forms.CheckBox
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.chkClearTrace = New System.Windows.Forms.CheckBox
        Me.chkDialogView = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem1, Me.MenuItem4, Me.MenuItem5})
        Me.MenuItem1.Text = "&File"
        Me.MenuItem1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuOpen, Me.mnuSave, Me.mnuSaveX, Me.mnuSaveMask, Me.MenuItem2, Me.mnuInfo, Me.MenuItem3, Me.mnuExit})
        Me.mnuOpen.Shortcut = System.Windows.Forms.Shortcut.CtrlO
        Me.mnuOpen.Text = "&Open..."
        Me.mnuSave.Shortcut = System.Windows.Forms.Shortcut.CtrlS
        Me.mnuSave.Text = "&Save marked segments..."
        Me.mnuSaveX.Text = "Save &without marked segments..."
        Me.mnuSaveMask.Text = "Save segment &list..."
        Me.MenuItem2.Text = "-"
        Me.mnuInfo.Text = "&Info"
        Me.MenuItem3.Text = "-"
        Me.mnuExit.Text = "E&xit"
        Me.MenuItem4.Text = "&Play"
        Me.MenuItem4.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuPlaySel, Me.mnuPlayUns, Me.mnuTestSeg, Me.MenuItem8, Me.mnuLoop, Me.mnuFullscreen})
        Me.mnuPlaySel.Text = "Play &marked segments"
        Me.mnuPlayUns.Text = "Play &unmarked parts"
        Me.mnuTestSeg.Text = "Play &selected rows"
        Me.MenuItem8.Text = "-"
        Me.mnuLoop.Text = "&Loop"
        Me.mnuFullscreen.Text = "&Full screen"
        Me.MenuItem5.Text = "&Help"
        Me.MenuItem5.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuHelp, Me.mnuCheckUpdate, Me.MenuItem7, Me.MenuItem6})
        Me.mnuHelp.Shortcut = System.Windows.Forms.Shortcut.F1
        Me.mnuHelp.Text = "&Help"
        Me.mnuCheckUpdate.Text = "&Check for update"
        Me.MenuItem7.Text = "-"
        Me.MenuItem6.Text = "&About"
        '
        'SegMenu
        '
        Me.SegMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem9, Me.MenuItem10, Me.MenuItem11})
        Me.MenuItem9.Text = "&Copy"
        Me.MenuItem10.Text = "&Delete"
        Me.MenuItem11.Text = "&Paste"
        '
        'ImageList1: blank placeholders; 12 and 13 mark success and failure
        '
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        For i As Integer = 0 To 13
            Me.ImageList1.Images.Add(New System.Drawing.Bitmap(16, 16))
        Next
        '
        'Timer
        '
        Me.Timer.Interval = 100
        '
        'Helper
        '
        Me.Helper.HelpNamespace = "Movica.chm"
        '
        'statBar
        '
        Me.statBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.statMain, Me.statDur})
        Me.statBar.ShowPanels = True
        Me.statMain.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.statDur.Width = 100
        '
        'panSegments
        '
        Me.panSegments.Controls.Add(Me.lvPositions)
        Me.panSegments.Controls.Add(Me.tbPositions)
        Me.panSegments.Dock = System.Windows.Forms.DockStyle.Right
        Me.panSegments.Name = "panSegments"
        Me.panSegments.Width = 140
        '
        'tbPositions
        '
        Me.tbPositions.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.cOpenMask, Me.cSaveMask, Me.cPlayAll, Me.cPlayNotSelected, Me.cPlaySelected, Me.cLoop})
        Me.tbPositions.Name = "tbPositions"
        Me.cOpenMask.Tag = "Open"
        Me.cOpenMask.Text = "Open"
        Me.cOpenMask.ToolTipText = "Open a segment list"
        Me.cSaveMask.Tag = "Save"
        Me.cSaveMask.Text = "Save"
        Me.cSaveMask.ToolTipText = "Save the segment list"
        Me.cPlayAll.Tag = "Play"
        Me.cPlayAll.Text = "Play"
        Me.cPlayAll.ToolTipText = "Play the marked segments"
        Me.cPlayNotSelected.Tag = "PlayNotSelected"
        Me.cPlayNotSelected.Text = "Unmarked"
        Me.cPlayNotSelected.ToolTipText = "Play the parts between the marked segments"
        Me.cPlaySelected.Tag = "PlaySelected"
        Me.cPlaySelected.Text = "Selected"
        Me.cPlaySelected.ToolTipText = "Play the selected rows"
        Me.cLoop.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.cLoop.Tag = "ToggleRepeat"
        Me.cLoop.Text = "Loop"
        Me.cLoop.ToolTipText = "Play in a loop"
        '
        'lvPositions
        '
        Me.lvPositions.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colStart, Me.colEnd})
        Me.lvPositions.ContextMenu = Me.SegMenu
        Me.lvPositions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvPositions.FullRowSelect = True
        Me.lvPositions.HideSelection = False
        Me.lvPositions.Name = "lvPositions"
        Me.lvPositions.View = System.Windows.Forms.View.Details
        Me.colStart.Text = "Start"
        Me.colStart.Width = 65
        Me.colEnd.Text = "End"
        Me.colEnd.Width = 65
        '
        'mainTabs
        '
        Me.mainTabs.Controls.Add(Me.tabPlayer)
        Me.mainTabs.Controls.Add(Me.tabSplit)
        Me.mainTabs.Controls.Add(Me.tabJoin)
        Me.mainTabs.Controls.Add(Me.tabTrace)
        Me.mainTabs.Controls.Add(Me.tabSettings)
        Me.mainTabs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mainTabs.Name = "mainTabs"
        '
        'tabPlayer
        '
        Me.tabPlayer.Controls.Add(Me.mPlayer)
        Me.tabPlayer.Controls.Add(Me.PanelFine)
        Me.tabPlayer.Controls.Add(Me.MPcontrols)
        Me.tabPlayer.Name = "tabPlayer"
        Me.tabPlayer.Text = "Player"
        Me.mPlayer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mPlayer.Name = "mPlayer"
        Me.MPcontrols.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.MPcontrols.Name = "MPcontrols"
        '
        'PanelFine
        '
        Me.PanelFine.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label9, Me.FineResolution, Me.cStrtFrRev, Me.cStrtFrFwd, Me.cEndFrRev, Me.cEndFrFwd})
        Me.PanelFine.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelFine.Height = 32
        Me.PanelFine.Name = "PanelFine"
        Me.Label9.Location = New System.Drawing.Point(4, 8)
        Me.Label9.Size = New System.Drawing.Size(40, 16)
        Me.Label9.Text = "Step:"
        Me.FineResolution.Location = New System.Drawing.Point(44, 2)
        Me.FineResolution.Size = New System.Drawing.Size(180, 28)
        Me.FineResolution.Maximum = 1.0!
        Me.FineResolution.Minimum = 0.01!
        Me.FineResolution.Value = 0.04!
        Me.cStrtFrRev.Location = New System.Drawing.Point(230, 4)
        Me.cStrtFrRev.Size = New System.Drawing.Size(64, 24)
        Me.cStrtFrRev.Text = "< Start"
        Me.ToolTips.SetToolTip(Me.cStrtFrRev, "Move the start back by a step")
        Me.cStrtFrFwd.Location = New System.Drawing.Point(296, 4)
        Me.cStrtFrFwd.Size = New System.Drawing.Size(64, 24)
        Me.cStrtFrFwd.Text = "Start >"
        Me.ToolTips.SetToolTip(Me.cStrtFrFwd, "Move the start on by a step")
        Me.cEndFrRev.Location = New System.Drawing.Point(366, 4)
        Me.cEndFrRev.Size = New System.Drawing.Size(64, 24)
        Me.cEndFrRev.Text = "< End"
        Me.ToolTips.SetToolTip(Me.cEndFrRev, "Move the end back by a step")
        Me.cEndFrFwd.Location = New System.Drawing.Point(432, 4)
        Me.cEndFrFwd.Size = New System.Drawing.Size(64, 24)
        Me.cEndFrFwd.Text = "End >"
        Me.ToolTips.SetToolTip(Me.cEndFrFwd, "Move the end on by a step")
        '
        'tabSplit
        '
        Me.tabSplit.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label1, Me.tFile2Split, Me.Label2, Me.tSplitName, Me.cSplitBrw, Me.GroupBox1, Me.Label3, Me.lSize, Me.cSplit})
        Me.tabSplit.Name = "tabSplit"
        Me.tabSplit.Text = "Split"
        Me.Label1.Location = New System.Drawing.Point(8, 12)
        Me.Label1.Size = New System.Drawing.Size(110, 16)
        Me.Label1.Text = "File to split:"
        Me.tFile2Split.Location = New System.Drawing.Point(120, 9)
        Me.tFile2Split.Name = "tFile2Split"
        Me.tFile2Split.ReadOnly = True
        Me.tFile2Split.Size = New System.Drawing.Size(380, 20)
        Me.Label2.Location = New System.Drawing.Point(8, 40)
        Me.Label2.Size = New System.Drawing.Size(110, 16)
        Me.Label2.Text = "Name of the parts:"
        Me.tSplitName.Location = New System.Drawing.Point(120, 37)
        Me.tSplitName.Name = "tSplitName"
        Me.tSplitName.Size = New System.Drawing.Size(380, 20)
        Me.cSplitBrw.Enabled = False
        Me.cSplitBrw.Location = New System.Drawing.Point(506, 36)
        Me.cSplitBrw.Name = "cSplitBrw"
        Me.cSplitBrw.Size = New System.Drawing.Size(30, 22)
        Me.cSplitBrw.Text = "..."
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.AddRange(New System.Windows.Forms.Control() {Me.radTime, Me.numHr, Me.numMin, Me.numSec, Me.radPieces, Me.numPcs, Me.radSize, Me.cbSize})
        Me.GroupBox1.Location = New System.Drawing.Point(8, 70)
        Me.GroupBox1.Size = New System.Drawing.Size(528, 122)
        Me.GroupBox1.Text = "Split into"
        Me.radTime.Checked = True
        Me.radTime.Location = New System.Drawing.Point(12, 20)
        Me.radTime.Name = "radTime"
        Me.radTime.Size = New System.Drawing.Size(136, 24)
        Me.radTime.Text = "Parts of (h, min, s)"
        Me.numHr.Location = New System.Drawing.Point(150, 22)
        Me.numHr.Maximum = New Decimal(99)
        Me.numHr.Name = "numHr"
        Me.numHr.Size = New System.Drawing.Size(50, 20)
        Me.numMin.Location = New System.Drawing.Point(206, 22)
        Me.numMin.Maximum = New Decimal(59)
        Me.numMin.Name = "numMin"
        Me.numMin.Size = New System.Drawing.Size(50, 20)
        Me.numSec.Location = New System.Drawing.Point(262, 22)
        Me.numSec.Maximum = New Decimal(59)
        Me.numSec.Name = "numSec"
        Me.numSec.Size = New System.Drawing.Size(50, 20)
        Me.radPieces.Location = New System.Drawing.Point(12, 52)
        Me.radPieces.Name = "radPieces"
        Me.radPieces.Size = New System.Drawing.Size(136, 24)
        Me.radPieces.Text = "Number of parts"
        Me.numPcs.Location = New System.Drawing.Point(150, 54)
        Me.numPcs.Maximum = New Decimal(999)
        Me.numPcs.Name = "numPcs"
        Me.numPcs.Size = New System.Drawing.Size(50, 20)
        Me.numPcs.Value = New Decimal(2)
        Me.radSize.Location = New System.Drawing.Point(12, 84)
        Me.radSize.Name = "radSize"
        Me.radSize.Size = New System.Drawing.Size(136, 24)
        Me.radSize.Text = "Parts of (KB)"
        Me.cbSize.Items.AddRange(New Object() {1440, 102400, 716800})
        Me.cbSize.Location = New System.Drawing.Point(150, 86)
        Me.cbSize.Name = "cbSize"
        Me.cbSize.Size = New System.Drawing.Size(106, 21)
        Me.Label3.Location = New System.Drawing.Point(8, 204)
        Me.Label3.Size = New System.Drawing.Size(110, 16)
        Me.Label3.Text = "Size of a part:"
        Me.lSize.Location = New System.Drawing.Point(120, 204)
        Me.lSize.Name = "lSize"
        Me.lSize.Size = New System.Drawing.Size(150, 16)
        Me.cSplit.Enabled = False
        Me.cSplit.Location = New System.Drawing.Point(8, 230)
        Me.cSplit.Name = "cSplit"
        Me.cSplit.Size = New System.Drawing.Size(100, 28)
        Me.cSplit.Text = "Split"
        '
        'tabJoin
        '
        Me.tabJoin.Controls.Add(Me.lvFiles)
        Me.tabJoin.Controls.Add(Me.chkAuto)
        Me.tabJoin.Controls.Add(Me.chkDel)
        Me.tabJoin.Controls.Add(Me.tbJoin)
        Me.tabJoin.Name = "tabJoin"
        Me.tabJoin.Text = "Join"
        Me.tbJoin.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.cOpen, Me.cJoin, Me.cRemove, Me.cSort, Me.cClear, Me.cUp, Me.cDn, Me.cInfo})
        Me.tbJoin.Name = "tbJoin"
        Me.cOpen.Tag = "Open"
        Me.cOpen.Text = "Add"
        Me.cJoin.Tag = "Join"
        Me.cJoin.Text = "Join"
        Me.cRemove.Tag = "Remove"
        Me.cRemove.Text = "Remove"
        Me.cSort.Tag = "Sort"
        Me.cSort.Text = "Sort"
        Me.cClear.Tag = "Clear"
        Me.cClear.Text = "Clear"
        Me.cUp.Tag = "Up"
        Me.cUp.Text = "Up"
        Me.cDn.Tag = "Dn"
        Me.cDn.Text = "Down"
        Me.cInfo.Tag = "Info"
        Me.cInfo.Text = "Info"
        Me.lvFiles.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1})
        Me.lvFiles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvFiles.FullRowSelect = True
        Me.lvFiles.HideSelection = False
        Me.lvFiles.Name = "lvFiles"
        Me.lvFiles.View = System.Windows.Forms.View.Details
        Me.ColumnHeader1.Text = "Files to join, in order"
        Me.ColumnHeader1.Width = 400
        Me.chkAuto.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.chkAuto.Name = "chkAuto"
        Me.chkAuto.Text = "Add the numbered parts that go with a file"
        Me.chkDel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.chkDel.Name = "chkDel"
        Me.chkDel.Text = "Send the files to the trash after joining"
        '
        'tabTrace
        '
        Me.tabTrace.Controls.Add(Me.rtfTrace)
        Me.tabTrace.Controls.Add(Me.panStatus)
        Me.tabTrace.Controls.Add(Me.tbTrace)
        Me.tabTrace.Name = "tabTrace"
        Me.tabTrace.Text = "Trace"
        Me.tbTrace.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.tcClearTrace, Me.tcSaveTrace})
        Me.tbTrace.Name = "tbTrace"
        Me.tcClearTrace.Tag = "Clear"
        Me.tcClearTrace.Text = "Clear"
        Me.tcSaveTrace.Tag = "Save"
        Me.tcSaveTrace.Text = "Save"
        Me.rtfTrace.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtfTrace.Name = "rtfTrace"
        Me.rtfTrace.ReadOnly = True
        Me.panStatus.Controls.Add(Me.picStat)
        Me.panStatus.Controls.Add(Me.lMsgStat)
        Me.panStatus.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panStatus.Height = 26
        Me.panStatus.Name = "panStatus"
        Me.picStat.Location = New System.Drawing.Point(4, 5)
        Me.picStat.Size = New System.Drawing.Size(16, 16)
        Me.lMsgStat.Location = New System.Drawing.Point(26, 6)
        Me.lMsgStat.Name = "lMsgStat"
        Me.lMsgStat.Size = New System.Drawing.Size(200, 16)
        '
        'tabSettings
        '
        Me.tabSettings.Controls.Add(Me.GroupBox2)
        Me.tabSettings.Controls.Add(Me.GroupBox3)
        Me.tabSettings.Name = "tabSettings"
        Me.tabSettings.Text = "Settings"
        Me.GroupBox2.Controls.Add(Me.chkFrameAccurate)
        Me.GroupBox2.Controls.Add(Me.chkForceJoin)
        Me.GroupBox2.Location = New System.Drawing.Point(8, 8)
        Me.GroupBox2.Size = New System.Drawing.Size(500, 80)
        Me.GroupBox2.Text = "Cutting and joining"
        Me.chkFrameAccurate.Location = New System.Drawing.Point(12, 20)
        Me.chkFrameAccurate.Name = "chkFrameAccurate"
        Me.chkFrameAccurate.Size = New System.Drawing.Size(480, 24)
        Me.chkFrameAccurate.Text = "Cut at the exact frame (encodes again)"
        Me.chkForceJoin.Location = New System.Drawing.Point(12, 46)
        Me.chkForceJoin.Name = "chkForceJoin"
        Me.chkForceJoin.Size = New System.Drawing.Size(480, 24)
        Me.chkForceJoin.Text = "Join files that differ (encodes again)"
        Me.GroupBox3.Controls.Add(Me.chkClearTrace)
        Me.GroupBox3.Controls.Add(Me.chkDialogView)
        Me.GroupBox3.Location = New System.Drawing.Point(8, 96)
        Me.GroupBox3.Size = New System.Drawing.Size(500, 80)
        Me.GroupBox3.Text = "General"
        Me.chkClearTrace.Location = New System.Drawing.Point(12, 20)
        Me.chkClearTrace.Name = "chkClearTrace"
        Me.chkClearTrace.Size = New System.Drawing.Size(480, 24)
        Me.chkClearTrace.Text = "Clear the trace before each task"
        Me.chkDialogView.Checked = True
        Me.chkDialogView.Location = New System.Drawing.Point(12, 46)
        Me.chkDialogView.Name = "chkDialogView"
        Me.chkDialogView.Size = New System.Drawing.Size(480, 24)
        Me.chkDialogView.Text = "Show thumbnails in the open dialog"
        '
        'frmMain
        '
        Me.AllowDrop = True
        Me.ClientSize = New System.Drawing.Size(780, 540)
        Me.Controls.Add(Me.mainTabs)
        Me.Controls.Add(Me.panSegments)
        Me.Controls.Add(Me.statBar)
        Me.KeyPreview = True
        Me.Menu = Me.MainMenu1
        Me.Name = "frmMain"
        Me.Text = "Movica"
        Me.ResumeLayout(False)

    End Sub
#End Region

End Class
