Imports System.IO
Imports System.Net

''' <summary>
''' Talks to HTTPJolie, the catalogue program's HTTP add-on, at clsSettings.IPAddress and
''' clsSettings.PortNum.
''' </summary>
Public Class clsJolie

    ''' <summary>
    ''' Sends Query, e.g. ?cmd="version", to the add-on. Errors are returned in the result, never
    ''' thrown.
    ''' </summary>
    Public Shared Function GetResult(Query As String) As TCPResult
        Dim result As New TCPResult
        Try
            Dim request As WebRequest = WebRequest.Create(String.Format("http://{0}:{1}/{2}", clsSettings.IPAddress, clsSettings.PortNum, Query))
            Dim response As HttpWebResponse
            Try
                response = CType(request.GetResponse(), HttpWebResponse)
            Catch ex As WebException When TypeOf ex.Response Is HttpWebResponse
                ' A status other than 2xx still carries its code, text and body.
                response = CType(ex.Response, HttpWebResponse)
            End Try
            Using response
                result.HTTPResult = CInt(response.StatusCode).ToString
                result.Description = response.StatusDescription
                Using reader As New StreamReader(response.GetResponseStream())
                    result.RawData = reader.ReadToEnd()
                End Using
            End Using
        Catch ex As Exception
            result.Description = ex.Message
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Returns the add-on's version, or 0.0 when it did not answer with one.
    ''' </summary>
    Public Shared Function Ping() As Version
        Dim result As TCPResult = GetResult("?cmd=""version""")
        Dim jolieVersion As Version = Nothing
        If result.HTTPResult = "200" AndAlso Version.TryParse(result.RawData.Trim(), jolieVersion) Then
            Return jolieVersion
        End If
        Return New Version(0, 0)
    End Function

End Class
