''' <summary>
''' Runs the program from the command line. The switches set the module-level flags and file names.
''' Each document library that GetWebsandDocLib gathers into arrDocLibs is then passed, by web host
''' and title, to GetDirectoryListing, which adds report lines. Totals and collected email addresses
''' are appended after that, and the report array astrInfo is written out last, then optionally as
''' XML and HTML. The public arrays and flags are module-level state shared with the other modules'
''' calls.
''' </summary>
Module lstSharepointSites

    Public astrInfo() As String = {} ' the report
    Public aStrLogArr() As String = {} ' the run log, written to GarvoNor.Log on an error
    Public strSystemPoint As String = ""
    Public bHyperURLOn As Boolean = False
    Public bStartLogging As Boolean = False

    Public strEmailEnding As String = ""
    Public bCheckEmailEnabledOnly As Boolean = False
    Public bDisplayAllDocuments As Boolean = False

    ''' <summary>
    ''' One record per document library read by GetDirectoryListing.
    ''' </summary>
    Structure arrDocLibInfox
        Dim URL As String
        Dim FolderName As String
        Dim FolderParent As String
        Dim ID As String
        Dim FileCount As Long
        Dim Email As String
        Dim CreatedBy As String
        Dim DateCreated As Date
    End Structure
    Public arrDocLibInfo() As arrDocLibInfox
    ''' <summary>
    ''' Counts the records in arrDocLibInfo and is the index the next one goes to; until the first
    ''' call, arrDocLibInfo is Nothing.
    ''' </summary>
    Public iDocLibPointer As Integer = 0

    Public Sub UpdateStructArrayDocumentLibraryInfo(strURL As String, strFolderName As String, strFolderParent As String, strID As String, _
                                                    iFileCount As Long, strEmail As String, strCreatedBy As String, dDateCreated As Date)
        ' Grows the array by exactly one slot each call, copying it: with iDocLibPointer at 0 this
        ' makes a one-element array, index 0.
        ReDim Preserve arrDocLibInfo(iDocLibPointer)
        arrDocLibInfo(iDocLibPointer).URL = strURL
        arrDocLibInfo(iDocLibPointer).FolderName = strFolderName
        arrDocLibInfo(iDocLibPointer).FolderParent = strFolderParent
        arrDocLibInfo(iDocLibPointer).ID = strID
        arrDocLibInfo(iDocLibPointer).FileCount = iFileCount
        arrDocLibInfo(iDocLibPointer).Email = strEmail
        arrDocLibInfo(iDocLibPointer).CreatedBy = strCreatedBy
        arrDocLibInfo(iDocLibPointer).DateCreated = dDateCreated
        ' Raised only after the record is filled, so the next call's ReDim extends past it.
        iDocLibPointer = iDocLibPointer + 1
    End Sub

    Sub Main(args As String())
        Dim strArg As String
        Dim strReportFile As String = ""
        Dim strXMLFile As String = ""
        Dim strHTMLFile As String = ""
        Dim i As Integer = 0

        ' Switches are checked case-insensitively, but values keep their case, because Mid cuts
        ' them from the original: "/Report:Out.txt" gives "Out.txt".
        For Each strArg In args
            ' Any argument without a leading slash is the root URL, so if several are given the
            ' last one wins.
            If Left(strArg, 1) <> "/" Then
                strRootURL = strArg
            ElseIf LCase(strArg) = "/all" Then
                bDisplayAllDocuments = True
            ElseIf LCase(strArg) = "/emailonly" Then
                bCheckEmailEnabledOnly = True
            ElseIf LCase(Left(strArg, 7)) = "/email:" Then
                strEmailEnding = Mid(strArg, 8)
            ElseIf LCase(Left(strArg, 8)) = "/report:" Then
                strReportFile = Mid(strArg, 9)
            ElseIf LCase(Left(strArg, 5)) = "/xml:" Then
                strXMLFile = Mid(strArg, 6)
            ElseIf LCase(Left(strArg, 6)) = "/html:" Then
                strHTMLFile = Mid(strArg, 7)
            Else
                ' Any other switch, even after valid ones, prints only the usage and ends the run
                ' before any listing or output.
                Console.WriteLine("Usage: GarvoNor [RootURL] [/all] [/emailonly] [/email:ENDING] [/report:FILE] [/xml:FILE] [/html:FILE]")
                Exit Sub
            End If
        Next

        ' An empty array, not Nothing, so the UBound loop below runs zero times when no address is
        ' collected.
        ReDim arrEmailAddresses(-1)
        ' AndAlso keeps UBound off a Nothing arrDocLibs when gathering fails.
        If GetWebsandDocLib(strRootURL) AndAlso arrDocLibs IsNot Nothing Then
            For i = 0 To UBound(arrDocLibs)
                GetDirectoryListing(arrDocLibs(i).WebHost, arrDocLibs(i).DocLibraryTitle)
            Next i
        End If

        ' Appended after every library is listed, so the totals are the last report line.
        If bDisplayAllDocuments Then UpDateReportArray("Total Valid Files: " & iTotalValidFiles & ", Total Invalid Files: " & iTotalINValidFiles, 1)
        If bCheckEmailEnabledOnly Then
            For i = 0 To UBound(arrEmailAddresses)
                UpDateReportArray(arrEmailAddresses(i), 1)
            Next i
        End If

        WriteOutTheArraytoConsole(astrInfo, strReportFile)
        ' An empty value such as "/xml:" leaves the name "", which skips the output just as
        ' omitting the switch does.
        If strXMLFile <> "" Then DumpToXML("GarvoNor", strXMLFile)
        If strHTMLFile <> "" Then ReWriteArrayToHTML(astrInfo, strHTMLFile)
    End Sub

End Module
