Imports System.Management
Imports System.Threading
Imports System.Windows

Public Class ucCastCrew
    Public Event StatusChanged(ByVal sender As Object, ByVal Status As eCheckStatus)

    ''' <summary>
    ''' Stays Unverified until Load reads the list status.
    ''' </summary>
    Private m_Status As modCommon.eCheckStatus = eCheckStatus.Unverified

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub Load()

        lstCastCrew.Clear()
        lstCastCrew.AddItem(Nothing, False, "Cast verified")
        lstCastCrew.AddItem(Nothing, False, "Crew verified")

        ' AddItem sets the list status without raising its event, so the status is read and
        ' announced here.
        CheckStatus()
    End Sub

    Private Sub CheckStatus()

        Try
            m_Status = lstCastCrew.Status
            RaiseEvent StatusChanged(Me, m_Status)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Public ReadOnly Property Status() As eCheckStatus
        ' Returns the current status of the check list.
        Get
            Return m_Status
        End Get
    End Property

    ''' <summary>
    ''' Returns True when CastCrewCheck is running or could be started from the stored path. Returns
    ''' False when neither is possible or an error occurs. When the process is running, its path is
    ''' stored in clsSettings.CccPath for later starts when it can be read.
    ''' </summary>
    Public Function CheckCCC() As Boolean
        Dim blnOpened As Boolean = False

        Try
            'Make sure that the Copy Cast and Crew app is already running
            Dim cccId As Integer = GetCccId()
            If cccId <> 0 Then
                'The CCC app is already running so get it's location
                ' An empty path means the query failed; the stored path is kept then.
                Dim strPath As String = GetProcessPath(cccId)
                If strPath <> String.Empty Then clsSettings.CccPath = strPath
                blnOpened = True
            ElseIf System.IO.File.Exists(clsSettings.CccPath) Then
                'The CCC app isn't running but we know where it is so start it up
                Process.Start(clsSettings.CccPath)
                Dim dtmGiveUp As Date = Now.AddSeconds(10)
                Do
                    ' Polls every 100 ms until clsCastCrewCheck.CastCrewCheckStarted returns True,
                    ' for at most 10 seconds; the calling thread waits until then.
                    Thread.Sleep(100)
                    blnOpened = clsCastCrewCheck.CastCrewCheckStarted()
                Loop Until blnOpened OrElse Now > dtmGiveUp
            Else
                'The CCC app is not running and its previously known location doesn't physically exist
                blnOpened = False
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

        Return blnOpened
    End Function

    Private Function GetCccId() As Integer
        Dim intCccId As Integer = 0

        Try
            Dim arrProcesses() As Process = Process.GetProcesses()
            For Each proc As Process In arrProcesses
                ' If several processes match, the last one listed wins; 0 means none was found.
                If proc.ProcessName = "CastCrewCheck" Then intCccId = proc.Id
            Next

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

        Return intCccId
    End Function

    Private Function GetProcessPath(ByVal processId As Integer) As String
        Dim strPath As String = ""

        Try
            Dim query As String = "SELECT ExecutablePath FROM Win32_Process WHERE ProcessId = " & processId
            Using search As New ManagementObjectSearcher(query)
                Using results As ManagementObjectCollection = search.Get()
                    ' First throws when the query returns no row, for example if the process has
                    ' ended. The error is shown and an empty string is returned.
                    strPath = results.Cast(Of ManagementObject).Select(Function(mo) mo("ExecutablePath")).First.ToString()
                End Using
            End Using

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

        Return strPath
    End Function

    Private Sub lstCastCrew_StatusChanged(ByVal sender As Object, ByVal Status As modCommon.eCheckStatus) Handles lstCastCrew.StatusChanged
        CheckStatus()
    End Sub
End Class
