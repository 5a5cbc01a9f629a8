' Maps a control element's six XML attributes onto string properties for XmlSerializer; none is
' parsed or checked here, so unset attributes stay Nothing.
Imports System.Xml.Serialization

<Serializable()> _
Public Class SpiderConfigurationControl

    <XmlAttribute("type")> _
    Property Type As String
    <XmlAttribute("prefix")> _
    Property Prefix As String
    <XmlAttribute("attribute")> _
    Property Attribute As String
    <XmlAttribute("locator")> _
    Property Locator As String
    <XmlAttribute("captionId")> _
    Property CaptionId As String
    <XmlAttribute("xpath")> _
    Property XPath As String

End Class
