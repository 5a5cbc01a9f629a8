' Holds one pane's settings as a flat record that XmlSerializer maps to six attributes on one
' element; each property only stores and returns its value unchecked, so callers see exactly what
' the XML held.
Imports System.Xml.Serialization

<Serializable()> _
Public Class SpiderConfigurationPaneControl
#Region "[ Constructors ]"

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Initializes a new instance of the Spider Configuration Pane Control class.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Sub New()
    End Sub

#End Region

#Region "[ Properties ]"

    ''' <summary>
    ''' Until set, the fields keep the language defaults of Nothing, 0 and False, and these are also
    ''' the values a property keeps when its attribute is missing from the XML.
    ''' </summary>
    Private m_name As String
    Private m_type As Integer
    Private m_locator As String
    Private m_descend As Boolean
    Private m_dynamic As Boolean
    Private m_disregard As Boolean

    <XmlAttribute("name")>
    Public Property Name() As String
        Get
            Return m_name
        End Get
        Set(ByVal value As String)
            m_name = value
        End Set
    End Property


    ''' <summary>
    ''' Unlike the text Type of SpiderConfigurationCommand, this Type is an Integer, so
    ''' deserialization fails if the attribute does not parse as a whole number.
    ''' </summary>
    <XmlAttribute("type")>
    Public Property Type() As Integer
        Get
            Return m_type
        End Get
        Set(ByVal value As Integer)
            m_type = value
        End Set
    End Property


    <XmlAttribute("locator")>
    Public Property Locator() As String
        Get
            Return m_locator
        End Get
        Set(ByVal value As String)
            m_locator = value
        End Set
    End Property


    ''' <summary>
    ''' Boolean attributes are written as true or false, and they must be in that XML form to read
    ''' back.
    ''' </summary>
    <XmlAttribute("descend")>
    Public Property Descend() As Boolean
        Get
            Return m_descend
        End Get
        Set(ByVal value As Boolean)
            m_descend = value
        End Set
    End Property

    <XmlAttribute("dynamic")>
    Public Property Dynamic() As Boolean
        Get
            Return m_dynamic
        End Get
        Set(ByVal value As Boolean)
            m_dynamic = value
        End Set
    End Property

    <XmlAttribute("disregard")> _
    Public Property Disregard() As Boolean
        Get
            Return m_disregard
        End Get
        Set(ByVal value As Boolean)
            m_disregard = value
        End Set
    End Property

#End Region

End Class
