' Declares the main window's shared state, its designer-made controls and a shell32 delete call.
' The controls include a Windows Media Player ActiveX control, sliders, segment and file list
' views, and tabs for playing, splitting, joining and a trace text box. Private fields hold values
' kept between calls: the loaded file path, the media handler, a selection as two Double
' positions, copied list rows, and an array of segments with an index into it. The constructor
' must run InitializeComponent before any control is touched, and Dispose releases the components
' container before the base form.
Imports System.Text
Imports System.ComponentModel

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

	''' <summary>
	''' Created with the form, so it exists before any file is opened.
	''' </summary>
	Private mTypes As New MediaTypes
	''' <summary>
	''' Starts False, since no file is loaded when the form is built.
	''' </summary>
	Private mFileLoaded As Boolean
	Private mSliderMoving As Boolean
	Private mInFile As String
	Private mHandler As AbstractMediaHandler
	Private mFrameAdjPossible As Boolean
	''' <summary>
	''' The selection bounds are kept as Doubles and both start at 0 until something sets them.
	''' </summary>
	Private mSelStrt As Double
	Private mSelStop As Double
	''' <summary>
	''' The copied segment rows. Its one slot stays Nothing until rows are copied, which is how
	''' the segment menu and paste tell that there is nothing to paste.
	''' </summary>
	Private mItems(0) As ListViewItem
	''' <summary>
	''' Both fast-playback flags start False, so the form begins in normal playback.
	''' </summary>
	Private mFFwd As Boolean
	Private mFRev As Boolean
	''' <summary>
	''' Starts True, so list selection changes are allowed by default.
	''' </summary>
	Private mAllowListIndexChange As Boolean = True
	Private mPlaySelected As Boolean = False
	''' <summary>
	''' Starts at 0, the first element of mPlaySegments.
	''' </summary>
	Private mPlaySelIndex As Integer = 0
	''' <summary>
	''' Left unallocated, so the array is Nothing until it is assigned.
	''' </summary>
	Private mPlaySegments() As Segment
	Private mMaskFile As Boolean
	Private mOpenFileExtender As New cOpenFileDialogExt
	''' <summary>
	''' StrStd and StrErr are created empty with the form, so text can be appended to them without
	''' first checking for Nothing.
	''' </summary>
	Private StrStd As New StringBuilder
	Private StrErr As New StringBuilder
	Private mRepeatPlay As Boolean
	Private mPlayMuted As Boolean
	''' <summary>
	''' Both values are Const, so they are fixed when compiled and cannot change at run time.
	''' </summary>
	Private Const mEditMargin As Integer = 20
	Private Const mReactTime As Double = 0.15
#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' The Alias picks the ANSI export of SHFileOperation. ByRef passes the structure as a pointer,
    ''' which is what the shell function takes.
    ''' </summary>
    Private Declare Function SHFileOperation Lib "shell32.dll" Alias "SHFileOperationA" (ByRef lpFileOp As SHFILEOPSTRUCT) As Integer

    ''' <summary>
    ''' These are the shell's operation and flag values. Flags combine with Or, so 64 Or 16 = 80
    ''' sends the files to the Recycle Bin without a confirmation prompt.
    ''' </summary>
    Private Const FO_DELETE As Short = 3              'Determines operation (delete)
    Private Const FOF_ALLOWUNDO As Short = 64          'Determines delete to recyclebin
    Private Const FOF_NOCONFIRMATION As Short = 16        'Determines if confirming and etc. windows appear

    ''' <summary>
    ''' The enum members reuse the form's constants, so each value is defined in one place only.
    ''' </summary>
    Private Enum wFuncs As Short
        FO_DELETE = frmMain.FO_DELETE
    End Enum

    ''' <summary>
    ''' FILEOP_FLAGS groups the two flag constants so they can be combined as one typed value.
    ''' </summary>
    Private Enum FILEOP_FLAGS As Short
        FOF_ALLOWUNDO = frmMain.FOF_ALLOWUNDO
        FOF_NOCONFIRMATION = frmMain.FOF_NOCONFIRMATION
    End Enum

    ''' <summary>
    ''' InitializeComponent creates and lays out every WithEvents control below. Code placed before
    ''' that call would find them all Nothing.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' disposing is True only on an explicit Dispose call, not during finalization. Only then
        ' is it safe to dispose the managed components container.
        If disposing Then
            ' components can be Nothing when the designer added no components that need it.
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' The base form is disposed last, after the components it holds have been released.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Because these fields are WithEvents, Handles clauses can attach to them, and handlers follow
    ''' a control when the field is given a new object.
    ''' </summary>
    Friend WithEvents cInfo As System.Windows.Forms.ToolBarButton
    Friend WithEvents lSize As System.Windows.Forms.Label
    Friend WithEvents FineResolution As Editor.ucSlider
    Friend WithEvents ToolTips As System.Windows.Forms.ToolTip
    Friend WithEvents mnuInfo As System.Windows.Forms.MenuItem
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents cEndFrRev As System.Windows.Forms.Button
    Friend WithEvents cEndFrFwd As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cStrtFrFwd As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents cStrtFrRev As System.Windows.Forms.Button
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOpen As System.Windows.Forms.MenuItem
    Friend WithEvents mnuExit As System.Windows.Forms.MenuItem
    Friend WithEvents PanelFine As System.Windows.Forms.Panel
    Friend WithEvents statBar As System.Windows.Forms.StatusBar
    Friend WithEvents statMain As System.Windows.Forms.StatusBarPanel
    Friend WithEvents mnuSave As System.Windows.Forms.MenuItem
    Friend WithEvents cDn As System.Windows.Forms.ToolBarButton
    Friend WithEvents dlgOpenFile As System.Windows.Forms.OpenFileDialog
    Friend WithEvents cUp As System.Windows.Forms.ToolBarButton
    Friend WithEvents dlgSaveFile As System.Windows.Forms.SaveFileDialog
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents mainTabs As System.Windows.Forms.TabControl
    Friend WithEvents tabPlayer As System.Windows.Forms.TabPage
    Friend WithEvents cSplitBrw As System.Windows.Forms.Button
    Friend WithEvents tabTrace As System.Windows.Forms.TabPage
    ''' <summary>
    ''' This is the ActiveX interop wrapper for Windows Media Player, used as an ordinary WinForms
    ''' control.
    ''' </summary>
    Friend WithEvents mPlayer As AxWMPLib.AxWindowsMediaPlayer
    Friend WithEvents tSplitName As System.Windows.Forms.TextBox
    Friend WithEvents rtfTrace As System.Windows.Forms.RichTextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents panSegments As System.Windows.Forms.Panel
    Friend WithEvents tFile2Split As System.Windows.Forms.TextBox
    Friend WithEvents lvPositions As System.Windows.Forms.ListView
    Friend WithEvents colStart As System.Windows.Forms.ColumnHeader
    Friend WithEvents colEnd As System.Windows.Forms.ColumnHeader
    Friend WithEvents cbSize As System.Windows.Forms.ComboBox
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents statDur As System.Windows.Forms.StatusBarPanel
    Friend WithEvents tabJoin As System.Windows.Forms.TabPage
    Friend WithEvents cSort As System.Windows.Forms.ToolBarButton
    Friend WithEvents numPcs As System.Windows.Forms.NumericUpDown
    Friend WithEvents cJoin As System.Windows.Forms.ToolBarButton
    Friend WithEvents numHr As System.Windows.Forms.NumericUpDown
    Friend WithEvents cClear As System.Windows.Forms.ToolBarButton
    Friend WithEvents numMin As System.Windows.Forms.NumericUpDown
    Friend WithEvents cRemove As System.Windows.Forms.ToolBarButton
    Friend WithEvents numSec As System.Windows.Forms.NumericUpDown
    Friend WithEvents chkAuto As System.Windows.Forms.CheckBox
    Friend WithEvents cOpen As System.Windows.Forms.ToolBarButton
    Friend WithEvents cSplit As System.Windows.Forms.Button
    Friend WithEvents lvFiles As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents radSize As System.Windows.Forms.RadioButton
    Friend WithEvents radPieces As System.Windows.Forms.RadioButton
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents radTime As System.Windows.Forms.RadioButton
    Friend WithEvents mnuSaveX As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents mnuHelp As System.Windows.Forms.MenuItem
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents tabSplit As System.Windows.Forms.TabPage
    Friend WithEvents MenuItem7 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCheckUpdate As System.Windows.Forms.MenuItem
    Friend WithEvents mnuPlaySel As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' The field is named Timer, so inside this class the bare name refers to the field. That is
    ''' why its type, and any other use of the class, is written out in full.
    ''' </summary>
    Friend WithEvents Timer As System.Windows.Forms.Timer
    Friend WithEvents mnuPlayUns As System.Windows.Forms.MenuItem
    Friend WithEvents chkDel As System.Windows.Forms.CheckBox
    Friend WithEvents MenuItem8 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTestSeg As System.Windows.Forms.MenuItem
    Friend WithEvents MPcontrols As Editor.ucMPcontrols
    Friend WithEvents SegMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents MenuItem9 As System.Windows.Forms.MenuItem
    Friend WithEvents Helper As System.Windows.Forms.HelpProvider
    Friend WithEvents MenuItem11 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem10 As System.Windows.Forms.MenuItem
#End Region

End Class
