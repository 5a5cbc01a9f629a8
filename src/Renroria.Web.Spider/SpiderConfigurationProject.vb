' Holds the settings for one project run as a property bag that can round-trip through
' XmlSerializer, where each property only reads or writes its private backing field and the
' attributes decide the XML shape. Fifteen scalar settings, covering project names, url, browser,
' window size and position, headless, credentials, solution and screenshot paths, and the
' identifier settings, become attributes on the root element, which takes the class name because
' no XmlRoot is given. The eight lists become wrapped child elements such as Panes/Pane.
' WindowMaximize, CrawlerDirectory, the generator paths, EnrollerIncludeExternalLinks, every
' Enable* flag and every Include* flag other than the three IncludeIdentifier ones carry
' XmlIgnore, so other code must set them after loading. No property validates its value.
Imports System.Xml.Serialization

''' <summary>
''' Serializable opts the class into runtime formatter serialization, which copies the private
''' fields rather than going through the properties, so it ignores the Xml attributes and carries
''' every field, including those XmlSerializer skips; the list element types must be serializable
''' too for that to succeed.
''' </summary>
<Serializable()>
Public Class SpiderConfigurationProject

#Region "Attributes"
    ''' <summary>
    ''' The fields carry no initial values here, so strings start as Nothing and Booleans as False
    ''' unless something else sets them; the lists start empty.
    ''' </summary>
    Private xProjectName As String
    Private xSubProjectName As String
    Private xUrl As String
    Private xBrowser As String
    Private xWindowSize As String
    Private xWindowPosition As String
    ''' <summary>
    ''' xWindowMaximize is reachable only through a property marked XmlIgnore, so an object loaded
    ''' from XML has it False until other code sets it.
    ''' </summary>
    Private xWindowMaximize As Boolean
    Private xHeadless As Boolean
    Private xUserId As String
    Private xPassword As String
    Private xSolutionPath As String
    Private xCrawlerDirectory As String
    Private xCodeGeneratorPath As String
    Private xTestGeneratorPath As String
    Private xScreenshotsPath As String
    Private xIncludeIdentifierTitle As Boolean
    Private xIncludeIdentifierLocation As Boolean
    Private xIncludeIdentifierLocator As Boolean
    Private xIdentifierLocator As String
    Private xEnrollerIncludeExternalLinks As Boolean
    Private xEnablePreload As Boolean
    Private xEnableCrawler As Boolean
    Private xEnableExplorer As Boolean
    Private xEnableEnroller As Boolean
    Private xEnablePostload As Boolean
    Private xEnableObjectRepositoryReport As Boolean
    Private xEnableCodeGenerator As Boolean
    Private xEnableTestGenerator As Boolean
    Private xIncludeMenus As Boolean
    Private xIncludeComponents As Boolean
    Private xIncludePages As Boolean
    Private xIncludeModels As Boolean
    Private xIncludeFactories As Boolean
    Private xIncludeLoginTests As Boolean
    Private xIncludeMenuTests As Boolean
    Private xIncludeComponentTests As Boolean
    Private xIncludePageTests As Boolean
    Private xIncludeNavigationTests As Boolean
    Private xIncludeFillFormTests As Boolean
    Private xIncludeRecordTests As Boolean
    Private xIncludeHeaderComment As Boolean
    Private xIncludeFillForms As Boolean
    Private xIncludeNatives As Boolean
    Private xOverwriteExistingFiles As Boolean
    Private xEnableScreenshots As Boolean
    Private xEnableHighlights As Boolean
    Private xEnableObjectRepositoryAsXmlFile As Boolean
    ''' <summary>
    ''' The inline New gives a freshly constructed object, including the one XmlSerializer creates
    ''' before reading a document, a list to add to, so callers can use Count or For Each without a
    ''' null check.
    ''' </summary>
    Private xListOfPanes As New List(Of SpiderConfigurationPaneControl)
    Private xListOfControls As New List(Of SpiderConfigurationControl)
    Private xListOfAliases As New List(Of SpiderConfigurationAlias)
    Private xListOfCommands As New List(Of SpiderConfigurationCommand)
    Private xListOfCrawlerControls As New List(Of SpiderConfigurationCrawlerControl)
    Private xListOfRestrictedCrawlerControls As New List(Of SpiderConfigurationCrawlerControl)
    Private xListOfAdditionalLinks As New List(Of String)
    Private xListOfRestrictedLinks As New List(Of String)
#End Region

#Region "Properties"

    ''' <summary>
    ''' The XML names are the strings in these attributes, not the property names, so a property can
    ''' be renamed freely, but changing an attribute string stops existing files from loading into
    ''' that property.
    ''' </summary>
    <XmlAttribute("projectName")>
    Public Property ProjectName As String
        Get
            Return xProjectName
        End Get
        Set(value As String)
            xProjectName = value
        End Set
    End Property

    <XmlAttribute("subProjectName")>
    Public Property SubProjectName As String
        Get
            Return xSubProjectName
        End Get
        Set(value As String)
            xSubProjectName = value
        End Set
    End Property

    ''' <summary>
    ''' When a string property is Nothing, XmlSerializer omits its attribute, and a missing
    ''' attribute leaves the field Nothing on load, so Nothing round-trips, while an empty string is
    ''' written as an empty attribute and comes back empty.
    ''' </summary>
    <XmlAttribute("url")>
    Public Property Url As String
        Get
            Return xUrl
        End Get
        Set(value As String)
            xUrl = value
        End Set
    End Property

    <XmlAttribute("browser")>
    Public Property Browser As String
        Get
            Return xBrowser
        End Get
        Set(value As String)
            xBrowser = value
        End Set
    End Property

    <XmlAttribute("windowSize")>
    Public Property WindowSize As String
        Get
            Return xWindowSize
        End Get
        Set(value As String)
            xWindowSize = value
        End Set
    End Property

    <XmlAttribute("windowPosition")>
    Public Property WindowPosition As String
        Get
            Return xWindowPosition
        End Get
        Set(value As String)
            xWindowPosition = value
        End Set
    End Property

    ''' <summary>
    ''' WindowMaximize sits between two serialized window settings but is ignored, so size and
    ''' position survive a save and reload while the maximize choice falls back to False.
    ''' </summary>
    <XmlIgnore()>
    Public Property WindowMaximize As Boolean
        Get
            Return xWindowMaximize
        End Get
        Set(value As Boolean)
            xWindowMaximize = value
        End Set
    End Property

    ''' <summary>
    ''' A Boolean attribute is written as "true" or "false"; when it is absent on load, the field
    ''' keeps its default of False.
    ''' </summary>
    <XmlAttribute("headless")>
    Public Property Headless As Boolean
        Get
            Return xHeadless
        End Get
        Set(value As Boolean)
            xHeadless = value
        End Set
    End Property

    <XmlAttribute("userId")>
    Public Property UserId As String
        Get
            Return xUserId
        End Get
        Set(value As String)
            xUserId = value
        End Set
    End Property

    <XmlAttribute("password")>
    Public Property Password As String
        Get
            Return xPassword
        End Get
        Set(value As String)
            xPassword = value
        End Set
    End Property

    <XmlAttribute("solutionPath")>
    Public Property SolutionPath As String
        Get
            Return xSolutionPath
        End Get
        Set(value As String)
            xSolutionPath = value
        End Set
    End Property

    ''' <summary>
    ''' From here through EnableObjectRepositoryAsXmlFile, every property except ScreenshotsPath,
    ''' the three IncludeIdentifier flags and IdentifierLocator is ignored, so a save and reload
    ''' resets each of them to Nothing or False.
    ''' </summary>
    <XmlIgnore()>
    Public Property CrawlerDirectory As String
        Get
            Return xCrawlerDirectory
        End Get
        Set(value As String)
            xCrawlerDirectory = value
        End Set
    End Property

    <XmlIgnore()>
    Public Property CodeGeneratorPath As String
        Get
            Return xCodeGeneratorPath
        End Get
        Set(value As String)
            xCodeGeneratorPath = value
        End Set
    End Property

    <XmlIgnore()>
    Public Property TestGeneratorPath As String
        Get
            Return xTestGeneratorPath
        End Get
        Set(value As String)
            xTestGeneratorPath = value
        End Set
    End Property

    <XmlAttribute("screenshotsPath")>
    Public Property ScreenshotsPath As String
        Get
            Return xScreenshotsPath
        End Get
        Set(value As String)
            xScreenshotsPath = value
        End Set
    End Property

    ''' <summary>
    ''' The three IncludeIdentifier flags are independent Booleans; any combination, including all
    ''' False, is stored as given.
    ''' </summary>
    <XmlAttribute("includeIdentifierTitle")>
    Public Property IncludeIdentifierTitle As Boolean
        Get
            Return xIncludeIdentifierTitle
        End Get
        Set(value As Boolean)
            xIncludeIdentifierTitle = value
        End Set
    End Property

    <XmlAttribute("includeIdentifierLocation")>
    Public Property IncludeIdentifierLocation As Boolean
        Get
            Return xIncludeIdentifierLocation
        End Get
        Set(value As Boolean)
            xIncludeIdentifierLocation = value
        End Set
    End Property

    <XmlAttribute("includeIdentifierLocator")>
    Public Property IncludeIdentifierLocator As Boolean
        Get
            Return xIncludeIdentifierLocator
        End Get
        Set(value As Boolean)
            xIncludeIdentifierLocator = value
        End Set
    End Property

    ''' <summary>
    ''' IdentifierLocator is stored and returned unchanged, and nothing here links it to
    ''' IncludeIdentifierLocator, so one can be set while the other is empty or False.
    ''' </summary>
    <XmlAttribute("identifierLocator")>
    Public Property IdentifierLocator As String
        Get
            Return xIdentifierLocator
        End Get
        Set(value As String)
            xIdentifierLocator = value
        End Set
    End Property

    <XmlIgnore()>
    Public Property EnrollerIncludeExternalLinks As Boolean
        Get
            Return xEnrollerIncludeExternalLinks
        End Get
        Set(value As Boolean)
            xEnrollerIncludeExternalLinks = value
        End Set
    End Property

    ''' <summary>
    ''' The Enable* flags are separate Booleans with no order or mutual exclusion enforced in this
    ''' class; any combination, including all False, is accepted.
    ''' </summary>
    <XmlIgnore()>
    Public Property EnablePreload As Boolean
        Get
            Return xEnablePreload
        End Get
        Set(value As Boolean)
            xEnablePreload = value
        End Set
    End Property

    <XmlIgnore()>
    Public Property EnableCrawler As Boolean
        Get
            Return xEnableCrawler
        End Get
        Set(value As Boolean)
            xEnableCrawler = value
        End Set
    End Property

    <XmlIgnore()>
    Public Property EnableExplorer As Boolean
        Get
            Return xEnableExplorer
        End Get
        Set(value As Boolean)
            xEnableExplorer = value
        End Set
    End Property

    <XmlIgnore()>
    Public Property EnableEnroller As Boolean
        Get
            Return xEnableEnroller
        End Get
        Set(value As Boolean)
            xEnableEnroller = value
        End Set
    End Property

    <XmlIgnore()>
    Public Property EnablePostload As Boolean
        Get
            Return xEnablePostload
        End Get
        Set(value As Boolean)
            xEnablePostload = value
        End Set
    End Property

    <XmlIgnore()>
    Public Property EnableObjectRepositoryReport As Boolean
        Get
            Return xEnableObjectRepositoryReport
        End Get
        Set(value As Boolean)
            xEnableObjectRepositoryReport = value
        End Set
    End Property

    <XmlIgnore()>
    Public Property EnableCodeGenerator As Boolean
        Get
            Return xEnableCodeGenerator
        End Get
        Set(value As Boolean)
            xEnableCodeGenerator = value
        End Set
    End Property

    <XmlIgnore()>
    Public Property EnableTestGenerator As Boolean
        Get
            Return xEnableTestGenerator
        End Get
        Set(value As Boolean)
            xEnableTestGenerator = value
        End Set
    End Property

    <XmlIgnore()>
    Public Property IncludeMenus As Boolean
        Get
            Return xIncludeMenus
        End Get
        Set(value As Boolean)
            xIncludeMenus = value
        End Set
    End Property

    <XmlIgnore()>
    Public Property IncludeComponents As Boolean
        Get
            Return xIncludeComponents
        End Get
        Set(value As Boolean)
            xIncludeComponents = value
        End Set
    End Property

    <XmlIgnore()>
    Public Property IncludePages As Boolean
        Get
            Return xIncludePages
        End Get
        Set(value As Boolean)
            xIncludePages = value
        End Set
    End Property

    <XmlIgnore()>
    Public Property IncludeModels As Boolean
        Get
            Return xIncludeModels
        End Get
        Set(value As Boolean)
            xIncludeModels = value
        End Set
    End Property

    <XmlIgnore()>
    Public Property IncludeFactories As Boolean
        Get
            Return xIncludeFactories
        End Get
        Set(value As Boolean)
            xIncludeFactories = value
        End Set
    End Property

    ''' <summary>
    ''' The Include*Tests flags are not tied to the Include* flags above them, so IncludeMenuTests
    ''' can be True while IncludeMenus is False.
    ''' </summary>
    <XmlIgnore()>
    Public Property IncludeLoginTests As Boolean
        Get
            Return xIncludeLoginTests
        End Get
        Set(value As Boolean)
            xIncludeLoginTests = value
        End Set
    End Property

    <XmlIgnore()>
    Public Property IncludeMenuTests As Boolean
        Get
            Return xIncludeMenuTests
        End Get
        Set(value As Boolean)
            xIncludeMenuTests = value
        End Set
    End Property

    <XmlIgnore()>
    Public Property IncludeComponentTests As Boolean
        Get
            Return xIncludeComponentTests
        End Get
        Set(value As Boolean)
            xIncludeComponentTests = value
        End Set
    End Property

    <XmlIgnore()>
    Public Property IncludePageTests As Boolean
        Get
            Return xIncludePageTests
        End Get
        Set(value As Boolean)
            xIncludePageTests = value
        End Set
    End Property

    <XmlIgnore()>
    Public Property IncludeNavigationTests As Boolean
        Get
            Return xIncludeNavigationTests
        End Get
        Set(value As Boolean)
            xIncludeNavigationTests = value
        End Set
    End Property

    <XmlIgnore()>
    Public Property IncludeFillFormTests As Boolean
        Get
            Return xIncludeFillFormTests
        End Get
        Set(value As Boolean)
            xIncludeFillFormTests = value
        End Set
    End Property

    <XmlIgnore()>
    Public Property IncludeRecordTests As Boolean
        Get
            Return xIncludeRecordTests
        End Get
        Set(value As Boolean)
            xIncludeRecordTests = value
        End Set
    End Property

    <XmlIgnore()>
    Public Property IncludeHeaderComment As Boolean
        Get
            Return xIncludeHeaderComment
        End Get
        Set(value As Boolean)
            xIncludeHeaderComment = value
        End Set
    End Property

    <XmlIgnore()>
    Public Property IncludeFillForms As Boolean
        Get
            Return xIncludeFillForms
        End Get
        Set(value As Boolean)
            xIncludeFillForms = value
        End Set
    End Property

    <XmlIgnore()>
    Public Property IncludeNatives As Boolean
        Get
            Return xIncludeNatives
        End Get
        Set(value As Boolean)
            xIncludeNatives = value
        End Set
    End Property

    <XmlIgnore()>
    Public Property OverwriteExistingFiles As Boolean
        Get
            Return xOverwriteExistingFiles
        End Get
        Set(value As Boolean)
            xOverwriteExistingFiles = value
        End Set
    End Property

    <XmlIgnore()>
    Public Property EnableScreenshots As Boolean
        Get
            Return xEnableScreenshots
        End Get
        Set(value As Boolean)
            xEnableScreenshots = value
        End Set
    End Property

    <XmlIgnore()>
    Public Property EnableHighlights As Boolean
        Get
            Return xEnableHighlights
        End Get
        Set(value As Boolean)
            xEnableHighlights = value
        End Set
    End Property

    <XmlIgnore()>
    Public Property EnableObjectRepositoryAsXmlFile As Boolean
        Get
            Return xEnableObjectRepositoryAsXmlFile
        End Get
        Set(value As Boolean)
            xEnableObjectRepositoryAsXmlFile = value
        End Set
    End Property


    ''' <summary>
    ''' List of Panes
    ''' </summary>
    <XmlArrayItem("Pane"), XmlArray("Panes")>
    Public Property ListOfPanes As List(Of SpiderConfigurationPaneControl)
        Get
            ' The getter returns the field itself, so a caller that adds or removes items changes
            ' this object's state directly, and XmlSerializer fills the list on load through this
            ' getter.
            Return xListOfPanes
        End Get
        Friend Set(value As List(Of SpiderConfigurationPaneControl))
            ' The setter is Friend, so only code in the same assembly can replace the whole list.
            ' XmlSerializer works only with public setters, so it treats the property as read-only
            ' and adds items to the existing list. Assigning Nothing here makes the getter return
            ' Nothing and breaks the no-null-check assumption.
            xListOfPanes = value
        End Set
    End Property

    ''' <summary>
    ''' List of Controls
    ''' </summary>
    <XmlArray("Controls"), XmlArrayItem("Control")>
    Public Property ListOfControls As List(Of SpiderConfigurationControl)
        Get
            ' Serialized as a Controls wrapper holding one Control element per item; an empty list
            ' still produces the wrapper with no children.
            Return xListOfControls
        End Get
        Friend Set(value As List(Of SpiderConfigurationControl))
            xListOfControls = value
        End Set
    End Property

    ''' <summary>
    ''' List of Alias
    ''' </summary>
    <XmlArrayItem("Alias"), XmlArray("Aliases")>
    Public Property ListOfAliases As List(Of SpiderConfigurationAlias)
        Get
            ' Aliases/Alias follow the same pattern: the live list is returned, and the item order
            ' in the XML is the list order.
            Return xListOfAliases
        End Get
        Friend Set(value As List(Of SpiderConfigurationAlias))
            xListOfAliases = value
        End Set
    End Property

    ''' <summary>
    ''' List of Commands
    ''' </summary>
    <XmlArray("Commands"), XmlArrayItem("Command")>
    Public Property ListOfCommands As List(Of SpiderConfigurationCommand)
        Get
            ' Commands keep their list order through a save and reload because XmlSerializer
            ' writes and reads items in sequence.
            Return xListOfCommands
        End Get
        Friend Set(value As List(Of SpiderConfigurationCommand))
            xListOfCommands = value
        End Set
    End Property

    ''' <summary>
    ''' List of CrawlerControls
    ''' </summary>
    <XmlArray("CrawlerControls"), XmlArrayItem("CrawlerControl")>
    Public Property ListOfCrawlerControls As List(Of SpiderConfigurationCrawlerControl)
        Get
            ' Both crawler lists share the element type SpiderConfigurationCrawlerControl, so only
            ' the wrapper and item names, CrawlerControls/CrawlerControl versus
            ' RestrictedControls/RestrictedControl, tell them apart in the XML.
            Return xListOfCrawlerControls
        End Get
        Friend Set(value As List(Of SpiderConfigurationCrawlerControl))
            xListOfCrawlerControls = value
        End Set
    End Property

    ''' <summary>
    ''' List of Crawler restricted controls
    ''' </summary>
    <XmlArrayItem("RestrictedControl"), XmlArray("RestrictedControls")>
    Public Property ListOfRestrictedCrawlerControls As List(Of SpiderConfigurationCrawlerControl)
        Get
            ' The same object may be added to both crawler lists, since nothing here checks one
            ' against the other.
            Return xListOfRestrictedCrawlerControls
        End Get
        Friend Set(value As List(Of SpiderConfigurationCrawlerControl))
            xListOfRestrictedCrawlerControls = value
        End Set
    End Property

    ''' <summary>
    ''' List of Additional links
    ''' </summary>
    <XmlArrayItem("AdditionalLink"), XmlArray("AdditionalLinks")>
    Public Property ListOfAdditionalLinks As List(Of String)
        Get
            ' Each string becomes its own AdditionalLink element with the text as content, and
            ' duplicates are kept as separate items because List(Of String) accepts them.
            Return xListOfAdditionalLinks
        End Get
        Friend Set(value As List(Of String))
            xListOfAdditionalLinks = value
        End Set
    End Property

    ''' <summary>
    ''' List of restricted Links
    ''' </summary>
    <XmlArrayItem("RestrictedLink"), XmlArray("RestrictedLinks")>
    Public Property ListOfRestrictedLinks As List(Of String)
        Get
            ' RestrictedLinks mirrors AdditionalLinks, and no overlap check is made between the
            ' two link lists, so a link can appear in both.
            Return xListOfRestrictedLinks
        End Get
        Friend Set(value As List(Of String))
            xListOfRestrictedLinks = value
        End Set
    End Property

#End Region

End Class
