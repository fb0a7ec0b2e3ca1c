''' <summary>The rules the jobs rest on and the public calls that no switch reaches, in this process.</summary>
Public Class ModuleTests

    Public Sub New()
        Dim strDir As String = NewRunDir()
        ' xUnit builds a new instance for each test, so each one gets a fresh folder. Relative
        ' names such as page.html and GarvoNor.Log land there.
        Directory.SetCurrentDirectory(strDir)
        Environment.SetEnvironmentVariable("SPFARM_FILE", Path.Combine(strDir, "farm.xml"))
    End Sub

    <Fact>
    Public Sub ConvertHTTPtoUNCTurnsAUrlIntoASharePath()
        ' %20 becomes a space and the trailing slash stays.
        Assert.Equal("\\server\team a\", ConvertHTTPtoUNC("http://server/team%20a/"))
        ' The Forms/AllItems.aspx tail is dropped and the result is lowercased.
        Assert.Equal("\\server\docs\", ConvertHTTPtoUNC("http://server/Docs/Forms/AllItems.aspx"))
        Assert.Equal("\\server\docs\", ConvertHTTPtoUNC("https://server/docs/"))
    End Sub

    <Fact>
    Public Sub CharReplicateRepeatsTheCharacterTheGivenTimes()
        Assert.Equal("---", CStr(CharReplicate("-", 3)))
    End Sub

    <Fact>
    Public Sub CheckValidFilenameRefusesPeriodsAndIllegalCharacters()
        ' Refused for a second period, a '#', or a leading period; report.doc alone passes.
        Assert.False(CheckValidFilename("report.v2.doc"))
        Assert.False(CheckValidFilename("a#b.doc"))
        Assert.False(CheckValidFilename(".profile"))
        Assert.True(CheckValidFilename("report.doc"))
    End Sub

    <Fact>
    Public Sub ReWriteArrayToHTMLEscapesEachItemInItsParagraph()
        Assert.True(ReWriteArrayToHTML({"a < b & c", "d"}, "page.html"))
        Assert.Contains("<p>a &lt; b &amp; c</p>", File.ReadAllText("page.html"))
    End Sub

    <Fact>
    Public Sub AnUnreadableLibraryIsReportedWithoutTheLog()
        ' The stub throws for an unknown title. That gives False and a report line, but no log
        ' file.
        Assert.False(GetDirectoryListing("http://intranet/sites/hr", "Missing"))
        Assert.Equal("Cannnot Read Document Libary: Missing at http://intranet/sites/hr", astrInfo(UBound(astrInfo)))
        Assert.False(File.Exists("GarvoNor.Log"))
    End Sub

    <Fact>
    Public Sub OpenOneSharepointSiteOpensTheNamedWeb()
        Assert.True(OpenOneSharepointSite("http://intranet/sites/hr", "team"))
        Assert.Equal("http://intranet/sites/hr", theSharepointSite.Url)
        Assert.Equal("Team Docs", theSharepointWeb.GetList("Team Docs").Title)
    End Sub

    <Fact>
    Public Sub OpenOneSharepointSiteLogsAnUnknownSite()
        ' The stub throws FileNotFoundException for the unknown URL, and that failure is written
        ' to GarvoNor.Log.
        Assert.False(OpenOneSharepointSite("http://nowhere", "team"))
        Assert.Contains("in module OpenOneSharePointSite : FAILURE - ERROR", File.ReadAllText("GarvoNor.Log"))
    End Sub

    <Fact>
    Public Sub AddFieldRefAppendsAFieldRefNamedTheField()
        Dim xmlDoc As New XmlDocument()
        xmlDoc.LoadXml("<ViewFields/>")
        AddFieldRef(xmlDoc.DocumentElement, "Title")
        Assert.Equal("<ViewFields><FieldRef Name=""Title"" /></ViewFields>", xmlDoc.OuterXml)
    End Sub

    <Fact>
    Public Sub ReWriteArrayToXMLWritesTheTitledRoot()
        Assert.True(ReWriteArrayToXML("Sites", "sites.xml"))
        Assert.Equal("Sites", XElement.Load("sites.xml").Name.LocalName)
    End Sub

End Class
