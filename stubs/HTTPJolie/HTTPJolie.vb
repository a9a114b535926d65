' Stand-in for HTTPJolie, the HTTP add-on of the catalogue program, which is not available here.
' It answers the requests DvdpVerify sends from a catalogue export file instead of a live catalogue.
' Start: HTTPJolie.exe <export file> <port> [selected ID]   (on Linux: mono HTTPJolie.exe ...)
Imports System.Net
Imports System.Text
Imports System.Threading

Public Module modHTTPJolie

    Sub Main(args As String())
        Dim server As New clsHTTPJolie(args(0), CInt(args(1)), If(args.Length > 2, args(2), String.Empty))
        server.Start()
        Console.WriteLine("HTTPJolie stand-in listening on port {0}", args(1))
        Thread.Sleep(Timeout.Infinite)
    End Sub

End Module

Public Class clsHTTPJolie

    Private m_Listener As New HttpListener
    Private m_Profiles As New Dictionary(Of String, XElement)
    Private m_SelectedId As String

    Public Sub New(ExportFile As String, Port As Integer, SelectedId As String)
        For Each profile As XElement In XElement.Load(ExportFile).Elements("DVD")
            m_Profiles(profile.Element("ID").Value) = profile
        Next
        m_SelectedId = SelectedId
        m_Listener.Prefixes.Add(String.Format("http://127.0.0.1:{0}/", Port))
    End Sub

    ''' <summary>
    ''' Listens once this returns; the requests are answered on a background thread.
    ''' </summary>
    Public Sub Start()
        m_Listener.Start()
        Dim worker As New Thread(AddressOf Serve)
        worker.IsBackground = True
        worker.Start()
    End Sub

    Private Sub Serve()
        Do
            Dim context As HttpListenerContext = m_Listener.GetContext()
            Console.WriteLine(context.Request.RawUrl)
            Dim status As Integer = 200
            Dim body As String = String.Empty
            Try
                body = Answer(context.Request, status)
            Catch ex As Exception
                status = 500
                body = ex.Message
            End Try
            Dim data As Byte() = Encoding.UTF8.GetBytes(body)
            context.Response.StatusCode = status
            context.Response.ContentType = "text/plain; charset=utf-8"
            context.Response.ContentLength64 = data.Length
            context.Response.OutputStream.Write(data, 0, data.Length)
            context.Response.Close()
        Loop
    End Sub

    ''' <summary>
    ''' Returns the reply's body; status is set when it is not 200.
    ''' </summary>
    Private Function Answer(request As HttpListenerRequest, ByRef status As Integer) As String
        ' The values come quoted, e.g. cmd="xml"; the quotes arrive raw or as %22.
        Dim cmd As String = Unquote(request.QueryString("cmd"))
        Dim pid As String = Unquote(request.QueryString("pid"))
        Select Case cmd
            Case "version"
                Return "1.12"
            Case "getinfo"
                If Unquote(request.QueryString("item")) <> "selected" Then Exit Select
                If m_SelectedId = String.Empty Then Return String.Empty
                Return String.Format("{0} {1}", m_SelectedId, m_Profiles(m_SelectedId).Element("Title").Value)
            Case "xml", "select"
                If Not m_Profiles.ContainsKey(pid) Then
                    status = 404
                    Return "Profile not found: " & pid
                End If
                If cmd = "xml" Then Return m_Profiles(pid).ToString()
                m_SelectedId = pid
                Return String.Empty
        End Select
        status = 400
        Return "Unknown request"
    End Function

    Private Function Unquote(value As String) As String
        Return If(value, String.Empty).Trim(""""c)
    End Function

End Class
