''' <summary>
''' Shows a single blank Notes row that starts out verified, and passes the list's status on to its
''' owner through StatusChanged.
''' </summary>
Public Class ucNotes

    Public Event StatusChanged(ByVal sender As Object, ByVal Status As modCommon.eCheckStatus)
    ''' <summary>
    ''' Starts as Verified because Load verifies its only row.
    ''' </summary>
    Private m_Status As eCheckStatus = eCheckStatus.Verified


    Public ReadOnly Property Status As Object
        Get
            Return m_Status
        End Get
    End Property

    Public Sub Load()
        Try
            lstNotes.Clear()
            lstNotes.AddListItem("Notes", "")
            lstNotes.VerifyAll()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub lstNotes_StatusChanged(ByVal Sender As Object, ByVal Status As eCheckStatus) Handles lstNotes.StatusChanged
        m_Status = lstNotes.Status
        RaiseEvent StatusChanged(Me, m_Status)
    End Sub

End Class
