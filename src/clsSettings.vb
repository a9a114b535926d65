' Keeps the application's user settings in shared fields and persists them under a per-user
' registry key. Load opens or creates the key, keeps it in RegKey and fills every field, using
' built-in defaults for missing values. Save writes the fields back through that same key, so Load
' must run first. Without it, RegKey is Nothing, and the resulting exception is caught and only
' shown. Errors in either method go to clsError.ShowError instead of propagating.
Imports Microsoft.Win32
Imports Newtonsoft.Json
Imports System.Net

Public Class clsSettings

    Public Enum ESearchOptions
        NotSet = 0
        Contains = 1
        StartsWith = 2
        AnyWord = 3
        AllWords = 4
    End Enum
    Public Shared SearchOptions As ESearchOptions = ESearchOptions.Contains


    Private Const cRegKey As String = "Software\Erik Holm\DvdpVerify"

    Private Const cSearchOptions As String = "SearchOptions"
    Private Const cLastUsedFile As String = "LastUsedFile"
    Private Const cStandardFontSize As String = "StandardFontSize"
    Private Const cCccPath As String = "CccPath"
    Private Const cIpAddress As String = "IpAddress"
    Private Const cPortNum As String = "PortNUm"
    Private Const cUseJolie As String = "UseHttpJolie"

    Private Shared RegKey As RegistryKey
    Public Shared LastUsedFile As String
    Public Shared StandardFontSize As Integer
    Public Shared CccPath As String
    ''' <summary>
    ''' Runtime-only flag that neither Load nor Save persists.
    ''' </summary>
    Public Shared CCCrunning As Boolean = False
    Public Shared IPAddress As String
    Public Shared PortNum As Integer
    Public Shared UseJolie As Boolean

    Public Shared Sub Load()
        Try
            ' CreateSubKey opens the key if it exists or creates it, and the True argument makes
            ' it writable so Save can reuse it.
            RegKey = Registry.CurrentUser.CreateSubKey(cRegKey, True)

            ' A stored number is cast without a range check.
            SearchOptions = CType(CInt(RegKey.GetValue(cSearchOptions, CInt(ESearchOptions.Contains))), ESearchOptions)
            LastUsedFile = CStr(RegKey.GetValue(cLastUsedFile, String.Empty))
            StandardFontSize = CInt(RegKey.GetValue(cStandardFontSize, 12))
            CccPath = CStr(RegKey.GetValue(cCccPath, String.Empty))
            ' The default argument is evaluated before GetValue runs, so the host lookup happens
            ' on every Load even when an address is already stored.
            IPAddress = CStr(RegKey.GetValue(cIpAddress, GetIpAddress()))
            PortNum = CInt(RegKey.GetValue(cPortNum, 41415))
            UseJolie = CBool(RegKey.GetValue(cUseJolie, False))

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Public Shared Sub Save()
        Try
            With RegKey
                .SetValue(cSearchOptions, SearchOptions, RegistryValueKind.DWord)
                .SetValue(cLastUsedFile, LastUsedFile, RegistryValueKind.String)
                .SetValue(cStandardFontSize, StandardFontSize, RegistryValueKind.DWord)
                .SetValue(cCccPath, CccPath, RegistryValueKind.String)
                .SetValue(cIpAddress, IPAddress, RegistryValueKind.String)
                .SetValue(cPortNum, PortNum, RegistryValueKind.DWord)
                ' Stored as the text "True" or "False", which CBool in Load converts back.
                .SetValue(cUseJolie, UseJolie.ToString, RegistryValueKind.String)
            End With
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Shared Function GetIpAddress() As String
        Dim retVal As String = String.Empty
        Try
            ' Get IP address on this pc
            Dim ipAddresses() As System.Net.IPAddress = Dns.GetHostAddresses(Dns.GetHostName())
            ' Iterate through the list of IP addresses and store the last one that is not IPv6 link-local
            For Each ip As System.Net.IPAddress In ipAddresses
                ' Each qualifying address overwrites retVal, so the last one wins: a link-local
                ' IPv6 address followed by an IPv4 address yields the IPv4 one. If nothing
                ' qualifies, the result is an empty string.
                If ip.IsIPv6LinkLocal = False Then
                    retVal = ip.ToString
                End If
            Next

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

        Return retVal
    End Function


End Class
