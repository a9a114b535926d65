Imports System.Windows.Controls

Public Class ucTabHeader
    Private m_Status As modCommon.eCheckStatus = modCommon.eCheckStatus.Unverified
    ''' <summary>
    ''' The setter redraws the lights at once, so the visible light always matches the stored
    ''' status.
    ''' </summary>
    Friend Property Status() As modCommon.eCheckStatus
        Get
            Return m_Status
        End Get
        Set(Value As modCommon.eCheckStatus)
            m_Status = Value
            Call SetLights(m_Status)
        End Set
    End Property

    ''' <summary>
    ''' All three images are hidden first, then yellow, green or red is shown for Unverified,
    ''' Verified or Corrected. Any other value leaves none visible.
    ''' </summary>
    Private Sub SetLights(ByVal Status As modCommon.eCheckStatus)

        Try
            imgGreen.Visibility = Windows.Visibility.Collapsed
            imgYellow.Visibility = Windows.Visibility.Collapsed
            imgRed.Visibility = Windows.Visibility.Collapsed

            Select Case Status
                Case modCommon.eCheckStatus.Unverified
                    imgYellow.Visibility = Windows.Visibility.Visible
                Case modCommon.eCheckStatus.Verified
                    imgGreen.Visibility = Windows.Visibility.Visible
                Case modCommon.eCheckStatus.Corrected
                    imgRed.Visibility = Windows.Visibility.Visible
            End Select
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Header reads and writes txtHeader directly and keeps no separate copy.
    ''' </summary>
    Friend Property Header() As String
        Get
            Return txtHeader.Text
        End Get
        Set(Value As String)
            txtHeader.Text = Value
        End Set
    End Property
End Class
