''' <summary>
''' How the trace shows a message: black, red or blue.
''' </summary>
Public Module modMain

    Public Enum MessageType
        AsUsual
        Failure
        Success
    End Enum

End Module
