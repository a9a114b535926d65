''' <summary>
''' Holds state shared across the program, such as the selected profile element that the audio and
''' subtitle lists are read from, plus the check-status values and an extension that tolerates
''' missing XML elements.
''' </summary>
Public Module modCommon

    Public g_Dict As Dictionary(Of String, XElement)
    Public g_TList As List(Of TitleID)
    Public g_SelectedProfile As XElement
    Public g_CalnorelAvailable As Boolean  ' True we we can ignore certain rules etc.
    Public g_JolieAvailable As Boolean

    Public Enum eCheckStatus
        Unverified
        Verified
        Corrected
    End Enum

    Public Structure TitleID
        Dim ID As String
        Dim Title As String
    End Structure

    <Extension()>
    Public Function ValueOrEmpty(element As XElement) As String
        Try
            ' A missing child, where Element() returned Nothing, yields an empty string instead of
            ' throwing.
            If element Is Nothing Then
                Return String.Empty
            End If

            Return element.Value
        Catch ex As Exception
            clsError.ShowError(ex)
            Return String.Empty
        End Try
    End Function

End Module
