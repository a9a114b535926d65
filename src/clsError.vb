Imports System.Windows

Public Class clsError

    ''' <summary>
    ''' Shows the error's message. MessageBox.Show without an owner may also be called from the load
    ''' worker's thread.
    ''' </summary>
    Public Shared Sub ShowError(ex As Exception)
        MessageBox.Show(ex.Message, "DvdpVerify", MessageBoxButton.OK, MessageBoxImage.Error)
    End Sub

End Class
