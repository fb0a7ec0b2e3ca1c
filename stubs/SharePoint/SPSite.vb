' Stand-in for the SharePoint server (Microsoft.SharePoint): serves the site collections, webs, document
' libraries, folders and files of the farm file that the environment variable SPFARM_FILE names.
' Each member reads the XML attribute of its own name; an absent one gives Nothing, 0, Guid.Empty or
' the default date, but CheckOutType, which is named (Online, Offline or None), gives None.

Namespace Microsoft.SharePoint

    Friend Module FarmFile
        Public Function Load() As XElement
            Dim strFile As String = Environment.GetEnvironmentVariable("SPFARM_FILE")
            If strFile = "" OrElse Not IO.File.Exists(strFile) Then Return Nothing
            Return XElement.Load(strFile)
        End Function

        Public Function ToDate(strValue As String) As Date
            If strValue Is Nothing Then Return Nothing
            Return Date.Parse(strValue, CultureInfo.InvariantCulture)
        End Function

        Public Function ToGuid(strValue As String) As Guid
            If strValue Is Nothing Then Return Guid.Empty
            Return Guid.Parse(strValue)
        End Function

        Public Function ToUser(strName As String) As SPUser
            If strName Is Nothing Then Return Nothing
            Return New SPUser(strName)
        End Function
    End Module

    Public Enum SPBaseType
        DocumentLibrary = 1
    End Enum

    Public Class SPSite
        Public ReadOnly Property Url As String
        Public ReadOnly Property RootWeb As SPWeb
        Public ReadOnly Property AllWebs As SPWebCollection

        ''' <summary>Opens the Site element whose Url is strUrl, case ignored.</summary>
        Public Sub New(strUrl As String)
            ' SharePoint's SPSite accepts any URL inside a site collection. This stub opens only a
            ' Site whose Url equals strUrl (case ignored) and throws FileNotFoundException for any
            ' other.
            Me.New(FindSite(strUrl))
        End Sub

        Friend Sub New(xSite As XElement)
            Url = xSite.@Url
            RootWeb = New SPWeb(xSite)
            AllWebs = New SPWebCollection(xSite)
        End Sub

        Private Shared Function FindSite(strUrl As String) As XElement
            Dim xFarm As XElement = FarmFile.Load()
            If xFarm Is Nothing Then Throw New IO.FileNotFoundException("No farm file: SPFARM_FILE names none.")
            Dim xSite As XElement = xFarm...<Site>.FirstOrDefault(Function(x) String.Equals(x.@Url, strUrl, StringComparison.OrdinalIgnoreCase))
            If xSite Is Nothing Then Throw New IO.FileNotFoundException("No site collection at " & strUrl & ".")
            Return xSite
        End Function

        Public Function OpenWeb() As SPWeb
            Return RootWeb
        End Function

        Public Sub Dispose()
            ' The farm file is read whole when the site opens, so nothing stays open.
        End Sub
    End Class

    Public Class SPWebCollection
        Private ReadOnly xSite As XElement

        Friend Sub New(xSiteElement As XElement)
            xSite = xSiteElement
        End Sub

        ''' <summary>The Web child named strName; an empty name gives the root web.</summary>
        Default Public ReadOnly Property Item(strName As String) As SPWeb
            Get
                If strName = "" Then Return New SPWeb(xSite)
                Dim xWeb As XElement = xSite.<Web>.FirstOrDefault(Function(x) x.@Name = strName)
                If xWeb Is Nothing Then Throw New ArgumentException("No web named " & strName & ".")
                Return New SPWeb(xWeb)
            End Get
        End Property
    End Class

    Public Class SPWeb
        Private ReadOnly xWeb As XElement
        Private ReadOnly oRootFolder As New SPFolder(New XElement("Web"), "", "", Nothing)

        Friend Sub New(xWebElement As XElement)
            xWeb = xWebElement
        End Sub

        Private Function FindLibrary(strTitle As String) As XElement
            Dim xLibrary As XElement = xWeb.<Library>.FirstOrDefault(Function(x) x.@Title = strTitle)
            If xLibrary Is Nothing Then Throw New ArgumentException("No document library titled " & strTitle & ".")
            Return xLibrary
        End Function

        ''' <summary>The root folder of the library titled strTitle.</summary>
        Public ReadOnly Property Folders(strTitle As String) As SPFolder
            Get
                Return New SPFolder(FindLibrary(strTitle), strTitle, strTitle, oRootFolder)
            End Get
        End Property

        ''' <summary>
        ''' Looks the library up by title, whereas SharePoint's GetList takes the list's URL.
        ''' </summary>
        Public Function GetList(strTitle As String) As SPList
            Return New SPList(FindLibrary(strTitle))
        End Function

        ''' <summary>
        ''' baseType is ignored and every Library element is returned, whereas SharePoint returns
        ''' only the lists of the given base type.
        ''' </summary>
        Public Function GetListsOfType(baseType As SPBaseType) As SPListCollection
            Return New SPListCollection((From x In xWeb.<Library> Select New SPList(x)).ToList())
        End Function

        Public Sub Dispose()
            ' Nothing stays open: see SPSite.Dispose.
        End Sub
    End Class

    Public Class SPListCollection
        Inherits ReadOnlyCollection(Of SPList)
        Friend Sub New(lstLists As IList(Of SPList))
            MyBase.New(lstLists)
        End Sub
    End Class

    Public Class SPList
        Public ReadOnly Property Title As String
        Public ReadOnly Property EmailAlias As String
        Public ReadOnly Property Author As SPUser
        Public ReadOnly Property Created As Date

        Friend Sub New(xLibrary As XElement)
            Title = xLibrary.@Title
            EmailAlias = xLibrary.@EmailAlias
            Author = ToUser(xLibrary.@Author)
            Created = ToDate(xLibrary.@Created)
        End Sub
    End Class

    Public Class SPFolder
        Public ReadOnly Property Name As String
        Public ReadOnly Property URL As String
        Public ReadOnly Property UniqueId As Guid
        Public ReadOnly Property ParentFolder As SPFolder
        Public ReadOnly Property Files As SPFileCollection
        Public ReadOnly Property SubFolders As SPFolder()

        Friend Sub New(xFolder As XElement, strName As String, strUrl As String, oParent As SPFolder)
            Name = strName
            URL = strUrl
            ParentFolder = oParent
            UniqueId = ToGuid(xFolder.@UniqueId)
            Files = New SPFileCollection((From x In xFolder.<File> Select New SPFile(x, strUrl)).ToList())
            SubFolders = (From x In xFolder.<Folder> Select New SPFolder(x, x.@Name, strUrl & "/" & x.@Name, Me)).ToArray()
        End Sub
    End Class

    Public Class SPFileCollection
        Inherits ReadOnlyCollection(Of SPFile)
        Friend Sub New(lstFiles As IList(Of SPFile))
            MyBase.New(lstFiles)
        End Sub
    End Class

    Public Class SPFile
        Public ReadOnly Property Name As String
        Public ReadOnly Property Length As Long
        Public ReadOnly Property Author As SPUser
        Public ReadOnly Property CheckOutType As SPCheckOutType
        Public ReadOnly Property CheckedOutByUser As SPUser
        Public ReadOnly Property CheckedOutDate As Date
        Public ReadOnly Property CheckInComment As String
        Public ReadOnly Property MajorVersion As Integer
        Public ReadOnly Property MinorVersion As Integer
        Public ReadOnly Property ModifiedBy As SPUser
        Public ReadOnly Property TimeCreated As Date
        Public ReadOnly Property TimeLastModified As Date
        Public ReadOnly Property Title As String
        Public ReadOnly Property URL As String
        Public ReadOnly Property UniqueId As Guid

        Public Enum SPCheckOutType
            Online = 0
            Offline = 1
            None = 2
        End Enum

        Friend Sub New(xFile As XElement, strFolderUrl As String)
            Name = xFile.@Name
            Length = CLng(Val(xFile.@Length))
            Author = ToUser(xFile.@Author)
            CheckOutType = If(xFile.@CheckOutType Is Nothing, SPCheckOutType.None, [Enum].Parse(Of SPCheckOutType)(xFile.@CheckOutType))
            CheckedOutByUser = ToUser(xFile.@CheckedOutByUser)
            CheckedOutDate = ToDate(xFile.@CheckedOutDate)
            CheckInComment = xFile.@CheckInComment
            MajorVersion = CInt(Val(xFile.@MajorVersion))
            MinorVersion = CInt(Val(xFile.@MinorVersion))
            ModifiedBy = New SPUser(xFile.@ModifiedBy)
            TimeCreated = ToDate(xFile.@TimeCreated)
            TimeLastModified = ToDate(xFile.@TimeLastModified)
            Title = xFile.@Title
            URL = strFolderUrl & "/" & Name
            UniqueId = ToGuid(xFile.@UniqueId)
        End Sub
    End Class

    Public Class SPUser
        Public ReadOnly Property Name As String
        Public ReadOnly Property LoginName As String

        ''' <summary>
        ''' Name and LoginName both get the one attribute, while SharePoint keeps a display name
        ''' apart from the login name.
        ''' </summary>
        Friend Sub New(strName As String)
            Name = strName
            LoginName = strName
        End Sub
    End Class

End Namespace
