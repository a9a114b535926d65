' Shows the selected profile's EasterEggs value as one item in lstEasterEggs and forwards the
' list's check status through StatusChanged.
Imports System.Windows.Controls

Public Class ucEasterEggs

    Public Event StatusChanged(sender As Object, Status As modCommon.eCheckStatus)

    Public ReadOnly Property Status
        Get
            Return lstEasterEggs.Status
        End Get
    End Property

    Public Sub Load()
        ' Clearing first means repeated Load calls replace the item instead of appending another.
        lstEasterEggs.Clear()
        lstEasterEggs.AddListItem("", g_SelectedProfile.Element("EasterEggs").ValueOrEmpty)
    End Sub

    Private Sub lstEasterEggs_StatusChanged(Sender As Object, Status As modCommon.eCheckStatus) Handles lstEasterEggs.StatusChanged
        ' Passes this control as sender and the list's current Status.
        RaiseEvent StatusChanged(Me, lstEasterEggs.Status)
    End Sub

End Class
