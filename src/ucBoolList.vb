' Shows a checklist of tri-state items and separators, and combines the item states into one
' status that sets the list colour and is reported to the owner. Each added item's StatusChanged
' goes to ItemStatusChanged, which rescans every item and raises StatusChanged only when the
' combined status changes. An Alt-click verifies unanswered items and a Ctrl+Alt-click resets them
' all, and each raises its own event afterwards.
Imports System.Windows

Public Class ucBoolList
    Public Event StatusChanged(ByVal sender As Object, ByVal Status As modCommon.eCheckStatus)
    Public Event AllReset(ByVal sender As Object)
    Public Event AllVerified(ByVal Sender As Object)

    ''' <summary>
    ''' Starts as Verified, which is also what ItemStatusChanged works out for a list with no items.
    ''' </summary>
    Private m_Status As modCommon.eCheckStatus = modCommon.eCheckStatus.Verified

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public ReadOnly Property Status() As modCommon.eCheckStatus
        Get
            Return m_Status
        End Get
    End Property

    Public Sub Clear()

        lstItems.Items.Clear()
        m_Status = modCommon.eCheckStatus.Verified
        ' Removing the local Background value lets the list fall back to its style or default
        ' brush instead of keeping the last status colour.
        lstItems.ClearValue(Controls.Control.BackgroundProperty)

    End Sub

    Public Sub AddItem(ByVal [Checked] As Boolean?, ByVal Available As Boolean, ByVal [Text] As String)
        Dim uItem As ucBoolItem

        Try
            ' The stored status becomes Unverified at once, but the combined status is not worked
            ' out again and no event is raised until an item reports a change.
            m_Status = eCheckStatus.Unverified
            uItem = New ucBoolItem([Checked], Available, [Text])
            AddHandler uItem.StatusChanged, AddressOf ItemStatusChanged
            lstItems.Items.Add(uItem)

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Public Sub AddSeparator()

        lstItems.Items.Add(New Controls.Separator())

    End Sub

    ''' <summary>
    ''' Checked True counts as verified, False as corrected and Nothing as unverified, and the first
    ''' Nothing ends the scan. Items True, False, True give Corrected, and True, False, Nothing give
    ''' Unverified. Separators are skipped.
    ''' </summary>
    Private Sub ItemStatusChanged(ByVal sender As Object, ByVal pStatus As eCheckStatus)
        Dim vStatus As modCommon.eCheckStatus

        Try
            'Work out the combined status of all items
            vStatus = eCheckStatus.Verified
            For Each Item As Object In lstItems.Items
                If TypeOf Item Is ucBoolItem Then
                    With DirectCast(Item, ucBoolItem)
                        If IsNothing(.Checked) Then 'Unverified
                            vStatus = eCheckStatus.Unverified
                            Exit For
                        ElseIf Not .Checked Then  'Corrected
                            vStatus = eCheckStatus.Corrected
                        End If
                    End With
                End If
            Next

            'Indicate the current status on panel
            Select Case vStatus
                Case eCheckStatus.Verified
                    lstItems.Background = FindResource("VerifiedBackground")
                Case eCheckStatus.Corrected
                    lstItems.Background = FindResource("CorrectedBackground")
                Case eCheckStatus.Unverified
                    lstItems.Background = FindResource("UnverifiedBackground")
            End Select

            'Raise the event if new status is different to current status
            If vStatus <> m_Status Then
                m_Status = vStatus
                RaiseEvent StatusChanged(Me, vStatus)
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub ucBoolList_PreviewMouseDown(sender As Object, e As Input.MouseButtonEventArgs) Handles Me.PreviewMouseDown
        Try
            If e.ChangedButton = Input.MouseButton.Left Then
                ' Ctrl+Alt is tested first because Alt alone would also match it. A left click
                ' without Alt does nothing here, and the preview event runs before the items see
                ' the click.
                If My.Computer.Keyboard.AltKeyDown AndAlso My.Computer.Keyboard.CtrlKeyDown Then
                    Call ResetAll()
                    RaiseEvent AllReset(Me)
                ElseIf My.Computer.Keyboard.AltKeyDown Then
                    Call VerifyAll()
                    RaiseEvent AllVerified(Me)
                End If
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Public Sub VerifyAll()

        Try
            For Each Item As Object In lstItems.Items
                If TypeOf Item Is ucBoolItem Then
                    With DirectCast(Item, ucBoolItem)
                        ' Only unanswered items are changed, so items already set to False keep
                        ' their corrected state.
                        If Not .Checked.HasValue Then
                            .SetVerified()
                        End If
                    End With
                End If
            Next

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Public Sub ResetAll()

        Try
            For Each Item As Object In lstItems.Items
                If TypeOf Item Is ucBoolItem Then
                    DirectCast(Item, ucBoolItem).ResetValue()
                End If
            Next
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
End Class
