Imports System.Collections.Concurrent
Imports System.Threading

Namespace Global.AsyncOps

    ''' <summary>
    ''' One line of a program's output. Type is "S" for standard output and "E" for the error
    ''' stream; Text is Nothing once that stream has ended.
    ''' </summary>
    Public Class DataReceivedEventArgs
        Inherits EventArgs

        Public ReadOnly Type As String
        Public ReadOnly Text As String

        Public Sub New(ByVal Type As String, ByVal Text As String)
            Me.Type = Type
            Me.Text = Text
        End Sub
    End Class

    Public Module modAsyncOps

        ''' <summary>
        ''' Runs a program and hands each line of its output, and the end of each stream, to
        ''' Receiver on the calling thread, in the order each stream gave them. The window keeps
        ''' answering while it waits. Returns the exit code, or -1 when the program can't start.
        ''' </summary>
        Public Function RunProgram(ByVal FileName As String, ByVal Arguments As String, ByVal Receiver As EventHandler(Of DataReceivedEventArgs)) As Integer
            Dim Lines As New ConcurrentQueue(Of DataReceivedEventArgs)
            Dim Line As DataReceivedEventArgs = Nothing
            Dim Ended As Integer

            Using P As New Process
                P.StartInfo = New ProcessStartInfo(FileName, Arguments)
                P.StartInfo.UseShellExecute = False
                P.StartInfo.RedirectStandardOutput = True
                P.StartInfo.RedirectStandardError = True
                AddHandler P.OutputDataReceived, Sub(sender, e) Lines.Enqueue(New DataReceivedEventArgs("S", e.Data))
                AddHandler P.ErrorDataReceived, Sub(sender, e) Lines.Enqueue(New DataReceivedEventArgs("E", e.Data))
                Try
                    P.Start()
                Catch ex As Exception
                    Receiver(Nothing, New DataReceivedEventArgs("E", FileName & ": " & ex.Message))
                    Receiver(Nothing, New DataReceivedEventArgs("E", Nothing))
                    Return -1
                End Try
                P.BeginOutputReadLine()
                P.BeginErrorReadLine()

                Do While Ended < 2
                    If Lines.TryDequeue(Line) Then
                        Receiver(P, Line)
                        If Line.Text Is Nothing Then Ended += 1
                    Else
                        Application.DoEvents()
                        Thread.Sleep(10)
                    End If
                Loop
                P.WaitForExit()
                Return P.ExitCode
            End Using
        End Function

    End Module

End Namespace
