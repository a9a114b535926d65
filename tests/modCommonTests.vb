Imports Xunit

Public Class modCommonTests

    <Fact>
    Public Sub ValueOrEmptyReadsOptionalElements()
        Dim profile As XElement = LoadProfile(cSecondId)

        Assert.Equal("Harbour Lights", profile.Element("Title").ValueOrEmpty)
        ' Expects an empty string for RatingDetails. If that child is absent, Element returns
        ' Nothing, and ValueOrEmpty is called on it.
        Assert.Equal(String.Empty, profile.Element("RatingDetails").ValueOrEmpty)
    End Sub

End Class
