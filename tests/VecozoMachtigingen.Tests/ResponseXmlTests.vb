Imports MeldaVik.VecozoMachtigingen.Response
Imports Xunit

Public Class ResponseXmlTests

    <Fact>
    Public Sub FullReplyIsRead()
        ' The error count comes from the aantal attribute of fouten, and the two URLs from element
        ' text.
        Dim response = VecozoMachtigingenResponse.FromXmlString(
            "<response><fouten aantal=""2""/><VecozoMachtigingenurl>https://host/m/7</VecozoMachtigingenurl><retoururl>https://host/terug</retoururl></response>")

        Assert.Equal(2, response.AantalFouten)
        Assert.Equal("https://host/m/7", response.VecozoMachtigingenUrl)
        Assert.Equal("https://host/terug", response.RetourUrl)
    End Sub

    <Fact>
    Public Sub ReplyWithoutFoutenOrUrlsLeavesTheDefaults()
        ' When an element is absent, its property keeps its default: AantalFouten 0 and both URLs
        ' Nothing.
        Dim response = VecozoMachtigingenResponse.FromXmlString("<response/>")

        Assert.Equal(0, response.AantalFouten)
        Assert.Null(response.VecozoMachtigingenUrl)
        Assert.Null(response.RetourUrl)
    End Sub

    <Fact>
    Public Sub OtherRootGivesNothing()
        ' Any root other than response gives Nothing, even when a fouten element is present.
        Assert.Null(VecozoMachtigingenResponse.FromXmlString("<fout><fouten aantal=""1""/></fout>"))
    End Sub

End Class
