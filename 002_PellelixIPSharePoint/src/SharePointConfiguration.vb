' Holds the SharePoint connection settings and defaults that the integration objects read through
' their configuration property. Each property is offered as a designer input through its
' attribute, with defaults given as strings: the site URL, an item limit of 500 and a 30-second
' poll interval.
Imports Pellelix.QuickIntegrationKit

<PellelixDataAttribute("SharePoint Configuration")> _
Public Class SharePointConfiguration
    <PellelixInputAttribute("SharePoint Site URL", Default:="http://site/")> _
    Public Property SiteUrl() As String
    <PellelixInputAttribute()> _
    Public Property Username() As String
    <PellelixInputAttribute("Password", PasswordProtected:=True)> _
    Public Property Password() As String
    <PellelixInputAttribute("Domain")> _
    Public Property Domain() As String
    <PellelixInputAttribute("List Name")> _
    Public Property List() As String
    <PellelixInputAttribute("Default Items Returned Limit", Default:="500")> _
    Public Property MaxItemsDefault() As Integer
    <PellelixInputAttribute("Default Monitor Poll Interval (in seconds)", Default:="30")> _
    Public Property DefaultPollInterval() As Integer

End Class
