' Holds one command's four text settings so XmlSerializer can read and write them as the name,
' locator, type and value attributes of a single element; the Serializable mark also lets binary
' formatters copy the private fields.
Imports System.Xml.Serialization
<Serializable()> _
Public Class SpiderConfigurationCommand
    Private m_name As String
    Private m_locator As String
    Private m_type As String
    Private m_value As string

    ''' <summary>
    ''' XML documents must use the names given in these attributes, not the property names, so
    ''' renaming one leaves existing files unable to fill that property.
    ''' </summary>
    <XmlAttribute("name")>
    Public Property Name As String
        Get
            Return m_name
        End Get
        Set(ByVal value As String)
            m_name = value
        End Set
    End Property

    <XmlAttribute("locator")>
    Public Property Locator As String
        Get
            Return m_locator
        End Get
        Set(ByVal value As String)
            m_locator = value
        End Set
    End Property

    <XmlAttribute("type")>
    Public Property Type As String
        Get
            Return m_type
        End Get
        Set(ByVal value As String)
            m_type = value
        End Set
    End Property

    <XmlAttribute("value")>
    Public Property Value As String
        Get
            Return m_value
        End Get
        Set(ByVal value As String)
            m_value = value
        End Set
    End Property


End Class
