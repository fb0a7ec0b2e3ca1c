' Stand-in for the SharePoint server (Microsoft.SharePoint.Administration): serves the farm of the
' XML file that the environment variable SPFARM_FILE names, one web service holding its web applications.

Namespace Microsoft.SharePoint.Administration

    Public Class SPFarm
        Public ReadOnly Property Services As SPService()

        ''' <summary>The farm file read afresh; Nothing when SPFARM_FILE names no file.</summary>
        Public Shared ReadOnly Property Local As SPFarm
            Get
                Dim xFarm As XElement = FarmFile.Load()
                If xFarm Is Nothing Then Return Nothing
                Return New SPFarm(xFarm)
            End Get
        End Property

        Private Sub New(xFarm As XElement)
            Services = {New SPWebService(xFarm)}
        End Sub
    End Class

    Public Class SPService
    End Class

    Public Class SPWebService
        Inherits SPService
        Public ReadOnly Property WebApplications As SPWebApplicationCollection

        Friend Sub New(xFarm As XElement)
            WebApplications = New SPWebApplicationCollection((From x In xFarm.<WebApplication> Select New SPWebApplication(x)).ToList())
        End Sub
    End Class

    Public Class SPWebApplicationCollection
        Inherits ReadOnlyCollection(Of SPWebApplication)
        Friend Sub New(lstWebApps As IList(Of SPWebApplication))
            MyBase.New(lstWebApps)
        End Sub
    End Class

    Public Class SPWebApplication
        Public ReadOnly Property Sites As SPSiteCollection

        Friend Sub New(xWebApp As XElement)
            Sites = New SPSiteCollection((From x In xWebApp.<Site> Select New SPSite(x)).ToList())
        End Sub
    End Class

    Public Class SPSiteCollection
        Inherits ReadOnlyCollection(Of SPSite)
        Friend Sub New(lstSites As IList(Of SPSite))
            MyBase.New(lstSites)
        End Sub
    End Class

End Namespace
