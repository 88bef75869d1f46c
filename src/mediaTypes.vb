''' <summary>
''' Keeps a fixed table of two media formats, each with its extensions, and maps an extension to its
''' format or tests it against one.
''' </summary>
Public Class MediaTypes

    Structure Format
        Dim Name As String
        Dim Extensions() As String
    End Structure

    Public Formats(1) As MediaTypes.Format

    Public Sub New()

        'create wmv files

        Formats(0) = New Format

        Formats(0).Name = "Windows Media Format"

        With Formats(0)
            Formats(0).Extensions = New String(1) {}

            Formats(0).Extensions(0) = ".wmv"
            Formats(0).Extensions(1) = ".asf"

        End With

        'create MPEG files

        Formats(1) = New Format

        Formats(1).Name = "MPEG Format"

        With Formats(1)
            Formats(1).Extensions = New String(1) {}

            Formats(1).Extensions(0) = ".mpg"
            Formats(1).Extensions(1) = ".mpeg"
        End With

    End Sub

    ''' <summary>
    ''' Matching is exact and case-sensitive, dot included, so ".wmv" finds Windows Media but ".WMV"
    ''' does not; with no match the result is a Format whose Name and Extensions are Nothing.
    ''' </summary>
    Public Function FindFormat(ByVal Extension As String) As Format

        Dim Chk As Integer

        For Chk = 0 To UBound(Formats)
            If Array.IndexOf(Formats(Chk).Extensions, Extension) > -1 Then Return Formats(Chk)
        Next

    End Function

    Public Function ExtSupported(ByVal SelectedFormat As Format, ByVal Extension As String) As Boolean

        If Array.IndexOf(SelectedFormat.Extensions, Extension) > -1 Then Return True

    End Function

End Class
