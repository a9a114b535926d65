Imports Xunit

Public Class clsSettingsTests

    ''' <summary>
    ''' Runs once with each UseJolie value, so both a stored True and a stored False must survive
    ''' the round trip.
    ''' </summary>
    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub SettingsSurviveSaveAndLoad(UseJolie As Boolean)
        ' Loading first captures the stored values. The Finally block puts them back and saves
        ' again, leaving the user's settings as they were.
        clsSettings.Load()
        Dim original = New Object() {clsSettings.SearchOptions, clsSettings.LastUsedFile, clsSettings.StandardFontSize, clsSettings.CccPath, clsSettings.IPAddress, clsSettings.PortNum, clsSettings.UseJolie}
        Try
            clsSettings.SearchOptions = clsSettings.ESearchOptions.AllWords
            clsSettings.LastUsedFile = "/data/collection.xml"
            clsSettings.StandardFontSize = 15
            clsSettings.CccPath = "/programs/CastCrewCheck.exe"
            clsSettings.IPAddress = "127.0.0.1"
            clsSettings.PortNum = 41500
            clsSettings.UseJolie = UseJolie
            clsSettings.Save()

            ' Each value is changed to a different one before Load, so the asserts below pass only
            ' if Load really restores what Save stored. For example, saved True, set False, Load
            ' must give True.
            clsSettings.SearchOptions = clsSettings.ESearchOptions.Contains
            clsSettings.LastUsedFile = Nothing
            clsSettings.StandardFontSize = 0
            clsSettings.CccPath = Nothing
            clsSettings.IPAddress = Nothing
            clsSettings.PortNum = 0
            clsSettings.UseJolie = Not UseJolie
            clsSettings.Load()

            Assert.Equal(clsSettings.ESearchOptions.AllWords, clsSettings.SearchOptions)
            Assert.Equal("/data/collection.xml", clsSettings.LastUsedFile)
            Assert.Equal(15, clsSettings.StandardFontSize)
            Assert.Equal("/programs/CastCrewCheck.exe", clsSettings.CccPath)
            Assert.Equal("127.0.0.1", clsSettings.IPAddress)
            Assert.Equal(41500, clsSettings.PortNum)
            Assert.Equal(UseJolie, clsSettings.UseJolie)
        Finally
            ' Finally also runs when an assert fails, so a failing test still restores the stored
            ' settings.
            clsSettings.SearchOptions = original(0)
            clsSettings.LastUsedFile = original(1)
            clsSettings.StandardFontSize = original(2)
            clsSettings.CccPath = original(3)
            clsSettings.IPAddress = original(4)
            clsSettings.PortNum = original(5)
            clsSettings.UseJolie = original(6)
            clsSettings.Save()
        End Try
    End Sub

End Class
