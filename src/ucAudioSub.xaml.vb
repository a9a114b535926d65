''' <summary>
''' Shows the selected profile's audio and subtitles and folds the two lists' states into one.
''' g_SelectedProfile must be set before Load.
''' </summary>
Public Class ucAudioSub

    Public Event StatusChanged(ByVal sender As Object, ByVal Status As eCheckStatus)

    'The last know status / state of this item
    Private m_Status As eCheckStatus = eCheckStatus.Unverified ' default status

    ''' <summary>
    ''' Starts Unverified and changes only when a child list reports a status.
    ''' </summary>
    Public ReadOnly Property Status As eCheckStatus
        Get
            Return m_Status
        End Get
    End Property

    ''' <summary>
    ''' Each loader catches its own errors, so a broken audio node still lets subtitles load.
    ''' </summary>
    Public Sub Load()

        'Load the available audio / subtitle formats from the currently loaded profile
        LoadAudio()
        LoadSubtitles()

        'Done
        Return
    End Sub

    Private Sub LoadAudio()

        'Load  audio from current profile
        Try
            ' A missing Audio node or child element throws. The error is shown and the list keeps
            ' what was already added, without the empty placeholder.
            lstAudio.Clear()

            'Locate audio node
            Dim xeAudio As XElement = g_SelectedProfile.Element("Audio")

            'Read each audio entry
            For Each xeAudioEntry As XElement In xeAudio.Elements
                'Read contents
                Dim AudioContent As String = xeAudioEntry.Element("AudioContent").Value
                Dim AudioFromat As String = xeAudioEntry.Element("AudioFormat").Value
                Dim AudioChannels As String = xeAudioEntry.Element("AudioChannels").Value

                'Add
                lstAudio.AddListItem("", String.Format("{0} {1} {2}", AudioContent, AudioFromat, AudioChannels))
            Next

            'in case non of the formats are available we add an empty entry
            If lstAudio.Count = 0 Then lstAudio.AddListItem("", "")

        Catch ex As Exception
            clsError.ShowError(ex)

        End Try
    End Sub

    Private Sub LoadSubtitles()

        'Load  subtitles from current profile
        Try
            lstSubtitles.Clear()

            'Locate the Subtitles node
            Dim lstSubs As New SortedList(Of String, String)
            Dim xeSubtitles As XElement = g_SelectedProfile.Element("Subtitles")

            'We only show the name of the subtitles (but as multiple audio versions exists we collect them into a sorted list)
            For Each xeSubtitle As XElement In xeSubtitles.Elements
                ' The same name appears once per audio version. Duplicates are dropped and the
                ' keys come out sorted.
                If Not lstSubs.ContainsKey(xeSubtitle.Value) Then lstSubs.Add(xeSubtitle.Value, "")
            Next

            'Add
            For Each subtitleName As String In lstSubs.Keys
                lstSubtitles.AddListItem("", subtitleName)
            Next

            'in case non of the formats are available we add an empty entry
            If lstSubtitles.Count = 0 Then lstSubtitles.AddListItem("", "")

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Any Unverified list makes the whole Unverified. Otherwise any Corrected list gives
    ''' Corrected. Only two Verified lists give Verified. E.g. audio Verified and subtitles
    ''' Corrected gives Corrected.
    ''' </summary>
    Private Sub Lists_StatusChanged(sender As Object, Status As modCommon.eCheckStatus) Handles lstAudio.StatusChanged, lstSubtitles.StatusChanged
        'A user either verified or corrected a value
        Try
            'First, we merge the status of the two controls and then update our own status and notify the listener
            Dim statusSum As eCheckStatus = eCheckStatus.Verified

            ' Status is read late-bound through Object, so each list must expose a Status
            ' property.
            For Each ctrl As Object In New Object() {lstAudio, lstSubtitles}
                'If one of the two controls has this records unverified, we are too
                If ctrl.Status = eCheckStatus.Unverified Then
                    statusSum = eCheckStatus.Unverified
                    Exit For
                End If

                'At least one entry has been corrected
                If ctrl.Status = eCheckStatus.Corrected Then
                    statusSum = eCheckStatus.Corrected
                End If
            Next

            'Changed ?
            If statusSum <> m_Status Then
                ' Listeners are told only when the merged state really changes.
                m_Status = statusSum
                RaiseEvent StatusChanged(Me, statusSum)
            End If

        Catch ex As Exception
            clsError.ShowError(ex)

        End Try

    End Sub
End Class
