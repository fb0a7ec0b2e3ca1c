''' <summary>Each job as a user runs it: the built program in a process of its own.</summary>
Public Class JobTests

    <Fact>
    Public Sub FarmWideListingShowsEveryRootWebLibraryOfEverySiteCollection()
        ' With no root URL both site collections are listed, but only their root-web libraries, so
        ' Team Docs in the "team" web adds no line.
        Dim arrLines() As String = RunGarvoNor(NewRunDir())
        Assert.Equal(2, arrLines.Length)
        Assert.StartsWith("Doc Libary: Shared Documents, Parent: , ID: ", arrLines(0))
        ' The Created attribute 2024-01-05 prints day first. The count of 4 matches the File
        ' elements directly in the library; old#1.doc in Archive is not among them.
        Assert.Contains("Email Address: hrdocs, Author: CORP\alice, Created: 05/01/2024, Total File Count:4", arrLines(0))
        Assert.StartsWith("Doc Libary: Invoices", arrLines(1))
        ' Invoices has no EmailAlias attribute, so the address shows as NOT SET.
        Assert.Contains("Email Address: NOT SET, Author: CORP\frank", arrLines(1))
    End Sub

    <Fact>
    Public Sub RootUrlScopesTheListingToItsSiteCollection()
        ' The URL's case differs from farm.xml's and still matches, so only the finance site's
        ' library is listed.
        Dim arrLines() As String = RunGarvoNor(NewRunDir(), "HTTP://intranet/sites/FINANCE")
        Assert.Single(arrLines)
        Assert.StartsWith("Doc Libary: Invoices", arrLines(0))
    End Sub

    <Fact>
    Public Sub EmailOnlyListsSitesAndTheCollectedAddresses()
        ' The ending is appended to the alias hrdocs. Invoices has no alias, so one address is
        ' collected and printed after the two site lines.
        Dim arrLines() As String = RunGarvoNor(NewRunDir(), "/emailonly", "/email:@example.com")
        Assert.Equal(3, arrLines.Length)
        Assert.StartsWith("Site: http://intranet/sites/hr, Doc Libary: Shared Documents, ID: ", arrLines(0))
        Assert.Contains("Email Address: hrdocs@example.com, Author: CORP\alice", arrLines(0))
        Assert.StartsWith("Site: http://intranet/sites/finance, Doc Libary: Invoices", arrLines(1))
        Assert.Equal("hrdocs@example.com", arrLines(2))
    End Sub

    <Fact>
    Public Sub AllListsEachDocumentThenTheTotals()
        Dim arrLines() As String = RunGarvoNor(NewRunDir(), "/all")
        ' Six lines: the hr library header, three documents, the Invoices header and the totals.
        ' AllItems.aspx and Template.DOC get no line.
        Assert.Equal(6, arrLines.Length)
        Assert.StartsWith("Name: report.doc; Size: 2048; Valid: YES; Folder: Shared Documents; Folder Parent: ; Author: Alice", arrLines(1))
        Assert.Contains("CHECK FILE DATA: CheckedOut: Carol; ", arrLines(1))
        Assert.Contains("; Comment: draft; ", arrLines(1))
        ' A CheckOutType of Online is reported as LONG TERM.
        Assert.EndsWith("; CheckOutStatus: LONG TERM", arrLines(1))
        ' With no Author or CheckOutType attribute, the author shows [NOT SET] and the check-out
        ' section is left out.
        Assert.StartsWith("Name: budget.v2.xls; Size: 10; Valid: NO; Folder: Shared Documents; Folder Parent: ; Author: [NOT SET]", arrLines(2))
        Assert.DoesNotContain("CHECK FILE DATA", arrLines(2))
        Assert.StartsWith("Name: old#1.doc; Size: 5; Valid: NO; Folder: Archive; Folder Parent: Shared Documents;", arrLines(3))
        Assert.Contains("; URL: Shared Documents/Archive/old#1.doc; ID: ", arrLines(3))
        Assert.StartsWith("Doc Libary: Invoices", arrLines(4))
        ' Only report.doc is valid; budget.v2.xls has a second period and old#1.doc has a '#'.
        Assert.Equal("Total Valid Files: 1, Total Invalid Files: 2", arrLines(5))
    End Sub

    <Fact>
    Public Sub ReportXmlAndHtmlGoToTheirFiles()
        Dim strDir As String = NewRunDir()
        ' With /report: the lines go to the file, so the console stays empty.
        Assert.Empty(RunGarvoNor(strDir, "/all", "/report:report.txt", "/xml:files.xml", "/html:report.html"))

        Dim arrReport() As String = File.ReadAllLines(Path.Combine(strDir, "report.txt"))
        Assert.Equal(6, arrReport.Length)
        Assert.Equal("Total Valid Files: 1, Total Invalid Files: 2", arrReport(5))

        Dim xFiles As XElement = XElement.Load(Path.Combine(strDir, "files.xml"))
        Assert.Equal("GarvoNor", xFiles.Name.LocalName)
        Assert.Equal({"report.doc", "budget.v2.xls", "old#1.doc"}, xFiles.<File>.Select(Function(x) x.<File_Name>.Value))
        ' FileSize_kb carries the same raw Length that the report prints as Size.
        Assert.Equal("2048", xFiles.<File>(0).<FileSize_kb>.Value)
        Assert.Equal({"FILE VALID", "FILE NOT VALID", "FILE NOT VALID"}, xFiles.<File>.Select(Function(x) x.<Is_It_Valid>.Value))

        Dim xPage As XElement = XElement.Load(Path.Combine(strDir, "report.html"))
        Assert.Equal(arrReport, xPage.<body>.<p>.Select(Function(x) x.Value))
    End Sub

    <Fact>
    Public Sub AnErrorIsShownAndTheRunLogWritten()
        Dim strDir As String = NewRunDir()
        ' Without /all the /xml: switch makes DumpToXML fail. Its error is the third printed line,
        ' after the two library lines.
        Dim arrLines() As String = RunGarvoNor(strDir, "/xml:files.xml")
        Assert.Equal("Error has occurred 9 Value cannot be null. (Parameter 'Array') in module DumpToXML : FAILURE - ERROR", arrLines(2))
        Assert.Equal("Log Written - Check it as there was an error!", arrLines(3))
        ' The log holds the error line only, word for word.
        Assert.Equal({arrLines(2)}, File.ReadAllLines(Path.Combine(strDir, "GarvoNor.Log")))
    End Sub

    <Fact>
    Public Sub AnUnknownSwitchPrintsTheUsageOnly()
        Dim arrLines() As String = RunGarvoNor(NewRunDir(), "/all", "/bogus")
        Assert.Single(arrLines)
        Assert.StartsWith("Usage: GarvoNor [RootURL]", arrLines(0))
    End Sub

End Class
