Imports System.Globalization
Imports System.IO
Imports System.Text
Imports AsyncOps

''' <summary>
''' Saves, splits, joins and describes the media files of one format with ffmpeg and ffprobe.
''' Each tool's command line and output go to the form's trace.
''' </summary>
Public MustInherit Class AbstractMediaHandler

    Public Enum Mode
        SaveSelected
        DeleteSelected
    End Enum

    Private mOwner As frmMain
    Private mInputFile As String
    Private mExtension As String
    Private mDescription As String
    Private mCodecs As String
    Private mOptions As New Hashtable

    ''' <summary>
    ''' Codecs are the ffmpeg arguments that encode video and audio into the format.
    ''' </summary>
    Protected Sub New(ByVal Owner As frmMain, ByVal InputFile As String, ByVal Extension As String, ByVal Description As String, ByVal Codecs As String)
        mOwner = Owner
        mInputFile = InputFile
        mExtension = Extension
        mDescription = Description
        mCodecs = Codecs
    End Sub

    Public ReadOnly Property InputFile() As String
        Get
            Return mInputFile
        End Get
    End Property

    ''' <summary>
    ''' The options "FrameAccurate" (cut at the exact times by encoding again) and "ForceJoin"
    ''' (join files whose streams differ by encoding them again); False until set.
    ''' </summary>
    Default Public Property Item(ByVal Name As String) As Boolean
        Get
            Return CBool(mOptions(Name))
        End Get
        Set(ByVal Value As Boolean)
            mOptions(Name) = Value
        End Set
    End Property

    ''' <summary>
    ''' The extension, such as ".mpg", or with IncludeDesc the description for a dialog filter.
    ''' </summary>
    Public Function Extension(ByVal IncludeDesc As Boolean) As String
        If IncludeDesc Then Return mDescription
        Return mExtension
    End Function

    ''' <summary>
    ''' ffmpeg edits and splits by size every format handled here.
    ''' </summary>
    Public Function IsSupported(ByVal Feature As String) As Boolean
        Return Feature = "Editing" OrElse Feature = "SizeSplit"
    End Function

    ''' <summary>
    ''' Part Index of a split: the name without its extension, "_" and the part number, in the
    ''' handler's format, beside the input when the name has no folder. Index 0 gives the name
    ''' that the parts are numbered from.
    ''' </summary>
    Public Function GetSplitName(ByVal Name As String, Optional ByVal Index As Integer = 0) As String
        Return SplitName(Name, If(Index > 0, "_" & Index.ToString("000"), ""))
    End Function

    Private Function SplitName(ByVal Name As String, ByVal Suffix As String) As String
        Dim Folder As String = Path.GetDirectoryName(Name)
        If Len(Folder) = 0 Then Folder = Path.GetDirectoryName(mInputFile)
        Return Path.Combine(Folder, Path.GetFileNameWithoutExtension(Name) & Suffix & mExtension)
    End Function

    ''' <summary>
    ''' Writes the segments of the input, Start to Finish, one after another into OutFile: copied
    ''' from the key frame at or before each Start, or with FrameAccurate encoded again from Start
    ''' exactly. The caller hands over the parts to keep in either mode.
    ''' </summary>
    Public Function Save(ByVal OutFile As String, ByVal Segments() As Segment, ByVal SaveMode As Mode) As Boolean
        If Not Me("FrameAccurate") Then
            ' A concat list's in and out points are in the input's own time, which begins at its
            ' start time (not 0 in an MPEG file).
            Dim Offset As Double = Val(Probe("-show_entries format=start_time", mInputFile))
            Return Concat(Array.ConvertAll(Segments, Function(S) Entry(mInputFile) & vbLf & "inpoint " & Num(S.Start + Offset) & vbLf & "outpoint " & Num(S.Finish + Offset)), OutFile)
        End If

        Dim Parts(UBound(Segments)) As String
        Save = True
        For i As Integer = 0 To UBound(Segments)
            Parts(i) = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & mExtension)
            Save = Save AndAlso Cut(Segments(i).Start, Segments(i).Finish - Segments(i).Start, Parts(i))
        Next
        Save = Save AndAlso Concat(Array.ConvertAll(Parts, AddressOf Entry), OutFile)
        For Each Part As String In Parts
            File.Delete(Part)
        Next
    End Function

    ''' <summary>
    ''' Writes the files one after another into OutFile: copied as they are, or with ForceJoin
    ''' encoded again at the first file's picture size, so that files whose streams differ join.
    ''' </summary>
    Public Function Join(ByVal Files() As String, ByVal OutFile As String) As Boolean
        ' A concat list ends quietly at a file that can't be opened.
        For Each F As String In Files
            If Not File.Exists(F) Then
                mOwner.UpdateRTF(F & ": not found" & vbCrLf, MessageType.Failure)
                Return False
            End If
        Next
        If Not Me("ForceJoin") Then Return Concat(Array.ConvertAll(Files, AddressOf Entry), OutFile)

        Dim Inputs As New StringBuilder
        Dim Filter As New StringBuilder
        Dim Size As String = Probe("-select_streams v:0 -show_entries stream=width,height", Files(0))
        For i As Integer = 0 To UBound(Files)
            Inputs.Append(" -i " & Quote(Files(i)))
            Filter.AppendFormat("[{0}:v:0]scale=s={1},setsar=1[v{0}];", i, Size)
        Next
        For i As Integer = 0 To UBound(Files)
            Filter.AppendFormat("[v{0}][{0}:a:0]", i)
        Next
        Filter.AppendFormat("concat=n={0}:v=1:a=1[v][a]", Files.Length)
        Return Ffmpeg(Inputs.ToString & " -filter_complex " & Quote(Filter.ToString) & " -map ""[v]"" -map ""[a]"" " & mCodecs & " " & Quote(OutFile))
    End Function

    ''' <summary>
    ''' Splits the input into parts of PartSeconds each, the last one holding what is left.
    ''' </summary>
    Public Function Split(ByVal Name As String, ByVal PartSeconds As Double, ByVal Duration As Double) As Boolean
        Return SplitParts(Name, PartSeconds) IsNot Nothing
    End Function

    Public Function Split(ByVal Name As String, ByVal Pieces As Short, ByVal Duration As Double) As Boolean
        Return Split(Name, Duration / Pieces, Duration)
    End Function

    ''' <summary>
    ''' Splits the input into parts of at most SizeKB: first of the length that the input's
    ''' average rate gives that size, then shorter, until no part is larger.
    ''' </summary>
    Public Function Split(ByVal Name As String, ByVal SizeKB As Integer) As Boolean
        Dim Duration As Double = Val(Probe("-show_entries format=duration", mInputFile))
        Dim Limit As Long = SizeKB * 1024L
        Dim Parts() As String

        If Duration = 0 Then Return False
        Dim PartSeconds As Double = Duration * Limit / New FileInfo(mInputFile).Length
        Do
            Parts = SplitParts(Name, PartSeconds)
            If Parts Is Nothing Then Return False
            Dim Largest As Long = Parts.Max(Function(Part) New FileInfo(Part).Length)
            If Largest <= Limit Then Return True
            PartSeconds *= Limit / Largest * 0.9
            If PartSeconds < 0.1 Then Return False
        Loop
    End Function

    ''' <summary>
    ''' Splits the input at each multiple of PartSeconds, copied from the key frame that follows
    ''' it, or with FrameAccurate encoded again with a key frame there; returns the parts written,
    ''' Nothing on failure.
    ''' </summary>
    Private Function SplitParts(ByVal Name As String, ByVal PartSeconds As Double) As String()
        Dim List As String = Path.GetTempFileName()
        Dim Pattern As String = SplitName(Name, "_%03d")
        Dim Coding As String = "-c copy"
        If Me("FrameAccurate") Then Coding = mCodecs & " -force_key_frames expr:gte(t,n_forced*" & Num(PartSeconds) & ")"

        If Ffmpeg("-i " & Quote(mInputFile) & " " & Coding & " -f segment -segment_time " & Num(PartSeconds) & " -reset_timestamps 1 -segment_start_number 1 -segment_list " & Quote(List) & " " & Quote(Pattern)) Then
            SplitParts = Array.ConvertAll(File.ReadAllLines(List), Function(Part) Path.Combine(Path.GetDirectoryName(Pattern), Part))
        End If
        File.Delete(List)
    End Function

    ''' <summary>
    ''' The input's streams and duration, into the trace.
    ''' </summary>
    Public Sub ShowInfo()
        ShowInfo(New String() {mInputFile})
    End Sub

    Public Sub ShowInfo(ByVal Files() As String)
        For Each F As String In Files
            Run("ffprobe", "-v error -show_entries format=filename,format_long_name,duration,size,bit_rate:stream=index,codec_type,codec_long_name,width,height,r_frame_rate,sample_rate,channels " & Quote(F))
        Next
    End Sub

    ''' <summary>
    ''' Encodes Length seconds of the input from Start, exactly, into OutFile.
    ''' </summary>
    Private Function Cut(ByVal Start As Double, ByVal Length As Double, ByVal OutFile As String) As Boolean
        Return Ffmpeg("-ss " & Num(Start) & " -i " & Quote(mInputFile) & " -t " & Num(Length) & " " & mCodecs & " " & Quote(OutFile))
    End Function

    ''' <summary>
    ''' Copies what the lines of ffmpeg's concat list name, one after another, into OutFile.
    ''' </summary>
    Private Function Concat(ByVal Lines() As String, ByVal OutFile As String) As Boolean
        Dim List As String = Path.GetTempFileName()
        File.WriteAllLines(List, Lines)
        Concat = Ffmpeg("-f concat -safe 0 -i " & Quote(List) & " -c copy " & Quote(OutFile))
        File.Delete(List)
    End Function

    Private Shared Function Entry(ByVal File As String) As String
        Return "file '" & Path.GetFullPath(File).Replace("'", "'\''") & "'"
    End Function

    Private Function Ffmpeg(ByVal Arguments As String) As Boolean
        Return Run("ffmpeg", "-y -hide_banner -loglevel warning " & Arguments)
    End Function

    ''' <summary>
    ''' Runs a tool with its command line and output in the trace; True when it succeeds.
    ''' </summary>
    Private Function Run(ByVal Tool As String, ByVal Arguments As String) As Boolean
        mOwner.UpdateRTF(Tool & " " & Arguments & vbCrLf, MessageType.AsUsual)
        Return RunProgram(Tool, Arguments, AddressOf mOwner.MessageRecd) = 0
    End Function

    ''' <summary>
    ''' What ffprobe writes of the file, outside the trace.
    ''' </summary>
    Private Function Probe(ByVal Arguments As String, ByVal File As String) As String
        Dim Output As New StringBuilder
        RunProgram("ffprobe", "-v error " & Arguments & " -of csv=s=x:p=0 " & Quote(File), Sub(sender, e) If e.Type = "S" Then Output.Append(e.Text))
        Return Output.ToString
    End Function

    Private Shared Function Num(ByVal Seconds As Double) As String
        Return Seconds.ToString("0.###", CultureInfo.InvariantCulture)
    End Function

    Private Shared Function Quote(ByVal Text As String) As String
        Return """" & Text & """"
    End Function

End Class
