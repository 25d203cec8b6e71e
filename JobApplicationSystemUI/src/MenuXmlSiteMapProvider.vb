Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports BaseClasses.Configuration
Imports BaseClasses.Utils

' To support the SiteMap Menu control to show only those pages that the
' logged-in user is authorized to see...

Public Class MenuXmlSiteMapProvider
  Inherits System.Web.XmlSiteMapProvider

  Public Overrides Function IsAccessibleToUser(ByVal context As System.Web.HttpContext, ByVal node As System.Web.SiteMapNode) As Boolean
    If (ApplicationSettings.Current.SecurityDisabled) Then
      Return True
    End If

    If (node.Roles.Count = 0) Then
      Return True
    End If

    Return SecurityControls.IsUserInRole(context, node.Roles)
  End Function

  ' Mono's XmlSiteMapProvider makes its root node visible before the child nodes are added, so a
  ' request arriving while the first one builds the site map would get a menu with nodes missing.
  Public Overrides Function BuildSiteMap() As System.Web.SiteMapNode
    SyncLock Me
      Return MyBase.BuildSiteMap()
    End SyncLock
  End Function

End Class
