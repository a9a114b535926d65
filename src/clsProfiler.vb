Imports System.Windows

''' <summary>
''' Asks the catalogue program, through HTTPJolie, to select a profile.
''' </summary>
Public Class clsProfiler

    Public Shared Sub SelectProfile(ID As String)
        Try
            ' Builds the query with the ID in quotes. For example, ID 0987654321098.2 gives
            ' ?cmd="select"&pid="0987654321098.2".
            Dim result As TCPResult = clsJolie.GetResult(String.Format("?cmd=""select""&pid=""{0}""", ID))
            ' Any status other than 200 counts as failure. This includes an empty HTTPResult when
            ' nothing answered, in which case Description holds the connection error's message.
            If result.HTTPResult <> "200" Then
                ShowNotSelected(result)
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Shared Sub ShowNotSelected(result As TCPResult)
        MessageBox.Show("Profile could not be selected." & vbCrLf & result.Description, "DvdpVerify", MessageBoxButton.OK, MessageBoxImage.Error)
    End Sub

End Class
