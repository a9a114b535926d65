' Shows a list of prompt/value entries as a grid of check-box and text-box rows, gives each entry
' a three-state verification mark, and combines those marks into one list status. m_ItemsList
' holds the entries, and DisplayGrid rebuilds every row from it. Handlers find their entry through
' the row number of the clicked or edited control, which equals the entry's list index. Each row
' adds its check box and then its text box, so grid child Row*2 is the check box and Row*2+1 is
' the text box. Clicks, edits and Ctrl/Alt mouse gestures change an entry, recolor its text box
' and recompute Status; Ctrl+Up/Down reorders entries and appends a marker entry that is not
' counted against MaxItems.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media

Public Class ucTextList
    ''' <summary>
    ''' One list entry. Checked is Nothing for unverified, True for verified and False for
    ''' corrected, and the coloring and status code all read it this way.
    ''' </summary>
    Friend Structure PromptValue
        Dim Checked As Boolean?
        Dim OriginalValue As String
        Dim Prompt As String
        Dim Value As String
        Dim Locked As Boolean
        Friend Sub New(Prompt As String, Value As String)
            Me.New(Prompt, Value, Nothing, False)
        End Sub
        ''' <summary>
        ''' OriginalValue is captured here, once, so that ResetValue can restore the text later.
        ''' </summary>
        Friend Sub New(Prompt As String, Value As String, Checked As Boolean?, Locked As Boolean)
            Me.Checked = Checked
            Me.Prompt = Prompt
            Me.Value = Value
            Me.OriginalValue = Value
            Me.Locked = Locked
        End Sub
    End Structure

    Public Event AllReset(sender As Object)
    Public Event AllVerified(sender As Object)
    Friend Event StatusChanged(Sender As Object, Status As eCheckStatus)
    ''' <summary>
    ''' Starts as Verified, so a list whose entries are all verified never raises StatusChanged or
    ''' sets a grid background.
    ''' </summary>
    Private m_Status As eCheckStatus = eCheckStatus.Verified
    ReadOnly Property Status As eCheckStatus
        Get
            Return m_Status
        End Get
    End Property
    Private WithEvents dummy As TextBox
    Private m_ItemsList As New List(Of PromptValue)
    Private Const cReordered = "* Items re-ordered *"
    Private m_Reordered As Boolean
    ''' <summary>
    ''' Its Checked is False, so once the marker is in the list it counts as corrected. For example,
    ''' two verified entries plus the marker give Corrected.
    ''' </summary>
    Private m_ReorderedPv As New PromptValue(cReordered, "", False, False)

    Friend Property ItemsCanBeAdded As Boolean = False
    Friend Property ItemsCanBeReordered As Boolean = False
    Friend Property MaxItems As Integer = 99
    Friend Property StandardPrompt As String = String.Empty

    Friend ReadOnly Property Count As Integer
        Get
            Return m_ItemsList.Count
        End Get
    End Property

    ''' <summary>
    ''' RowId is the row count before the new row is added, so it equals the entry's index as long
    ''' as rows are built in list order.
    ''' </summary>
    Private Sub AddGridItem(Prompt As String, Value As String, Checked As Boolean?, Locked As Boolean)
        Try
            With grdText
                Dim R As New RowDefinition
                R.Height = GridLength.Auto
                Dim RowId As Integer = grdText.RowDefinitions.Count
                .RowDefinitions.Add(R)
                Dim Cb As New CheckBox
                Cb.Content = Prompt
                Cb.Margin = New Thickness(0, 0, 5, 0)
                Cb.IsChecked = Checked
                AddHandler Cb.Click, AddressOf Cb_Click
                Cb.Tag = RowId
                Dim Tb As New TextBox
                Tb.Text = Value
                Tb.BorderBrush = Brushes.LightGray
                Tb.Tag = RowId
                Tb.MaxWidth = 500
                Tb.MinWidth = 50
                Tb.AcceptsReturn = True
                Tb.TextWrapping = TextWrapping.Wrap

                If Locked Then
                    Tb.IsEnabled = False
                    Cb.IsChecked = True
                    Cb.IsEnabled = False
                    Cb.Foreground = Brushes.Gray
                End If

                ' The marker row shows its prompt as bold, read-only text and leaves the check box
                ' without a label.
                If Prompt = cReordered Then
                    Tb.IsEnabled = False
                    Tb.Text = Prompt
                    Tb.FontWeight = FontWeights.Bold
                    Cb.Content = String.Empty
                End If

                .Children.Add(Cb)
                .Children.Add(Tb)

                Grid.SetRow(Cb, RowId)
                Grid.SetRow(Tb, RowId)
                Grid.SetColumn(Tb, 1)

                ' Called once for each row during a rebuild, so the list status is recomputed
                ' after each row is added.
                SetTextboxBackground(Cb)

                ' Handlers are attached only after the text is set, so filling the text box during
                ' a rebuild does not trigger Tb_TextChanged and does not mark the entry corrected.
                AddHandler Tb.KeyUp, AddressOf Tb_Keyup
                AddHandler Tb.TextChanged, AddressOf Tb_TextChanged
                AddHandler Tb.PreviewMouseUp, AddressOf Preview_MouseUp
                AddHandler Cb.PreviewMouseUp, AddressOf Preview_MouseUp
            End With
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Friend Sub AddListItem(Prompt As String, Value As String)
        AddListItem(Prompt, Value, False)
    End Sub
    Friend Sub AddListItem(Prompt As String, Value As String, Locked As Boolean)
        Try
            Dim Checked As Boolean?
            If Locked Then
                Checked = True
            Else
                Checked = Nothing
            End If

            ' While the marker is present it sits in the list but is not an entry, so the limit is
            ' raised by one. For example, with MaxItems 3 and a reordered list, a fourth entry
            ' plus the marker (five items) is refused.
            Dim i As Integer = If(m_Reordered = True, 1, 0)
            ' The limit is enforced only when ItemsCanBeAdded is set, and entries added after a
            ' reorder go below the marker.
            If ItemsCanBeAdded AndAlso m_ItemsList.Count = MaxItems + i Then
                Exit Sub
            End If

            m_ItemsList.Add(New PromptValue(Prompt, Value, Checked, Locked))
            DisplayGrid()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The click has already toggled the box; this overrides it from the stored state, so
    ''' unverified and corrected become verified and verified becomes corrected. A click never
    ''' returns an entry to unverified.
    ''' </summary>
    Private Sub Cb_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim Cb As CheckBox = CType(sender, CheckBox)
            Dim Row As Integer = Cb.GetValue(Grid.RowProperty)
            Dim PV As PromptValue = m_ItemsList(Row)
            If Not PV.Checked.HasValue Then
                Cb.IsChecked = True
            Else
                If PV.Checked Then
                    Cb.IsChecked = False
                Else
                    Cb.IsChecked = True
                End If
            End If

            PV.Checked = Cb.IsChecked
            m_ItemsList(Row) = PV
            SetTextboxBackground(Cb)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Scans entries in order and stops at the first one that is not verified, so whichever of an
    ''' unverified or a corrected entry comes first decides the status.
    ''' </summary>
    Private Sub CheckListStatus()
        Try
            Dim NewStatus As eCheckStatus = eCheckStatus.Verified
            For Each PV As PromptValue In m_ItemsList
                If Not PV.Checked.HasValue Then
                    NewStatus = eCheckStatus.Unverified
                    Exit For
                ElseIf Not PV.Checked = True Then
                    NewStatus = eCheckStatus.Corrected
                    Exit For
                End If
            Next

            ' The event and the grid background change only when the status really changes.
            If NewStatus <> m_Status Then
                m_Status = NewStatus
                RaiseEvent StatusChanged(Me, NewStatus)
                Select Case NewStatus
                    Case eCheckStatus.Unverified
                        grdText.Background = FindResource("UnverifiedBackground")
                    Case eCheckStatus.Verified
                        grdText.Background = FindResource("VerifiedBackground")
                    Case eCheckStatus.Corrected
                        grdText.Background = FindResource("CorrectedBackground")
                End Select
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Friend Sub Clear()
        Try
            grdText.Children.Clear()
            grdText.RowDefinitions.Clear()
            m_ItemsList.Clear()
            m_Reordered = False
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Drops every row and rebuilds from m_ItemsList, which keeps each row number equal to its list
    ''' index after any change.
    ''' </summary>
    Private Sub DisplayGrid()
        Try
            grdText.Children.Clear()
            grdText.RowDefinitions.Clear()

            Dim i As Integer = 0

            If m_Reordered Then
                ' The marker is found by its prompt, as a click may have changed its Checked, so
                ' it is added only once. It does not count as an entry.
                If Not m_ItemsList.Exists(Function(PV) PV.Prompt = cReordered) Then
                    m_ItemsList.Add(m_ReorderedPv)
                End If
                i = 1
            End If

            For Each PV As PromptValue In m_ItemsList
                AddGridItem(PV.Prompt, PV.Value, PV.Checked, PV.Locked)
            Next

            ' This only hides the add button; it becomes visible again only through
            ' ucTextList_Loaded.
            If m_ItemsList.Count - i >= MaxItems Then
                btnAdd.Visibility = Visibility.Collapsed
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub SetTextboxBackground(cb As CheckBox)
        Try
            Dim Row As Integer = cb.GetValue(Grid.RowProperty)
            ' Relies on the check-box/text-box pairing per row to reach the text box at Row*2+1.
            Dim Tb As TextBox = grdText.Children(Row * 2 + 1)
            If Not cb.IsChecked.HasValue Then
                Tb.Background = FindResource("UnverifiedColor")
            Else
                If cb.IsChecked Then
                    Tb.Background = FindResource("VerifiedColor")
                Else
                    Tb.Background = FindResource("CorrectedColor")
                End If
            End If

            CheckListStatus()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Ctrl+Up or Ctrl+Down moves the entry of the focused text box one place. Down will not swap
    ''' it with the marker below it.
    ''' </summary>
    Private Sub Tb_Keyup(sender As Object, e As KeyEventArgs)
        Try
            If My.Computer.Keyboard.CtrlKeyDown Then
                Dim b As Boolean = False
                Dim Index As Integer = DirectCast(sender, TextBox).GetValue(Grid.RowProperty)
                If Index > -1 Then
                    Dim PV As PromptValue = m_ItemsList(Index)
                    If e.Key = Key.Up And Index > 0 Then ' move item up
                        m_ItemsList.RemoveAt(Index)
                        m_ItemsList.Insert(Index - 1, PV)
                        Index = Index - 1
                        b = True
                    ElseIf e.Key = Key.Down AndAlso Index < m_ItemsList.Count - 1 AndAlso Not m_ItemsList(Index + 1).Prompt = cReordered Then ' move item down
                        m_ItemsList.RemoveAt(Index)
                        m_ItemsList.Insert(Index + 1, PV)
                        Index = Index + 1
                        b = True
                    End If
                    If b Then
                        m_Reordered = True
                        ' The rebuild appends the marker on the first reorder and creates new
                        ' controls, so focus is set again on the moved entry's new text box.
                        DisplayGrid()
                        CType(grdText.Children(Index * 2 + 1), TextBox).Focus()
                        e.Handled = True
                    End If
                End If
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only left-button releases count. Ctrl+Alt resets all entries, Ctrl alone resets the clicked
    ''' row, and Alt alone verifies all; each marks the event handled.
    ''' </summary>
    Private Sub Preview_MouseUp(sender As Object, e As MouseButtonEventArgs)
        Try
            If e.ChangedButton = MouseButton.Left Then
                If My.Computer.Keyboard.AltKeyDown AndAlso My.Computer.Keyboard.CtrlKeyDown Then
                    ResetAll()
                    RaiseEvent AllReset(Me)
                    e.Handled = True
                ElseIf My.Computer.Keyboard.CtrlKeyDown Then
                    Dim Index As Integer
                    If TypeOf sender Is TextBox Then
                        Index = DirectCast(sender, TextBox).GetValue(Grid.RowProperty)
                    Else
                        Index = DirectCast(sender, CheckBox).GetValue(Grid.RowProperty)
                    End If
                    ResetValue(Index)
                    ' ResetValue changes only the list, so the grid is rebuilt to show the
                    ' restored text and mark.
                    DisplayGrid()
                    e.Handled = True
                ElseIf My.Computer.Keyboard.AltKeyDown Then
                    VerifyAll()
                    RaiseEvent AllVerified(Me)
                    e.Handled = True
                End If
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub ResetValue(SelectedRow As Integer)
        Try
            Dim PV As PromptValue = m_ItemsList(SelectedRow)
            ' Locked is left unchanged and a locked entry stays verified; the value goes back to
            ' the one captured when the entry was created.
            PV.Value = PV.OriginalValue
            If Not PV.Locked Then PV.Checked = Nothing
            m_ItemsList(SelectedRow) = PV
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Any edit stores the new text and marks the entry corrected, even if it was unverified or
    ''' verified before.
    ''' </summary>
    Private Sub Tb_TextChanged(sender As Object, e As TextChangedEventArgs)
        Try
            Dim Tb As TextBox = CType(sender, TextBox)
            Dim Row As Integer = Tb.GetValue(Grid.RowProperty)
            Dim cb As CheckBox = CType(grdText.Children(Row * 2), CheckBox)
            Dim PV As PromptValue = m_ItemsList(Row)
            PV.Value = Tb.Text
            PV.Checked = False
            m_ItemsList(Row) = PV
            cb.IsChecked = False
            SetTextboxBackground(cb)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub ucTextList_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            Dim maxcount As Integer = MaxItems
            ' Checks for the marker entry itself rather than m_Reordered, giving the same one-item
            ' allowance as AddListItem.
            If m_ItemsList.Exists(Function(PV) PV.Prompt = cReordered) Then
                maxcount += 1
            End If

            If ItemsCanBeAdded AndAlso m_ItemsList.Count < maxcount Then
                btnAdd.Visibility = Visibility.Visible
            Else
                btnAdd.Visibility = Visibility.Collapsed
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub btnAdd_Click(sender As Object, e As RoutedEventArgs) Handles btnAdd.Click
        Try
            AddListItem(StandardPrompt, String.Empty)
            CheckListStatus()

            ' The new entry is the last in the list, even after a reorder, so its text box is
            ' child (Count-1)*2+1. For example, with three items it is child 5.
            Dim Index As Integer = (m_ItemsList.Count - 1) * 2 + 1
            CType(Me.grdText.Children(Index), TextBox).Focus()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only unverified entries become verified; corrected entries stay corrected.
    ''' </summary>
    Public Sub VerifyAll()
        Try
            For i = 0 To m_ItemsList.Count - 1
                Dim PV As PromptValue = m_ItemsList(i)
                If PV.Checked Is Nothing Then
                    PV.Checked = True
                End If
                m_ItemsList(i) = PV
            Next
            DisplayGrid()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Resets each entry through ResetValue and then rebuilds the grid once at the end.
    ''' </summary>
    Public Sub ResetAll()
        Try
            For i = 0 To m_ItemsList.Count - 1
                ResetValue(i)
            Next
            DisplayGrid()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

End Class
