Imports System.Windows

''' <summary>
''' Edits the settings in clsSettings. OK writes them back (MainWindow saves them on closing);
''' Cancel changes nothing.
''' </summary>
Public Class winSettings

    Private Sub winSettings_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            cboSearchOptions.SelectedIndex = clsSettings.SearchOptions - 1
            chkUseJolie.IsChecked = clsSettings.UseJolie
            txtIPAddress.Text = clsSettings.IPAddress
            txtPortNum.Text = clsSettings.PortNum.ToString
            txtCccPath.Text = clsSettings.CccPath
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Try
            ' Parse throws on a port that is not a whole number, so nothing is taken and the window
            ' stays open.
            Dim port As Integer = Integer.Parse(txtPortNum.Text)
            clsSettings.SearchOptions = CType(cboSearchOptions.SelectedIndex + 1, clsSettings.ESearchOptions)
            clsSettings.UseJolie = chkUseJolie.IsChecked.GetValueOrDefault()
            clsSettings.IPAddress = txtIPAddress.Text.Trim
            clsSettings.PortNum = port
            clsSettings.CccPath = txtCccPath.Text.Trim
            DialogResult = True
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

End Class
