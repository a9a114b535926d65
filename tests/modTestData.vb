Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports Xunit

' The tests share clsSettings and the hand-over folder, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Friend Module modTestData

    Friend ReadOnly ExportFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Collection.xml")
    Friend Const cFirstId As String = "0123456789012.4"
    Friend Const cSecondId As String = "0987654321098.2"

    Friend Function LoadProfile(ID As String) As XElement
        Return XElement.Load(ExportFile).Elements("DVD").Single(Function(p) p.Element("ID").Value = ID)
    End Function

    Friend Function FreePort() As Integer
        Dim listener As New TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Return port
    End Function

    ''' <summary>
    ''' Starts the HTTPJolie stand-in on a free port of this machine and points clsSettings at it.
    ''' </summary>
    Friend Sub StartJolie(SelectedId As String)
        Dim port As Integer = FreePort()
        Dim jolie As New HTTPJolie.clsHTTPJolie(ExportFile, port, SelectedId)
        jolie.Start()
        clsSettings.IPAddress = "127.0.0.1"
        clsSettings.PortNum = port
    End Sub

End Module
