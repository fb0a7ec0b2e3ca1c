' Inventories SharePoint document libraries and the files inside them, keeping the results in
' module-level arrays and report lines. GetWebsandDocLib walks the local farm's web applications
' and site collections to fill arrHosts and arrDocLibs. GetDirectoryListing opens one library,
' reports its details and, when lstSharepointSites.bDisplayAllDocuments is set, passes its folder
' to TraverseFolder. TraverseFolder recurses through the subfolders, adding one arrFiles entry per
' file and counting valid and invalid names with CheckValidFilename. DumpToXML later writes
' arrFiles to an XML file, and the other routines build XML nodes, hold one open site, and turn
' library URLs into UNC paths.
Imports Microsoft.SharePoint.Administration
Imports System.IO
Imports System.Xml
Imports Microsoft.SharePoint
Module basCybeRa

    ''' <summary>
    ''' Holds a file's name, URL and folder together as one entry of arrSelectedFiles.
    ''' </summary>
    Structure StructSelectedFiles ' List of selected files to work with
        Dim Filename As String
        Dim URL As String
        Dim Folder As String
    End Structure


    ''' <summary>
    ''' One entry of arrFiles. TraverseFolder fills it from an SPFile, and DumpToXML reads back only
    ''' Filename, FileSize and FileValid.
    ''' </summary>
    Structure arrFilesx   'when a design is formed in the array these are all the fields used
        Dim Filename As String
        Dim FileSize As Integer
        Dim FileValid As Boolean
        Dim FileFolder As String
        Dim FileFolderParent As String
        Dim FileAuthor As String
        Dim FileCheckedOutBy As String
        Dim FileCheckedOutDate As Date
        Dim FileCheckedIn As Boolean
        Dim FileCheckInComment As String
        Dim FileCheckOut As Boolean
        Dim FileCheckOutExpires As Date
        Dim FileCheckOutStatus As String
        Dim FileMajorVersion As String
        Dim FileMinorVersion As String
        Dim FileModifiedBy As String
        Dim FileTimeCreated As Date
        Dim FileTimeLastModified As Date
        Dim FileTitle As String
        Dim FileURL As String
        Dim FileUniqueID As String

    End Structure
    ''' <summary>
    ''' Grows by one element per accepted file in TraverseFolder through ReDim Preserve. It stays
    ''' Nothing until the first file is added.
    ''' </summary>
    Public arrFiles() As arrFilesx

    Public FileList As IO.FileInfo 'for a global list of files used within the whole process
    ''' <summary>
    ''' Incremented by TraverseFolder according to each entry's FileValid flag. Together the two
    ''' counters total the number of entries added.
    ''' </summary>
    Public iTotalValidFiles As Integer = 0
    Public iTotalINValidFiles As Integer = 0
    ''' <summary>
    ''' Index of the next free arrFiles slot. TraverseFolder writes at this index and then advances
    ''' it, so entries from successive traversals accumulate instead of overwriting each other.
    ''' </summary>
    Public iFilePointer As Long = 0
    Public isError As Boolean = False
    Public strDocLibSelected As String = ""
    ''' <summary>
    ''' Site collection URLs gathered by GetWebsandDocLib, in the order the farm enumerates them.
    ''' </summary>
    Public arrHosts() As String
    Structure arrDocLibx
        Dim DocLibraryTitle As String
        Dim WebHost As String
    End Structure

    ''' <summary>
    ''' One entry per document library found by GetWebsandDocLib. WebHost repeats the arrHosts URL
    ''' of the site that owns the library.
    ''' </summary>
    Public arrDocLibs() As arrDocLibx

    ''' <summary>
    ''' GetDirectoryListing appends each non-empty library email alias here, with
    ''' lstSharepointSites.strEmailEnding added to its end.
    ''' </summary>
    Public arrEmailAddresses() As String

    ''' <summary>
    ''' Opened by OpenOneSharepointSite and disposed by it on the next call, so only one site and
    ''' web are held at a time.
    ''' </summary>
    Public theSharepointSite As Microsoft.SharePoint.SPSite
    Public theSharepointWeb As Microsoft.SharePoint.SPWeb
    Public strRootURL As String = ""
    Public strDocLibName As String = ""

    Public bShowAuthor As Boolean
    Public bShowCheckedOutBy As Boolean
    Public bShowCheckedOutDate As Boolean
    Public bShowCheckedIn As Boolean
    Public bShowCheckInComment As Boolean
    Public bShowCheckOut As Boolean
    Public bShowCheckOutExpires As Boolean
    Public bShowCheckOutStatus As Boolean
    Public bShowMajorVersion As Boolean
    Public bShowMinorVersion As Boolean
    Public bShowModifiedBy As Boolean
    Public bShowTimeCreated As Boolean
    Public bShowTimeLastModfied As Boolean
    Public bShowTitle As Boolean
    Public bShowURL As Boolean
    Public bShowUniqueID As Boolean

    Public arrSelectedFiles() As StructSelectedFiles

    Public strTemp As String


    ''' <summary>
    ''' Opens the site at strURL, looks up strDocLib as both a folder and a list, and sends one
    ''' summary line to UpDateReportArray. It returns True only when every step succeeds. Any error
    ''' leaves the return value at its default of False.
    ''' </summary>
    Public Function GetDirectoryListing(strURL As String, strDocLib As String) As Boolean

        Dim iFileCount As Long
        Dim strFolderName As String
        Dim strFolderParent As String
        Dim strID As String
        Dim dDateCreated As Date
        Dim strCreatedBy As String
        Dim strEmail As String


        On Error GoTo GetDirectoryListingError
 
        ' The site and web opened here are separate from theSharepointSite and theSharepointWeb
        ' and are used only inside this call.
        Dim oSite As New SPSite(strURL)
        Dim objWeb As SPWeb = oSite.OpenWeb
        Dim objFolder As Microsoft.SharePoint.SPFolder
        Dim mgdList As SPList

        objFolder = objWeb.Folders(strDocLib)

        mgdList = objWeb.GetList(strDocLib)
        ' Counts the files directly in the library folder only. Files in subfolders are not
        ' included in this count.
        iFileCount = objFolder.Files.Count

        strFolderName = objFolder.Name
        strFolderParent = objFolder.ParentFolder.Name
        strID = objFolder.UniqueId.ToString
        strEmail = mgdList.EmailAlias
        strCreatedBy = mgdList.Author.LoginName
        dDateCreated = mgdList.Created

        ' An empty alias is reported as "NOT SET" and is not added to arrEmailAddresses.
        If strEmail = "" Then
            strEmail = "NOT SET"
        Else
            ' ReDim Preserve grows the array by one slot so that the new address lands at the new
            ' upper bound.
            ReDim Preserve arrEmailAddresses(UBound(arrEmailAddresses) + 1)
            arrEmailAddresses(UBound(arrEmailAddresses)) = strEmail & lstSharepointSites.strEmailEnding
        End If
        lstSharepointSites.UpdateStructArrayDocumentLibraryInfo(strURL, strFolderName, strFolderParent, strID, iFileCount, strEmail, strCreatedBy, dDateCreated)

        ' The two report formats differ: the email-only format adds the site URL and the email
        ' ending but leaves out the parent folder. Trim(Str(n)) removes the leading space that Str
        ' gives a non-negative number, so 12 becomes "12".
        If Not lstSharepointSites.bCheckEmailEnabledOnly Then  ' if we are not checking only email enabled databases then go ahead
            Call UpDateReportArray("Doc Libary: " & strFolderName & ", Parent: " & strFolderParent & ", ID: " & strID & ", Email Address: " & strEmail & ", Author: " & strCreatedBy & ", Created: " & Format(dDateCreated, "dd/MM/yyyy") & ", Total File Count:" & Trim(Str(iFileCount)), 1)
        Else
            Call UpDateReportArray("Site: " & strURL & ", Doc Libary: " & strFolderName & ", ID: " & strID & ", Email Address: " & strEmail & lstSharepointSites.strEmailEnding & ", Author: " & strCreatedBy & ", Created: " & Format(dDateCreated, "dd/MM/yyyy") & ", Total File Count:" & Trim(Str(iFileCount)), 1)
        End If

        ' File-level traversal happens only in this mode. Otherwise only the library summary line
        ' is produced.
        If lstSharepointSites.bDisplayAllDocuments Then TraverseFolder(objFolder, iFileCount)

        Return True

GetDirectoryListingError:

        ' Errors 5 and 91 produce a single "Cannnot Read" report line and return False without
        ' writing the log. Every other error is shown on screen and the log array is written out,
        ' also returning False.
        If Err.Number = 5 Or Err.Number = 91 Then ' Access Denied - we probably do not have permission to view this folder or it does not exist
            Call UpDateReportArray("Cannnot Read Document Libary: " & strDocLib & " at " & strURL, 1)
            Exit Function
        End If
        Call WriteToScreen("Error has occurred " & Trim(Str(Err.Number)) & " " & Err.Description & " in module GetDirectoryListing", "FAILURE - ERROR")
        Call WriteToScreen("Document Library Affected " & strDocLib & " in " & strURL, "FAILURE - ERROR")
        If WriteOutTheArraytoConsole(lstSharepointSites.aStrLogArr, "GarvoNor.Log") Then Console.WriteLine("Log Written - Check it as there was an error!")

    End Function


    ''' <summary>
    ''' Depth-first walk: all qualifying files of this folder are recorded first, then each
    ''' subfolder is visited recursively. iFileCount is passed down unchanged.
    ''' </summary>
    Public Sub TraverseFolder(ByVal Folder As SPFolder, ByVal iFileCount As Long)
        Dim File As SPFile
        Dim SubFolder As Object
        Dim strFileName As String = ""
        Dim strLine As String
        Dim iValue As Integer = 0
        Dim strCheckedOut As String
        Dim strFL As String

        On Error GoTo TraverseFolderError
        For Each File In Folder.Files
            strFL = ""
            strFileName = File.Name
            ' Skips any name whose last four characters are "aspx" in any case, any name
            ' containing "allitems.aspx", and any name equal to "template.doc" ignoring case.
            If UCase(Right(strFileName, 4)) <> "ASPX" And InStr(UCase(strFileName), "ALLITEMS.ASPX") = 0 And LCase(strFileName) <> "template.doc" Then

                ReDim Preserve arrFiles(iFilePointer)
                arrFiles(iFilePointer).Filename = File.Name
                strFL = UCase(File.Name)
                ' File.Length is a Long. A length above 2,147,483,647 makes CInt overflow, which
                ' sends control to TraverseFolderError.
                arrFiles(iFilePointer).FileSize = CInt(File.Length)
                arrFiles(iFilePointer).FileValid = CheckValidFilename(File.Name) 'is filename valid
                arrFiles(iFilePointer).FileFolder = Folder.Name
                ' Stores the parent folder's URL rather than its name, unlike FileFolder on the
                ' line above.
                arrFiles(iFilePointer).FileFolderParent = Folder.ParentFolder.URL

                If strFL <> "TEMPLATE.DOC" Then
                    If File.Author Is Nothing Then
                        arrFiles(iFilePointer).FileAuthor = "[NOT SET]"
                    Else
                        arrFiles(iFilePointer).FileAuthor = File.Author.Name
                    End If
                Else
                    arrFiles(iFilePointer).FileAuthor = "N/A"
                End If

                ' strFL still holds the uppercased file name at this point. If the check-out type
                ' matches none of the four tests below, that name becomes FileCheckOutStatus.
                iValue = File.CheckOutType
                If iValue = SPFile.SPCheckOutType.None Then strFL = "NONE"
                If iValue = SPFile.SPCheckOutType.Online Then strFL = "LONG TERM"
                If iValue = SPFile.SPCheckOutType.Offline Then strFL = "LONG TERM OFFLINE"
                If iValue = 3 Then strFL = "SHORT TERM"
                arrFiles(iFilePointer).FileCheckOutStatus = strFL

                strCheckedOut = ""
                ' Only checked-out files fill the checked-out fields. For other files those
                ' fields keep their ReDim defaults: Nothing for strings and Date's default value
                ' for dates.
                If iValue <> SPFile.SPCheckOutType.None Then 'the document has been checked out - so update the key information
                    arrFiles(iFilePointer).FileCheckedOutBy = File.CheckedOutByUser.Name
                    arrFiles(iFilePointer).FileCheckedOutDate = File.CheckedOutDate
                    arrFiles(iFilePointer).FileCheckInComment = File.CheckInComment
                    strCheckedOut = "YES"
                End If

                arrFiles(iFilePointer).FileMajorVersion = File.MajorVersion.ToString
                arrFiles(iFilePointer).FileMinorVersion = File.MinorVersion.ToString

                ' Only the Name is tested for Nothing here. ModifiedBy itself is dereferenced
                ' directly.
                If File.ModifiedBy.Name Is Nothing Then
                    arrFiles(iFilePointer).FileModifiedBy = ""
                Else
                    arrFiles(iFilePointer).FileModifiedBy = File.ModifiedBy.Name
                End If
                arrFiles(iFilePointer).FileTimeCreated = File.TimeCreated
                arrFiles(iFilePointer).FileTimeLastModified = File.TimeLastModified
                If File.Title Is Nothing Then
                    arrFiles(iFilePointer).FileTitle = "[NOT SET]"
                Else
                    arrFiles(iFilePointer).FileTitle = File.Title
                End If

                arrFiles(iFilePointer).FileURL = File.URL
                arrFiles(iFilePointer).FileUniqueID = File.UniqueId.ToString

                ' Every recorded entry raises exactly one of the two counters.
                If arrFiles(iFilePointer).FileValid Then
                    iTotalValidFiles = iTotalValidFiles + 1
                Else
                    iTotalINValidFiles = iTotalINValidFiles + 1
                End If

                ' Builds one semicolon-separated line per file. The dates are formatted by the
                ' default Date-to-String conversion.
                strLine = "Name: " & arrFiles(iFilePointer).Filename & "; Size: " & arrFiles(iFilePointer).FileSize & "; Valid: " & IIf(arrFiles(iFilePointer).FileValid, "YES", "NO") & _
                            "; Folder: " & arrFiles(iFilePointer).FileFolder & _
                            "; Folder Parent: " & arrFiles(iFilePointer).FileFolderParent & _
                            "; Author: " & arrFiles(iFilePointer).FileAuthor & _
                            "; Major Version: " & arrFiles(iFilePointer).FileMajorVersion & "; Minor Version: " & arrFiles(iFilePointer).FileMinorVersion & _
                            "; Modified By: " & arrFiles(iFilePointer).FileModifiedBy & _
                            "; Time Created: " & arrFiles(iFilePointer).FileTimeCreated & _
                            "; Time Last Mod: " & arrFiles(iFilePointer).FileTimeLastModified & "; Title: " & arrFiles(iFilePointer).FileTitle & "; URL: " & arrFiles(iFilePointer).FileURL & "; ID: " & arrFiles(iFilePointer).FileUniqueID

                If strCheckedOut = "YES" Then
                    strCheckedOut = "CheckedOut: " & arrFiles(iFilePointer).FileCheckedOutBy & "; CheckedOutBy: " & arrFiles(iFilePointer).FileCheckedOutDate & _
                        "; CheckedIn: " & arrFiles(iFilePointer).FileCheckedIn & "; Comment: " & arrFiles(iFilePointer).FileCheckInComment & "; CheckedOut: " & arrFiles(iFilePointer).FileCheckOut & _
                        "; CheckeOutExp: " & arrFiles(iFilePointer).FileCheckOutExpires & "; CheckOutStatus: " & arrFiles(iFilePointer).FileCheckOutStatus
                End If
                If strCheckedOut <> "" Then
                    ' The check-out block is joined directly after the ID, with no separator
                    ' before "CHECK FILE DATA: ".
                    strLine = strLine & "CHECK FILE DATA: " & strCheckedOut
                End If
                UpDateReportArray(strLine, 1)
                ' The pointer advances only for files that passed the name filter, so arrFiles has
                ' no gaps left by skipped files.
                iFilePointer = iFilePointer + 1


            End If
        Next


        ' Each subfolder is handled by a fresh call. An error inside that call is logged there,
        ' and this loop then carries on with the next subfolder.
        For Each SubFolder In Folder.SubFolders
            Call TraverseFolder(SubFolder, iFileCount)
        Next

        Exit Sub

' After an error the rest of this folder's files and subfolders are not visited. Entries already
' added stay in arrFiles, and iFilePointer keeps its value.
TraverseFolderError:
        Call WriteToScreen("Error has occurred " & Trim(Str(Err.Number)) & " " & Err.Description & " in module TraverseFolder", "FAILURE - ERROR")
        If WriteOutTheArraytoConsole(lstSharepointSites.aStrLogArr, "GarvoNor.Log") Then Console.WriteLine("Log Written - Check it as there was an error!")

    End Sub

    Public Function AddXmlElement(ByVal parent As XmlNode, _
    ByVal elementName As String, _
    ByVal elementValue As String) As XmlNode
        ' Add an Element to the parent node.
        Dim newNode As XmlNode
        ' The element is created with an empty namespace URI and appended as the last child of
        ' parent. It is returned so callers can attach attributes to it.
        newNode = parent.AppendChild(parent.OwnerDocument.CreateNode(XmlNodeType.Element, elementName, ""))
        ' An empty value leaves the element with no text, so it is written as an empty element.
        If elementValue <> "" Then
            newNode.InnerText = elementValue
        End If
        Return newNode
    End Function


    Public Function AddXmlAttribute(ByVal element As XmlNode, _
    ByVal attrName As String, _
    ByVal attrValue As String) As XmlNode
        ' add an attribute to the element node.
        Dim newNode As XmlNode
        ' Appending an attribute whose name already exists on the element replaces the existing
        ' attribute rather than adding a second one.
        newNode = element.Attributes.Append(element.OwnerDocument.CreateNode(XmlNodeType.Attribute, attrName, ""))
        If attrValue <> "" Then
            newNode.Value = attrValue
        End If
        Return newNode
    End Function


    ''' <summary>
    ''' Adds a child element named FieldRef with a Name attribute set to fieldName, for example a
    ''' FieldRef element with Name set to Title.
    ''' </summary>
    Public Sub AddFieldRef(ByVal viewFields As XmlNode, _
    ByVal fieldName As String)
        Dim fieldRef As XmlNode
        fieldRef = AddXmlElement(viewFields, "FieldRef", "")
        AddXmlAttribute(fieldRef, "Name", fieldName)
    End Sub


    ''' <summary>
    ''' Worked cases: "report.doc" gives True; ".doc" and "report." give False at the first test;
    ''' "a.b.doc" gives False because it has two periods; "a#b.doc" gives False because of the #. An
    ''' empty name passes every test and returns True.
    ''' </summary>
    Public Function CheckValidFilename(strFilename As String) As Boolean
        ' We need to check that the the document name are not starting with or finishing with a period. This causes a problem when compying the files manually.
        ' We need to check that the document name does not cotain more than 1 period
        ' We need to check that the document name does not contain any illegal characters
        Dim strInvalidChars As String
        Dim bAnswer As Boolean
        Dim lCount As Integer
        Dim lCharCount As Integer
        Dim lPeriodCount As Integer

        ' Each character of the name is compared against each of these thirteen characters in
        ' turn.
        strInvalidChars = "#%&*:<>?/\{|}"

        bAnswer = True
        lCount = 0
        lCharCount = 0
        lPeriodCount = 0

        'Octothorpe, Percent, Ampersand, Asterisk, Colon, Less-Than Sign, Greater-Than Sign, Question Mark, Slash, Backslash, Opening Brace
        'Vertical Line, Closing Brace, more than one period, a period at the start or the end of the name
        If Left(strFilename, 1) = "." Or Right(strFilename, 1) = "." Then bAnswer = False
        ' The loop runs only when neither end is a period. A name that fails that first test is
        ' rejected without scanning its characters.
        If bAnswer Then
            For lCount = 1 To Len(strFilename)
                If Mid(strFilename, lCount, 1) = "." Then
                    lPeriodCount = lPeriodCount + 1
                Else
                    ' Check illegal characters only
                    For lCharCount = 1 To Len(strInvalidChars)
                        If Mid(strFilename, lCount, 1) = Mid(strInvalidChars, lCharCount, 1) Then
                            bAnswer = False
                            ' This leaves only the inner loop. The outer scan continues, but
                            ' bAnswer cannot become True again.
                            Exit For
                        End If
                    Next lCharCount
                End If
            Next lCount

            ' Check period only
            If bAnswer Then
                ' The period count matters only when no invalid character was found, so a single
                ' period, as in "a.doc", is allowed.
                If lPeriodCount > 1 Then
                    bAnswer = False
                End If
            End If

        End If
        Return bAnswer

    End Function

    ''' <summary>
    ''' Writes a root element named strXMLTitle containing one File element per arrFiles entry with
    ''' a non-empty Filename. It returns True on success and False from the error path.
    ''' </summary>
    Public Function DumpToXML(strXMLTitle As String, strFilename As String) As Boolean
        Dim iValue As Integer = 0

        On Error GoTo DumpToXMLError
        Dim settings As XmlWriterSettings = New XmlWriterSettings()
        settings.Indent = True
        ' NewLineOnAttributes has no effect on the output, because WriteFileElement writes only
        ' elements.
        settings.NewLineOnAttributes = True

        Using writer As XmlWriter = XmlWriter.Create(strFilename, settings)
            writer.WriteStartDocument()
            writer.WriteStartElement(strXMLTitle)

            ' If no file has been recorded, arrFiles is Nothing and UBound raises an error. That
            ' error goes to DumpToXMLError, and the function returns False.
            For iValue = 0 To UBound(arrFiles)
                ' Entries whose Filename is empty are left out of the output.
                If arrFiles(iValue).Filename <> "" Then
                    WriteFileElement(writer, arrFiles(iValue).Filename, arrFiles(iValue).FileSize, IIf(arrFiles(iValue).FileValid, "FILE VALID", "FILE NOT VALID"))
                End If
            Next
            writer.WriteEndElement()
            writer.WriteEndDocument()
            writer.Flush()

        End Using
        Return True


DumpToXMLError:

        Call WriteToScreen("Error has occurred " & Trim(Str(Err.Number)) & " " & Err.Description & " in module DumpToXML", "FAILURE - ERROR")
        If WriteOutTheArraytoConsole(lstSharepointSites.aStrLogArr, "GarvoNor.Log") Then Console.WriteLine("Log Written - Check it as there was an error!")
    End Function

    ''' <summary>
    ''' Writes one File element holding three child elements with the name, the stored FileSize
    ''' value, and the validity text passed in.
    ''' </summary>
    Public Sub WriteFileElement(ByVal writer As XmlWriter, strFilename As String, ifilesize As Integer, strValid As String)
        writer.WriteStartElement("File")
        writer.WriteElementString("File_Name", strFilename)
        ' XmlConvert.ToString formats the integer using invariant culture, so the output does not
        ' depend on the machine's locale.
        writer.WriteElementString("FileSize_kb", XmlConvert.ToString(ifilesize))
        writer.WriteElementString("Is_It_Valid", strValid)
        writer.WriteEndElement()
    End Sub


    ''' <summary>
    ''' Rebuilds arrHosts and arrDocLibs from scratch. An empty strRooturl takes every site
    ''' collection in every web application. A non-empty value keeps only site collections whose URL
    ''' matches it, ignoring case. Only the root web's document libraries are listed, not those of
    ''' subwebs.
    ''' </summary>
    Public Function GetWebsandDocLib(strRooturl As String) As Boolean
        Dim iTotalDocLib As Integer = 0
        Dim iCountDocLib As Integer = 0
        Dim iCountHost As Integer = 0
        Dim i As Integer = 0
        Dim bIsWebInScope As Boolean = False

        On Error GoTo GetWebsandDocLibTheError

        Dim farm As SPFarm = SPFarm.Local
        Dim service As SPService
        Dim oDocLibList As SPListCollection
        Dim webApp As SPWebApplication
        Dim wa As SPWebApplicationCollection
        Dim wsvc As SPWebService
        Dim oSPSite As Microsoft.SharePoint.SPSite
        Dim siteColl As Microsoft.SharePoint.Administration.SPSiteCollection

        ' Erase sets both arrays to Nothing, so the counters starting at zero index them from a
        ' clean slate.
        Erase arrHosts
        Erase arrDocLibs

        For Each service In farm.Services
            ' Only web services hold web applications; all other farm services are skipped.
            If TypeOf service Is Microsoft.SharePoint.Administration.SPWebService Then ' just get all the sites and document libraries
                wsvc = CType(service, Microsoft.SharePoint.Administration.SPWebService)
                wa = wsvc.WebApplications
                For Each webApp In wa

                    siteColl = webApp.Sites
                    For Each oSPSite In siteColl 'for each of the list of sites in the Web Application

                        bIsWebInScope = False
                        If strRooturl <> "" Then
                            If UCase(oSPSite.Url) = UCase(strRooturl) Then bIsWebInScope = True
                        Else
                            bIsWebInScope = True
                        End If

                        If bIsWebInScope Then

                            ' The host is recorded even when its root web has no document
                            ' libraries.
                            ReDim Preserve arrHosts(iCountHost)
                            arrHosts(iCountHost) = oSPSite.Url
                            iCountHost = iCountHost + 1

                            oDocLibList = oSPSite.RootWeb.GetListsOfType(SPBaseType.DocumentLibrary)
                            iTotalDocLib = oDocLibList.Count

                            For i = 0 To iTotalDocLib - 1
                                ReDim Preserve arrDocLibs(iCountDocLib)
                                arrDocLibs(iCountDocLib).DocLibraryTitle = oDocLibList(i).Title
                                arrDocLibs(iCountDocLib).WebHost = oSPSite.Url
                                iCountDocLib = iCountDocLib + 1
                            Next
                            ' A given root URL matches one site collection, so the search of this
                            ' web application stops there; an empty root URL takes them all.
                            If strRooturl <> "" Then
                                ' The site is disposed before leaving the loop, because the
                                ' Dispose call below is skipped by Exit For.
                                oSPSite.Dispose()
                                Exit For
                            End If
                        End If
                        ' Each site collection object is disposed once it has been read, whether
                        ' or not it was in scope.
                        oSPSite.Dispose()

                    Next

                Next
            End If


        Next


        Return True

GetWebsandDocLibTheError:

        Call WriteToScreen("Error has occurred " & Trim(Str(Err.Number)) & " " & Err.Description & " in module GetWebsandDocLib", "FAILURE - ERROR")
        If WriteOutTheArraytoConsole(lstSharepointSites.aStrLogArr, "GarvoNor.Log") Then Console.WriteLine("Log Written - Check it as there was an error!")

    End Function


    ''' <summary>
    ''' Releases any previously held site and web, then opens strSiteUrl and selects the web named
    ''' strWebName from AllWebs. It returns True on success; on failure the error is logged and it
    ''' returns False.
    ''' </summary>
    Public Function OpenOneSharepointSite(strSiteUrl As String, strWebName As String) As Boolean
        ' Resume Next lets the first call pass even while both objects are still Nothing.
        On Error Resume Next
        theSharepointSite.Dispose()
        theSharepointWeb.Dispose()
        On Error GoTo OpenOneSharepointSiteError  'Set error handling on

        theSharepointSite = New Microsoft.SharePoint.SPSite(strSiteUrl) 'open the sharepoint site
        theSharepointWeb = theSharepointSite.AllWebs.Item(strWebName) 'connect to the site

        OpenOneSharepointSite = True
        Exit Function

OpenOneSharepointSiteError:

        Call WriteToScreen("Error has occurred " & Trim(Str(Err.Number)) & " " & Err.Description & " in module OpenOneSharePointSite", "FAILURE - ERROR")
        If WriteOutTheArraytoConsole(lstSharepointSites.aStrLogArr, "GarvoNor.Log") Then Console.WriteLine("Log Written - Check it as there was an error!")

    End Function

    Public Function ConvertHTTPtoUNC(strDocLib As String) As String
        On Error GoTo ConvertHTTPtoUNCError  'Set error handling on
        Dim i As Integer = 0
        Dim strTemp As String

        strTemp = LCase(Mid(strDocLib, InStr(strDocLib, "//") + 2, Len(strDocLib)))
        ' And evaluates both sides. A remainder shorter than five characters gives Mid a start
        ' below 1, which raises an error handled below, and the function then returns Nothing.
        If InStr(strTemp, "/forms/") > 0 And Mid(strTemp, Len(strTemp) - 4, 5) = ".aspx" Then
            ' InStr points at the slash that opens "/forms/", so the cut keeps that slash and the
            ' path ends with a separator.
            strTemp = Mid(strTemp, 1, InStr(strTemp, "/forms/"))
        End If

        For i = 1 To Len(strTemp)
            If Mid(strTemp, i, 1) = "/" Then
                Mid(strTemp, i, 1) = "\"
            End If
        Next i

        strTemp = ConvCharInString("%20", " ", strTemp) 'convert any %20 characters to the Unicode space character
        ' The two leading backslashes make the host name the first part of the UNC path.
        strTemp = "\\" & strTemp
        Return strTemp

ConvertHTTPtoUNCError:

        Call WriteToScreen("Error has occurred " & Trim(Str(Err.Number)) & " " & Err.Description & " in module ConvertHTTPtoUNC", "FAILURE - ERROR")
        If WriteOutTheArraytoConsole(lstSharepointSites.aStrLogArr, "GarvoNor.Log") Then Console.WriteLine("Log Written - Check it as there was an error!")

    End Function

    ''' <summary>
    ''' Replaces every occurrence of strCharsToReplace with strCharsUsed, one at a time. After each
    ''' replacement the scan restarts from the start of the string. Because of this, text formed by
    ''' a replacement is matched again: replacing "aa" with "a" turns "aaaa" into "aaa", then "aa",
    ''' then "a".
    ''' </summary>
    Public Function ConvCharInString(strCharsToReplace As String, _
                       strCharsUsed As String, _
                       strStringToCheck As String) As String
        On Error GoTo ConvCharInStringError  'Set error handling on

        Dim iCount As Integer
        Dim bContinue As Boolean
        Dim strFront As String
        Dim strEnd As String
        Dim strStringX As String


        strStringX = strStringToCheck

        ' Each pass either makes one replacement and sets bContinue, or finds no match and ends
        ' the loop.
        Do
            bContinue = False
            For iCount = 1 To Len(strStringX)
                ' A match may end on the last character of the string.
                If iCount + Len(strCharsToReplace) - 1 <= Len(strStringX) Then
                    If Mid(strStringX, iCount, Len(strCharsToReplace)) = strCharsToReplace Then
                        bContinue = True
                        ' Example: in "a%20b" the match is found at position 2, so the front part
                        ' is "a", the end part is "b", and the result is "a b".
                        strFront = Mid(strStringX, 1, iCount - 1)
                        strEnd = Mid(strStringX, iCount + Len(strCharsToReplace), Len(strStringX))
                        strStringX = strFront & strCharsUsed & strEnd
                        Exit For
                    End If
                End If
            Next
            If Not bContinue Then
                Exit Do
            End If
        Loop

        Return strStringX


' On error the function returns Nothing after logging, instead of returning a partly converted
' string.
ConvCharInStringError:

        Call WriteToScreen("Error has occurred " & Trim(Str(Err.Number)) & " " & Err.Description & " in module ConvCharInString", "FAILURE - ERROR")
        If WriteOutTheArraytoConsole(lstSharepointSites.aStrLogArr, "GarvoNor.Log") Then Console.WriteLine("Log Written - Check it as there was an error!")

    End Function


End Module
