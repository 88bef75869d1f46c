Option Strict On
Option Explicit On
Imports System.Xml
Imports System

Module Main
    'for checking for new update

    Public mPADLoc As String = "http://updates.example/Movica_pad.xml"

    ''' <summary>
    ''' Reads the PAD feed and compares Program_Version with the running version. An automatic
    ''' check stays silent for a skipped or not newer version, while a manual check always shows
    ''' the result. Returns False unless a newer version is found.
    ''' </summary>
    Public Function CheckUpdate(Optional ByVal AutoCheck As Boolean = False) As Boolean
        Dim xD As New XmlDocument

        Try
            Dim xSettings As New XmlReaderSettings
            ' DTDs are ignored so the feed's DOCTYPE is not processed.
            xSettings.DtdProcessing = DtdProcessing.Ignore
            Using xR As XmlReader = XmlReader.Create(GetSetting("Movica", "Preferences", "UpdateFeed", mPADLoc), xSettings)
                xD.Load(xR)
            End Using
            Dim mVer As String
            Dim mNotes As String

            mVer = xD.SelectSingleNode("XML_DIZ_INFO/Program_Info/Program_Version").InnerText
            mNotes = xD.SelectSingleNode("XML_DIZ_INFO/Program_Info/Program_Change_Info").InnerText

            If Len(mVer) = 0 AndAlso AutoCheck Then Exit Function

            ' Version text that is not in dotted numeric form throws, as do a missing node and, on
            ' a manual check, an empty version. All end in the "Cannot check" message.
            Dim FoundVer As New Version(mVer)
            Dim CurrentVer As New Version(Application.ProductVersion)

            'check to see if the version was already deemed not
            'to be checked
            If AutoCheck = True Then
                If GetSetting("Movica", "Preferences", "VersionIgnored") = mVer Then
                    Exit Function
                End If

                If FoundVer.CompareTo(CurrentVer) <= 0 Then Exit Function

            End If

            Dim frmNewVer As New frmAbout

            If FoundVer.CompareTo(CurrentVer) > 0 Then
                CheckUpdate = frmNewVer.UpdateAvailable("A newer version (" & mVer & ") is available", mVer, mNotes)
            Else

                frmNewVer.UpdateAvailable("You have the latest version", "", "")
            End If

            frmNewVer = Nothing

        Catch tEx As Exception
            MsgBox("Cannot check right now." & vbCrLf & "Please try again later.")

        End Try

    End Function
End Module
