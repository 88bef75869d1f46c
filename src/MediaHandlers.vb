''' <summary>
''' MPEG files (.mpg, .mpeg).
''' </summary>
Public Class MPGhandler
    Inherits AbstractMediaHandler

    Public Sub New(ByVal Owner As frmMain, ByVal InputFile As String)
        MyBase.New(Owner, InputFile, ".mpg", "MPEG Video", "-c:v mpeg1video -q:v 2 -c:a mp2 -b:a 192k")
    End Sub
End Class

''' <summary>
''' Windows Media files (.wmv, .asf).
''' </summary>
Public Class ASFhandler
    Inherits AbstractMediaHandler

    Public Sub New(ByVal Owner As frmMain, ByVal InputFile As String)
        MyBase.New(Owner, InputFile, ".wmv", "Windows Media Video", "-c:v wmv2 -q:v 2 -c:a wmav2 -b:a 128k")
    End Sub
End Class

''' <summary>
''' AVI files (.avi).
''' </summary>
Public Class AVIhandler
    Inherits AbstractMediaHandler

    Public Sub New(ByVal Owner As frmMain, ByVal InputFile As String)
        MyBase.New(Owner, InputFile, ".avi", "AVI Video", "-c:v mpeg4 -q:v 2 -c:a libmp3lame -b:a 192k")
    End Sub
End Class
