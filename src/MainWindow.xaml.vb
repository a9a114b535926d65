' Drives the main verification window: a profile list is loaded from an XML export in a background
' worker, or a single profile is fetched through clsJolie, and picking a profile enables and loads
' the content tabs. LoadFile creates fresh g_Dict and g_TList and starts m_bgwLoad. DoWork fills
' them, ProgressChanged shows a running count, and RunWorkerCompleted hands them to Selector.
' Selector_IDSelected then reads g_SelectedProfile, so that global must hold the chosen profile
' before it runs. EnableJolieFunction switches between file mode and clsJolie mode from
' clsSettings.UseJolie and the result of TestJolie.
Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Xml
Imports Microsoft.Win32
Imports System.Xml.Linq

Public Class MainWindow

    ''' <summary>
    ''' Because the field is declared WithEvents, assigning a new worker in LoadFile detaches the
    ''' handlers from the previous one, so an older, still running load no longer updates the
    ''' window.
    ''' </summary>
    Private WithEvents m_bgwLoad As BackgroundWorker
    ''' <summary>
    ''' Set by LoadFile before the worker starts and read by DoWork on the worker thread.
    ''' </summary>
    Private m_Filename As String

#Region "Event handlers"
    ''' <summary>
    ''' Each content control raises StatusChanged, and its handler copies the status into the
    ''' ucTabHeader of the tab that hosts it, so the tab strip mirrors every section's check state.
    ''' </summary>
    Private Sub AudioSub_StatusChanged(sender As Object, Status As modCommon.eCheckStatus) Handles AudioSub.StatusChanged
        CType(tabAudioSubtitles.Header, ucTabHeader).Status = Status
    End Sub

    Private Sub CastCrew_StatusChanged(sender As Object, Status As modCommon.eCheckStatus) Handles CastCrew.StatusChanged
        CType(tabCastCrew.Header, ucTabHeader).Status = Status
    End Sub

    Private Sub Discs_StatusChanged(sender As Object, Status As modCommon.eCheckStatus) Handles Discs.StatusChanged
        CType(tabDiscs.Header, ucTabHeader).Status = Status
    End Sub

    Private Sub EasterEggs_StatusChanged(sender As Object, Status As modCommon.eCheckStatus) Handles EasterEggs.StatusChanged
        CType(tabEasterEggs.Header, ucTabHeader).Status = Status
    End Sub

    Private Sub Features_StatusChanged(sender As Object, Status As modCommon.eCheckStatus) Handles Features.StatusChanged
        CType(tabFeatures.Header, ucTabHeader).Status = Status
    End Sub

    Private Sub GeneralInfo_StatusChanged(sender As Object, Status As modCommon.eCheckStatus) Handles GeneralInfo.StatusChanged
        CType(tabGeneral.Header, ucTabHeader).Status = Status
    End Sub

    Private Sub Notes_StatusChanged(sender As Object, Status As modCommon.eCheckStatus) Handles Notes.StatusChanged
        CType(tabNotes.Header, ucTabHeader).Status = Status
    End Sub

    Private Sub Overview_StatusChanged(sender As Object, Status As modCommon.eCheckStatus) Handles Overview.StatusChanged
        CType(tabOverview.Header, ucTabHeader).Status = Status
    End Sub

    Private Sub btnProfile_Click(sender As Object, e As RoutedEventArgs) Handles btnProfile.Click
        Try
            clsProfiler.SelectProfile(CStr(g_SelectedProfile.Element("ID")))
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Asks the clsJolie endpoint which item is selected, then fetches that profile's XML by ID and
    ''' verifies it the same way a pick from Selector would.
    ''' </summary>
    Private Sub btnSelectJolie_Click(sender As Object, e As RoutedEventArgs) Handles btnSelectJolie.Click
        Try
            Dim result As TCPResult = clsJolie.GetResult("?cmd=""getinfo""&item=""selected""")
            If result.HTTPResult = "200" Then
                ' Only the first space-separated token of the reply is used as the profile ID, so
                ' for a reply of "123 extra" the ID is "123".
                Dim id As String = result.RawData.Split(" "c)(0)
                ' Overwriting HTTPResult with "0" turns an empty selection into the failure path
                ' below, which then shows the custom description.
                If id = String.Empty Then
                    result.HTTPResult = "0"
                    result.Description = "No profile was selected!"
                Else
                    result = clsJolie.GetResult(String.Format("?cmd=""xml""&pid=""{0}""&pers=""true""", id))
                    If result.HTTPResult = "200" Then
                        g_SelectedProfile = XElement.Parse(result.RawData)
                        ' g_SelectedProfile is assigned first because Selector_IDSelected reads
                        ' the title, year, credits and actors from it.
                        Selector_IDSelected(Nothing, id)
                    End If
                End If
            End If
            ' This is reached by any non-200 result from either request, and also by the empty-ID
            ' case.
            If result.HTTPResult <> "200" Then
                MessageBox.Show("Profile could not be loaded." & vbCrLf & result.Description, "DvdpVerify", MessageBoxButton.OK, MessageBoxImage.Error)
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub mnuTopmost_Checked(sender As Object, e As RoutedEventArgs) Handles mnuTopmost.Checked
        Topmost = True
    End Sub

    Private Sub mnuTopmost_Unchecked(sender As Object, e As RoutedEventArgs) Handles mnuTopmost.Unchecked
        Topmost = False
    End Sub

#End Region

    ''' <summary>
    ''' Returns the window to its no-profile state: the selector is cleared, the first tab is
    ''' selected, and every tab, including the selector tab, is disabled until a load or a selection
    ''' enables them again.
    ''' </summary>
    Private Sub DisableTabs()
        Try
            Selector.Clear()
            txtTitle.Text = String.Empty
            btnProfile.IsEnabled = False
            tabMain.SelectedIndex = 0
            For Each item As TabItem In tabMain.Items
                item.IsEnabled = False
                item.Style = CType(Application.Current.FindResource("DisabledStyle"), Style)
            Next
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Jolie mode is entered only when the caller allows it and the setting is still on. In that
    ''' mode the file selector and both open menus are hidden or disabled, because profiles then
    ''' come from btnSelectJolie.
    ''' </summary>
    Private Sub EnableJolieFunction(Enable As Boolean)
        Try
            If Enable AndAlso clsSettings.UseJolie Then
                btnSelectJolie.Visibility = Visibility.Visible
                Selector.Visibility = Visibility.Collapsed
                Selector.txtSearch.Text = String.Empty
                btnProfile.Visibility = Visibility.Collapsed
                tabSelector.IsEnabled = True
                tabSelector.Style = CType(Application.Current.FindResource("BlackStyle"), Style)
                mnuOpen.IsEnabled = False
                mnuReopen.IsEnabled = False
            Else
                ' In file mode the selector tab becomes usable only once a file has been loaded,
                ' which is when g_Dict exists.
                btnSelectJolie.Visibility = Visibility.Collapsed
                btnProfile.Visibility = Visibility.Visible
                mnuOpen.IsEnabled = True
                mnuReopen.IsEnabled = True
                If g_Dict IsNot Nothing Then
                    tabSelector.IsEnabled = True
                    tabSelector.Style = CType(Application.Current.FindResource("BlackStyle"), Style)
                    Selector.Visibility = Visibility.Visible
                Else
                    tabSelector.IsEnabled = False
                    tabSelector.Style = CType(Application.Current.FindResource("DisabledStyle"), Style)
                    Selector.Visibility = Visibility.Collapsed
                End If
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Remembers the file as the last used one and resets the shared collections. New collections
    ''' are created before RunWorkerAsync because DoWork captures g_Dict and g_TList at its start.
    ''' </summary>
    Private Sub LoadFile(FileName As String)
        Try
            m_Filename = FileName
            clsSettings.LastUsedFile = m_Filename
            mnuReopen.Header = String.Format("Open {0}", Path.GetFileName(clsSettings.LastUsedFile))
            tabMain.SelectedIndex = 0
            g_Dict = New Dictionary(Of String, XElement)
            g_TList = New List(Of TitleID)
            ' A new worker is made for each load instead of reusing one, since a BackgroundWorker
            ' cannot be restarted while it is busy.
            m_bgwLoad = New BackgroundWorker
            m_bgwLoad.WorkerReportsProgress = True
            m_bgwLoad.RunWorkerAsync()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

#Region "Form events"
    Private Sub MainWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        Try
            ' The font size is stored as an integer, so a fractional size is rounded when it is
            ' saved.
            clsSettings.StandardFontSize = CInt(Me.FontSize)
            clsSettings.Save()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the settings first, because the Jolie test, the font size and the reopen entry all
    ''' depend on them.
    ''' </summary>
    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            clsSettings.Load()
            If clsSettings.UseJolie AndAlso TestJolie() Then
                g_JolieAvailable = True
                EnableJolieFunction(True)
            End If
            Me.FontSize = clsSettings.StandardFontSize
            MainMenu.FontSize = FontSize
            If File.Exists(clsSettings.LastUsedFile) Then
                mnuReopen.Header = String.Format("Open {0}", Path.GetFileName(clsSettings.LastUsedFile))
                mnuReopen.Visibility = Visibility.Visible
            End If
            ' Places the title text to the right of the selector tab. ActualWidth has a value only
            ' after layout, which is why this runs in Loaded.
            txtTitle.Margin = New Thickness(tabSelector.ActualWidth + 5, 0, 0, 0)
            clsSettings.CCCrunning = CastCrew.CheckCCC()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Ctrl+T toggles the topmost menu check. That fires mnuTopmost_Checked or
    ''' mnuTopmost_Unchecked, and Handled stops the key from reaching other controls.
    ''' </summary>
    Private Sub MainWindow_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
        Try
            If My.Computer.Keyboard.CtrlKeyDown Then
                Select Case e.Key
                    Case Key.T
                        mnuTopmost.IsChecked = Not mnuTopmost.IsChecked
                        e.Handled = True
                End Select
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Returns True only when the ping reports a usable version. On any failure UseJolie is
    ''' switched off so later calls stay in file mode.
    ''' </summary>
    Private Function TestJolie() As Boolean
        Dim JOK As Boolean = False
        Try
            Dim Msg As String = String.Empty
            Dim pingVersion As Version = clsJolie.Ping()
            ' A version of 0.0 from Ping is treated as no connection, and anything below 1.12 is
            ' rejected. For example, 1.11 fails and 1.12 passes.
            If pingVersion = New Version(0, 0) Then
                Msg = "Unable to connect with HTTPJolie"
            ElseIf pingVersion < New Version(1, 12) Then
                Msg = "HTTPJolie needs to be at least version 1.12"
            Else
                JOK = True
            End If
            If Not JOK Then
                clsSettings.UseJolie = False
                MessageBox.Show(Msg, "DvdpVerify", MessageBoxButton.OK, MessageBoxImage.Error)
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return JOK
    End Function

#Region "BackgroundWorker"

    ''' <summary>
    ''' Reads DVD elements one at a time into the captured collections. Each needs ID and Title
    ''' children, and a missing child or a duplicate ID raises an exception that is caught here and
    ''' ends the load at that point.
    ''' </summary>
    Private Sub m_bgwLoad_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles m_bgwLoad.DoWork
        Try
            ' The export is streamed, and each DVD element is parsed into its own XElement rather
            ' than loading one large document.
            ' The worker keeps the collections it was started with, so a later load that
            ' replaces g_Dict and g_TList is not filled by this one.
            Dim Dict As Dictionary(Of String, XElement) = g_Dict
            Dim TList As List(Of TitleID) = g_TList
            Using xmlReader As XmlReader = XmlReader.Create(m_Filename)
                Dim ctr As Integer = 0
                Dim newElement As XElement
                Dim Key As String
                Dim T As TitleID
                ' This throws unless the root element is Collection, so any other root loads
                ' nothing.
                xmlReader.ReadStartElement("Collection")
                ' ReadToFollowing moves past the current node, so it is skipped when the reader
                ' already sits on a DVD (no whitespace before it).
                If xmlReader.Name <> "DVD" Then xmlReader.ReadToFollowing("DVD")
                Do While xmlReader.Name = "DVD"
                    ctr += 1
                    ' ReadFrom consumes the whole element and leaves the reader on the node after
                    ' it, which may be whitespace; the check at the end of the loop then moves on
                    ' to the next DVD.
                    newElement = CType(XNode.ReadFrom(xmlReader), XElement)
                    Key = newElement.Element("ID").Value
                    Dict.Add(Key, newElement)
                    T = New TitleID
                    T.ID = Key
                    T.Title = newElement.Element("Title").Value
                    TList.Add(T)
                    ' Progress is reported every 100 elements, at 100, 200 and so on, and the
                    ' count is passed as the progress value.
                    If ctr Mod 100 = 0 Then
                        CType(sender, BackgroundWorker).ReportProgress(ctr)
                    End If
                    If xmlReader.Name <> "DVD" Then xmlReader.ReadToFollowing("DVD")
                Loop
            End Using
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' ProgressPercentage here carries the element count from DoWork, not a percentage.
    ''' </summary>
    Private Sub m_bgwLoad_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles m_bgwLoad.ProgressChanged
        mnuShowProcessing.Header = e.ProgressPercentage.ToString
    End Sub

    Private Sub m_bgwLoad_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles m_bgwLoad.RunWorkerCompleted
        Try
            ' The final count comes from g_Dict, so it matches the collections that DoWork filled
            ' as long as no newer load has replaced them.
            mnuShowProcessing.Header = String.Format("{0} profiles loaded.", g_Dict.Count)
            tabSelector.IsEnabled = True
            tabSelector.Style = CType(Application.Current.FindResource("BlackStyle"), Style)
            Selector.Visibility = Visibility.Visible
            Selector.Load()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Enables every tab except the selector and calls Load on each tab's content, which is a
    ''' late-bound call, then shows the chosen title and moves to the second tab.
    ''' </summary>
    Private Sub Selector_IDSelected(Sender As Object, ID As String) Handles Selector.IDSelected
        Try
            For Each tItem As TabItem In tabMain.Items
                With tItem
                    If .Name <> "tabSelector" Then
                        .IsEnabled = True
                        If .Content IsNot Nothing Then
                            .Content.Load()
                        End If
                        .Style = CType(Application.Current.FindResource("BlackStyle"), Style)
                    End If
                End With
            Next
            With g_SelectedProfile
                txtTitle.Text = String.Format("Now verifying: {0} ({1})", .Element("Title").Value, .Element("ProductionYear").Value)
            End With
            btnProfile.IsEnabled = True
            tabMain.SelectedIndex = 1
            CType(tabSelector.Header, ucTabHeader).Status = eCheckStatus.Verified
            ' The cast and crew export happens only when CCCrunning was set at window load, but
            ' SendSelected runs for every selection.
            If clsSettings.CCCrunning Then
                clsCastCrewCheck.ExportCrew(g_SelectedProfile.Element("Credits"), g_SelectedProfile.Element("Title").Value)
                clsCastCrewCheck.ExportCast(g_SelectedProfile.Element("Actors"), g_SelectedProfile.Element("Title").Value)
            End If
            clsCastCrewCheck.SendSelected(ID)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The outer scroll viewer is switched off on the selector tab and restored to Auto on the
    ''' others. Hidden keeps the title's layout space, so the header does not shift.
    ''' </summary>
    Private Sub tabMain_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles tabMain.SelectionChanged
        Try
            If tabMain.SelectedItem Is tabSelector Then
                scrollMain.VerticalScrollBarVisibility = ScrollBarVisibility.Disabled
                scrollMain.HorizontalScrollBarVisibility = ScrollBarVisibility.Disabled
                txtTitle.Visibility = Visibility.Hidden
            Else
                scrollMain.HorizontalScrollBarVisibility = ScrollBarVisibility.Auto
                scrollMain.VerticalScrollBarVisibility = ScrollBarVisibility.Auto
                txtTitle.Visibility = Visibility.Visible
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

#Region "Menu"
    Private Sub mnuAbout_Click(sender As Object, e As RoutedEventArgs) Handles mnuAbout.Click
        Dim frm As New winAbout
        frm.ShowDialog()
    End Sub

    Private Sub mnuExit_Click(sender As Object, e As RoutedEventArgs) Handles mnuExit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The size drops by 2 only while it is above 9. For example, 11 goes to 9 and then stops, and
    ''' 10 goes to 8 and then stops. The increase has no upper limit.
    ''' </summary>
    Private Sub mnuFontDown_Click(sender As Object, e As RoutedEventArgs) Handles mnuFontDown.Click
        If FontSize > 9 Then
            FontSize -= 2
        End If
        MainMenu.FontSize = FontSize
    End Sub

    Private Sub mnuFontUp_Click(sender As Object, e As RoutedEventArgs) Handles mnuFontUp.Click
        FontSize += 2
        MainMenu.FontSize = FontSize
    End Sub

    Private Sub mnuHelp_Click(sender As Object, e As RoutedEventArgs) Handles mnuHelp.Click
        Try
            ' The help file is expected beside the executable, and nothing happens when it is
            ' absent.
            Dim HelpFile As String = My.Application.Info.DirectoryPath & "\DvdpVerify.chm"
            If File.Exists(HelpFile) Then
                Process.Start(HelpFile)
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub mnuOpen_Click(sender As Object, e As RoutedEventArgs) Handles mnuOpen.Click
        Try
            Dim dialog As New Microsoft.Win32.OpenFileDialog
            ' The tabs are disabled before the dialog opens, so cancelling it still leaves the
            ' window with no profile loaded.
            DisableTabs()
            With dialog
                .Title = "Select Profiler export file"
                .Filter = "Export files (*.xml)|*.xml"
                If File.Exists(clsSettings.LastUsedFile) Then
                    .InitialDirectory = Path.GetDirectoryName(clsSettings.LastUsedFile)
                End If
                If .ShowDialog().GetValueOrDefault() Then
                    LoadFile(.FileName)
                End If
            End With
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reloads the remembered file without a dialog. A missing file ends up in DoWork's exception
    ''' handling.
    ''' </summary>
    Private Sub mnuReopen_Click(sender As Object, e As RoutedEventArgs) Handles mnuReopen.Click
        DisableTabs()
        LoadFile(clsSettings.LastUsedFile)
    End Sub

    Private Sub mnuSettings_Click(sender As Object, e As RoutedEventArgs) Handles mnuSettings.Click
        With New winSettings
            .Owner = Me
            .ShowDialog()
        End With
        ' The connection is re-tested only when the setting was turned on and was not already
        ' confirmed. Turning the setting off switches back to file mode through the UseJolie check
        ' in EnableJolieFunction.
        If clsSettings.UseJolie AndAlso Not g_JolieAvailable Then
            g_JolieAvailable = TestJolie()
        End If
        EnableJolieFunction(g_JolieAvailable)
    End Sub

#End Region

End Class
