''' <summary>
''' While Enabled, switches the open dialog's file list to DialogViewType. The Windows dialog
''' tells its owner when it is idle (WM_ENTERIDLE, with the dialog's window); the view is then set
''' once for each time the dialog opens, by a WM_COMMAND to the shell view inside it. A dialog
''' that sends no WM_ENTERIDLE is left as it is.
''' </summary>
Public Class cOpenFileDialogExt

    Public Enum DialogViewTypes
        Thumbnails = &H702D
    End Enum

    Public DialogViewType As DialogViewTypes

    Private Const WM_ENTERIDLE As Integer = &H121
    Private Const WM_COMMAND As Integer = &H111
    Private mEnabled As Boolean
    Private mViewSet As Boolean

    Private Declare Auto Function FindWindowEx Lib "user32.dll" (ByVal hwndParent As IntPtr, ByVal hwndChildAfter As IntPtr, ByVal lpszClass As String, ByVal lpszWindow As String) As IntPtr
    Private Declare Auto Function SendMessage Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr

    Public Property Enabled() As Boolean
        Get
            Return mEnabled
        End Get
        Set(ByVal Value As Boolean)
            mEnabled = Value
            mViewSet = False
        End Set
    End Property

    Public Sub WndProc(ByRef m As Message)
        If Not mEnabled OrElse mViewSet OrElse m.Msg <> WM_ENTERIDLE Then Exit Sub

        Dim View As IntPtr = FindWindowEx(m.LParam, IntPtr.Zero, "SHELLDLL_DefView", Nothing)
        If View <> IntPtr.Zero Then
            SendMessage(View, WM_COMMAND, New IntPtr(DialogViewType), IntPtr.Zero)
            mViewSet = True
        End If
    End Sub

End Class
