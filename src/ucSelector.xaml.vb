Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Xml.Linq

Public Class ucSelector
    Public Event IDSelected(ByVal Sender As Object, ByVal ID As String)
    ''' <summary>
    ''' Debounces typing: TextChanged restarts the timer, and the search runs on the UI thread when
    ''' a tick finally fires.
    ''' </summary>
    Private WithEvents m_SearchTimer As New System.Windows.Threading.DispatcherTimer
    Private m_SelectedId As String
    Private m_ImageOptionsTooltip As String

    Public ReadOnly Property SelectedId()
        Get
            Return m_SelectedId
        End Get
    End Property

    ''' <summary>
    ''' Clearing the text raises TextChanged, which restarts the timer. The box stays read-only
    ''' until Load unlocks it.
    ''' </summary>
    Public Sub Clear()
        Try
            txtSearch.Text = String.Empty
            txtSearch.IsReadOnly = True
            lstTitles.Items.Clear
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Flags are checked in a fixed priority, so a profile with both BluRay and DVD set to "true"
    ''' reports "BluRay". The test is case-sensitive against "true". If an expected flag element is
    ''' missing, the error is shown and an empty string is returned.
    ''' </summary>
    Private Function GetMediaType(ByVal Profile As XElement) As String
        Dim s As String = String.Empty

        Try
            Dim mt As XElement = Profile.Element("MediaTypes")

            If mt.Element("UltraHD").Value = "true" Then
                s = "UltraHD"
            ElseIf mt.Element("BluRay").Value = "true" Then
                s = "BluRay"
            ElseIf mt.Element("HDDVD").Value = "true" Then
                s = "HDDVD"
            ElseIf mt.Element("DVD").Value = "true" Then
                s = "DVD"
            ElseIf Not (mt.Element("CustomMediaType") Is Nothing) Then
                s = mt.Element("CustomMediaType").Value
            Else
                s = "Unknown"
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return s
    End Function

    ''' <summary>
    ''' Name arrives trimmed and lower-cased from both callers. The list is rebuilt from scratch
    ''' over every entry in g_Dict.
    ''' </summary>
    Private Sub ListHits(ByVal Name As String)
        Try
            lstTitles.Items.Clear()
            For i As Integer = 0 To g_Dict.Count - 1
                Dim p As XElement = g_Dict.Values(i)
                Dim t As String = p.Element("Title")

                Dim Found As Boolean = False
                ' Contains and StartsWith compare against the lower-cased title. The remaining
                ' options split Name on spaces and test each word as a whole word,
                ' case-insensitively. For example, "star war" against "Star Wars" matches "star"
                ' but not "war", so AnyWord finds it and the every-word option does not.
                Select Case clsSettings.SearchOptions
                    Case clsSettings.ESearchOptions.Contains
                        Found = t.ToLower.Contains(Name)
                    Case clsSettings.ESearchOptions.StartsWith
                        Found = t.ToLower.StartsWith(Name)
                    Case Else
                        Dim Hits As Integer = 0
                        Dim Names() As String = Name.Split(" "c)
                        For Each n In Names
                            ' Escaping each word keeps characters such as "(" or "." from being
                            ' read as regex syntax.
                            If System.Text.RegularExpressions.Regex.Matches(t, String.Format("\b{0}\b", System.Text.RegularExpressions.Regex.Escape(n)), System.Text.RegularExpressions.RegexOptions.IgnoreCase).Count > 0 Then
                                Hits += 1
                            End If
                        Next

                        ' AnyWord needs one hit; every other option reaching here needs all words
                        ' to hit.
                        If clsSettings.SearchOptions = clsSettings.ESearchOptions.AnyWord Then
                            Found = Hits > 0
                        Else
                            Found = Hits = Names.Count
                        End If
                End Select

                If Found Then
                    Dim id As String = p.Element("ID")
                    Dim No As String = p.Element("CollectionNumber").Value
                    Dim yr As String = p.Element("ProductionYear").Value
                    Dim mt As String = GetMediaType(p)
                    Dim li As New ListBoxItem
                    li.Content = $"#{No} {t} ({yr}) [{mt}]"
                    ' The Tag carries the ID that the double-click handler uses as the key into
                    ' g_Dict.
                    li.Tag = id

                    ' A title equal to the whole search text goes to the top of the list. Other
                    ' hits keep the dictionary's order.
                    If t.ToLower = Name Then
                        lstTitles.Items.Insert(0, li)
                    Else
                        lstTitles.Items.Add(li)
                    End If
                End If
            Next

            If lstTitles.Items.Count = 0 Then
                txtNumHits.Text = "No hits"
            Else
                txtNumHits.Text = $"{lstTitles.Items.Count} hits"
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Public Sub Load()
        Try
            txtSearch.IsReadOnly = False
            ' The first search after Load fires 100 ms later.
            m_SearchTimer.Interval = New TimeSpan(0, 0, 0, 0, 100)
            m_SearchTimer.Start()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
End Sub

    Private Sub lstTitles_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles lstTitles.MouseDoubleClick
        Try
            If lstTitles.SelectedIndex >= 0 Then
                ' Sets the shared g_SelectedProfile before raising IDSelected, so handlers can
                ' read it at once.
                Dim Id As String = CType(lstTitles.SelectedItem, ListBoxItem).Tag
                g_SelectedProfile = g_Dict(Id)
                RaiseEvent IDSelected(Me, Id)
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub m_SearchTimer_Tick(sender As Object, e As EventArgs) Handles m_SearchTimer.Tick
        Try
            ' Stopping first makes each pause in typing produce exactly one search.
            m_SearchTimer.Stop()
            If (txtSearch.Text.Trim.Length = 0) Then
                lstTitles.Items.Clear()
                txtSearch.Focus()
                ' After this, later restarts wait one second; only Load sets the interval back to
                ' 100 ms.
                m_SearchTimer.Interval = New TimeSpan(0, 0, 0, 1)   ' 1 second timeout after no activity
            Else
                    ListHits(txtSearch.Text.Trim.ToLower)
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Escape clears the text, which triggers a delayed search through TextChanged. Enter cancels
    ''' the pending tick and searches immediately.
    ''' </summary>
    Private Sub txtSearch_KeyUp(sender As Object, e As KeyEventArgs) Handles txtSearch.KeyUp
        Try
            If e.Key = Key.Escape Then
                txtSearch.Text = String.Empty
            ElseIf e.Key = Input.Key.Enter Then
                m_SearchTimer.Stop()
                ListHits(txtSearch.Text.Trim.ToLower)
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub txtSearch_TextChanged(sender As Object, e As Controls.TextChangedEventArgs) Handles txtSearch.TextChanged
        Try
            m_SearchTimer.Stop()
            ' Stop followed by Start resets the countdown. The old hit count is blanked until the
            ' next search runs.
            m_SearchTimer.Start()
            txtNumHits.Text = String.Empty
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub swList_PreviewMouseWheel(sender As Object, e As Input.MouseWheelEventArgs) Handles swList.PreviewMouseWheel
        Try
            Dim sv As ScrollViewer = CType(sender, ScrollViewer)
            ' Delta is positive when the wheel rolls away from the user, so subtracting it scrolls
            ' up. Marking the event handled stops the default scroll from being applied as well.
            sv.ScrollToVerticalOffset(sv.VerticalOffset - e.Delta)
            e.Handled = True
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
End Class
