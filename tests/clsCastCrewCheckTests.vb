Imports System.IO
Imports Xunit

Public Class clsCastCrewCheckTests

    ''' <summary>
    ''' This is the same path that GetFolder builds, so the tests read exactly what clsCastCrewCheck
    ''' wrote.
    ''' </summary>
    Private ReadOnly m_Folder As String = Path.Combine(Path.GetTempPath(), "CastCrewCheck")

    <Fact>
    Public Sub ExportCastAndCrewHandOverTheTitlesEntries()
        Dim profile As XElement = LoadProfile(cFirstId)

        clsCastCrewCheck.ExportCast(profile.Element("Actors"), profile.Element("Title").Value)
        clsCastCrewCheck.ExportCrew(profile.Element("Credits"), profile.Element("Title").Value)

        Dim cast As XElement = XElement.Load(Path.Combine(m_Folder, "Cast.xml"))
        Assert.Equal("CastInformation", cast.Name.LocalName)
        Assert.Equal("The Long Harbour", cast.Element("Title").Value)
        ' DeepEquals shows that the Actors element is handed over unchanged, as a sibling of the
        ' Title element under the root.
        Assert.True(XNode.DeepEquals(profile.Element("Actors"), cast.Element("Actors")))
        Dim crew As XElement = XElement.Load(Path.Combine(m_Folder, "Crew.xml"))
        Assert.Equal("CrewInformation", crew.Name.LocalName)
        Assert.Equal("The Long Harbour", crew.Element("Title").Value)
        Assert.True(XNode.DeepEquals(profile.Element("Credits"), crew.Element("Credits")))
    End Sub

    <Fact>
    Public Sub SendSelectedCreatesTheMissingFolder()
        ' Removing the folder first makes SendSelected depend on GetFolder's CreateDirectory to
        ' recreate it.
        If Directory.Exists(m_Folder) Then Directory.Delete(m_Folder, True)

        clsCastCrewCheck.SendSelected(cSecondId)

        ' WriteAllText adds no line end, so the file holds exactly the ID.
        Assert.Equal(cSecondId, File.ReadAllText(Path.Combine(m_Folder, "Selected.txt")))
    End Sub

End Class
