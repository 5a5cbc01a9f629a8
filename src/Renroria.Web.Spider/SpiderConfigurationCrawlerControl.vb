' Maps a crawler control's name and locator XML attributes onto strings.
Imports System.Xml.Serialization

<Serializable()> _
Public Class SpiderConfigurationCrawlerControl

    <XmlAttribute("name")> _
    Property Name As String
    <XmlAttribute("locator")> _
    Property Locator As String

End Class
