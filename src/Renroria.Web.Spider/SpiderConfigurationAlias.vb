' Maps an alias element's type, currentValue and newValue XML attributes onto plain string
' properties.
Imports System.Xml.Serialization

<Serializable()> _
Public Class SpiderConfigurationAlias

    <XmlAttribute("type")> _
    Property Type As String
    <XmlAttribute("currentValue")> _
    Property CurrentValue As String
    <XmlAttribute("newValue")> _
    Property NewValue As String

End Class
