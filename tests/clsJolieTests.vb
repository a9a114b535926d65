Imports Xunit

Public Class clsJolieTests

    ''' <summary>
    ''' The path of MainWindow.btnSelectJolie_Click: the selected ID, then that profile's XML.
    ''' </summary>
    <Fact>
    Public Sub GetSelectedProfileLoadsItsXml()
        StartJolie(cSecondId)

        Dim result As TCPResult = clsJolie.GetResult("?cmd=""getinfo""&item=""selected""")
        Assert.Equal("200", result.HTTPResult)
        ' The answer is the ID, a space, then the title. The ID has no space, so the first token
        ' is the whole ID.
        Dim id As String = result.RawData.Split(" "c)(0)
        Assert.Equal(cSecondId, id)

        result = clsJolie.GetResult(String.Format("?cmd=""xml""&pid=""{0}""&pers=""true""", id))
        Assert.Equal("200", result.HTTPResult)
        Dim profile As XElement = XElement.Parse(result.RawData)
        Assert.Equal("Harbour Lights", profile.Element("Title").Value)
        Assert.Equal("2019", profile.Element("ProductionYear").Value)
    End Sub

    <Fact>
    Public Sub NothingSelectedGivesAnEmptyFirstToken()
        StartJolie(String.Empty)

        Dim result As TCPResult = clsJolie.GetResult("?cmd=""getinfo""&item=""selected""")

        Assert.Equal("200", result.HTTPResult)
        ' With nothing selected the body is empty. Splitting an empty string still yields one
        ' empty token, so index 0 gives "" rather than throwing.
        Assert.Equal(String.Empty, result.RawData.Split(" "c)(0))
    End Sub

    <Fact>
    Public Sub UnknownProfileIsNotFound()
        StartJolie(String.Empty)

        Dim result As TCPResult = clsJolie.GetResult("?cmd=""xml""&pid=""404""&pers=""true""")

        Assert.Equal("404", result.HTTPResult)
        Assert.NotEqual(String.Empty, result.Description)
    End Sub

    <Fact>
    Public Sub PingGivesTheAddOnVersion()
        StartJolie(String.Empty)

        Assert.True(clsJolie.Ping() >= New Version(1, 12))
    End Sub

    <Fact>
    Public Sub NothingListeningGivesNoVersionAndNoException()
        clsSettings.IPAddress = "127.0.0.1"
        ' FreePort hands back a port it has just released, so nothing listens there. GetResult
        ' leaves HTTPResult empty, puts the error in Description, and Ping falls back to 0.0.
        clsSettings.PortNum = FreePort()

        Dim result As TCPResult = clsJolie.GetResult("?cmd=""version""")

        Assert.NotEqual("200", result.HTTPResult)
        Assert.NotEqual(String.Empty, result.Description)
        Assert.Equal(New Version(0, 0), clsJolie.Ping())
    End Sub

    <Fact>
    Public Sub SelectProfileChangesTheCataloguesSelection()
        StartJolie(cFirstId)

        clsProfiler.SelectProfile(cSecondId)

        Dim result As TCPResult = clsJolie.GetResult("?cmd=""getinfo""&item=""selected""")
        Assert.Equal(cSecondId, result.RawData.Split(" "c)(0))
    End Sub

End Class
