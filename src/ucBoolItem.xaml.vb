Imports System.Windows.Input

''' <summary>
''' One yes/no value row. The checkbox carries the verification state: Nothing is unverified, True
''' is verified, False is corrected.
''' </summary>
Public Class ucBoolItem

    'Raised whenever we get a status change (verified, corrected ...)
    Public Event StatusChanged(ByVal sender As Object, ByVal Status As eCheckStatus)

    'Stores the availability
    Private m_Available As Boolean

    'Stores availability whe the record was started (first beeing shown)
    Private m_OriginalAvailability As Boolean

    'The last know status / state of this item
    Private m_Status As eCheckStatus

    Public Property Available As Boolean
        Set(value As Boolean)
            m_Available = value

            If m_Available Then
                imgYes.Visibility = Windows.Visibility.Visible
                imgNo.Visibility = Windows.Visibility.Collapsed
            Else
                imgYes.Visibility = Windows.Visibility.Collapsed
                imgNo.Visibility = Windows.Visibility.Visible
            End If
        End Set

        Get
            Return m_Available
        End Get
    End Property

    ''' <summary>
    ''' This is the verification state, not the value itself. The yes/no value is shown by the
    ''' images.
    ''' </summary>
    Public Property Checked As Boolean?
        Set(value As Boolean?)
            chkItem.IsChecked = value
        End Set

        Get
            Return chkItem.IsChecked
        End Get
    End Property

    Public Property Text As String
        Set(value As String)
            txtValue.Text = value
        End Set

        Get
            Return txtValue.Text
        End Get
    End Property

    'Current state of record
    Private WriteOnly Property Status As eCheckStatus
        Set(value As eCheckStatus)
            ' Raised on every set, even when the state is unchanged.
            m_Status = value
            RaiseEvent StatusChanged(Me, m_Status)
        End Set
    End Property

    Public Sub New(Checked As Boolean?, Available As Boolean, Text As String)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Checked = Checked
        Me.Available = Available
        Me.Text = Text
        ' Kept so ResetValue can restore the image shown at start. The parameterless constructor
        ' leaves it False and sets no background.
        m_OriginalAvailability = Available
        ' FindResource throws if the key is not defined in reachable resources.
        txtValue.Background = FindResource("UnverifiedColor")
    End Sub

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Clicking either image flips the shown value and marks it corrected. Only the images change;
    ''' Available keeps its last set value.
    ''' </summary>
    Private Sub imgNo_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles imgNo.MouseDown
        Try 'Value Corrected

            imgNo.Visibility = Windows.Visibility.Collapsed
            imgYes.Visibility = Windows.Visibility.Visible
            chkItem.IsChecked = False
            txtValue.Background = FindResource("CorrectedColor")

            'Status changed
            Status = eCheckStatus.Corrected

        Catch exc As Exception
            clsError.ShowError(exc)
        End Try
    End Sub

    Private Sub imgYes_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles imgYes.MouseDown
        'Value Corrected
        Try
            imgYes.Visibility = Windows.Visibility.Collapsed
            imgNo.Visibility = Windows.Visibility.Visible
            chkItem.IsChecked = False
            txtValue.Background = FindResource("CorrectedColor")

            'Status changed
            Status = eCheckStatus.Corrected

        Catch exc As Exception 'Defaukt Error Handler
            clsError.ShowError(exc)
        End Try
    End Sub

    ''' <summary>
    ''' A left click cycles Unverified to Verified, Verified to Corrected, and Corrected to
    ''' Verified. No click leads back to Unverified.
    ''' </summary>
    Private Sub chkItem_PreviewMouseDown(sender As Object, e As MouseButtonEventArgs) Handles chkItem.PreviewMouseDown
        Try
            ' Only left clicks change state. Other buttons reach the checkbox unhandled.
            If e.ChangedButton <> MouseButton.Left Then Return

            'User either verifies or corrects the current value (checkbox)

            'No Id So it starts with unveriefied or corrected entry
            If Checked Is Nothing Then
                'Unverified -> Verified 
                SetVerified()

            Else
                'Verified -> Corrected / Corrected -> Verified  
                If Checked Then
                    SetCorrected()
                Else
                    SetVerified()
                End If
            End If

            ' Stops the CheckBox toggling itself, so IsChecked is set only by SetVerified and
            ' SetCorrected.
            e.Handled = True

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Friend Sub SetVerified()
        Try
            ' Checked is set before Status raises the event, so handlers reading Checked see the
            ' new state.
            Checked = True
            txtValue.Background = FindResource("VerifiedColor")

            'State change
            Status = eCheckStatus.Verified

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Friend Sub SetCorrected()
        Try
            'the check box state only indicates if the item was verified or corrected 
            Checked = False
            txtValue.Background = FindResource("CorrectedColor")

            'State change
            Status = eCheckStatus.Corrected

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns to the start: original image, Checked Nothing and the unverified colour.
    ''' </summary>
    Friend Sub ResetValue()
        Try
            If m_OriginalAvailability Then
                imgNo.Visibility = Windows.Visibility.Collapsed
                imgYes.Visibility = Windows.Visibility.Visible
            Else
                imgYes.Visibility = Windows.Visibility.Collapsed
                imgNo.Visibility = Windows.Visibility.Visible
            End If
            Checked = Nothing
            txtValue.Background = FindResource("UnverifiedColor")

            'State change
            Status = eCheckStatus.Unverified

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Preview events tunnel through this control before reaching chkItem, so Ctrl+left click on
    ''' the checkbox resets instead of cycling.
    ''' </summary>
    Private Sub ucBoolItem_PreviewMouseDown(sender As Object, e As MouseButtonEventArgs) Handles Me.PreviewMouseDown
        Try
            If e.ChangedButton <> MouseButton.Left Then Return

            'Reset the value by using LeftCtrl or RightCTRL + Left Mouse Click
            If My.Computer.Keyboard.CtrlKeyDown Then
                ResetValue()
                e.Handled = True
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

End Class
