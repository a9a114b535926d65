Imports System.Windows

Public Class winAbout

    ''' <summary>
    ''' Fills the name and version from the assembly information each time the window loads. If the
    ''' title fails, the version stays blank.
    ''' </summary>
    Private Sub winAbout_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            txtName.Text = My.Application.Info.Title
            txtVersion.Text = String.Format("Version {0}", My.Application.Info.Version)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

End Class
