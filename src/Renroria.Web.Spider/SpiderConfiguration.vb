' Keeps one tool's settings in an XML file with a Configuration root and a Project element, and
' turns those settings into separate configuration objects for the crawler, the enroller, the
' object repository report, the code generator and the test generator. Every forwarding property
' and list method reads or writes the single project object, which SaveXmlFile, LoadXmlFile and
' Copy move through XmlSerializer. Each Get...Configuration method builds a new object from the
' state at call time, so callers set paths, flags and lists first. Path helpers fall back to
' defaults under SolutionPath when their own path is empty. The SetupConfiguration methods switch
' the Enable flags to match one run mode.
Imports System.Collections.Generic
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO
Imports Renroria.Web.Crawler
Imports Renroria.Web.CodeGenerator
Imports Renroria.Web.Enroller
Imports Renroria.Web.ObjectRepositoryReport
Imports Renroria.Web.TestGenerator

''' <summary>
''' Holds one settings set as a single Project element. Every public property other than project
''' is XmlIgnore and reads or writes through project, so project is the only state that is
''' saved, loaded or copied. The class assigns _project in the constructor, through the project
''' setter and in LoadXmlFile. Any forwarding property or list method used while project is
''' Nothing throws NullReferenceException.
''' </summary>
<Serializable()>
<XmlRoot("Configuration")>
Public Class SpiderConfiguration

    ''' <summary>
    ''' XmlSerializer needs a public parameterless constructor and calls this one before it reads
    ''' any element. If the file has no Project element, this default project is the one that stays.
    ''' </summary>
    Public Sub New()
        project = New SpiderConfigurationProject()
    End Sub

    ''' <summary>
    ''' Gives the serialized child of the Configuration root the name Project. Assigning Nothing
    ''' here is allowed, but every forwarding property and list method then fails.
    ''' </summary>
    <XmlElement("Project")>
    Public Property project As SpiderConfigurationProject
        Set(ByVal value As SpiderConfigurationProject)
            _project = value
        End Set
        Get
            Return _project
        End Get
    End Property
    ''' <summary>
    ''' The backing field for project and the only field in the class, so it holds all of the
    ''' instance state.
    ''' </summary>
    Private _project As SpiderConfigurationProject

    ''' <summary>
    ''' Each forwarding property below is XmlIgnore, so its value is written to the file once,
    ''' inside Project, and not a second time at the root.
    ''' </summary>
    <XmlIgnore()>
    Public Property ProjectName As String
        Set(ByVal value As String)
            project.ProjectName = value
        End Set
        Get
            Return project.ProjectName
        End Get
    End Property

    <XmlIgnore()>
    Public Property SubProjectName As String
        Set(ByVal value As String)
            project.SubProjectName = value
        End Set
        Get
            Return project.SubProjectName
        End Get
    End Property

    <XmlIgnore()>
    Public Property Url As String
        Set(ByVal value As String)
            project.Url = value
        End Set
        Get
            Return project.Url
        End Get
    End Property

    <XmlIgnore()>
    Public Property Browser As String
        Set(ByVal value As String)
            project.Browser = value
        End Set
        Get
            Return project.Browser
        End Get
    End Property

    <XmlIgnore()>
    Public Property WindowSize As String
        Set(ByVal value As String)
            project.WindowSize = value
        End Set
        Get
            Return project.WindowSize
        End Get
    End Property

    <XmlIgnore()>
    Public Property WindowPosition As String
        Set(ByVal value As String)
            project.WindowPosition = value
        End Set
        Get
            Return project.WindowPosition
        End Get
    End Property

    <XmlIgnore()>
    Public Property WindowMaximize As Boolean
        Set(ByVal value As Boolean)
            project.WindowMaximize = value
        End Set
        Get
            Return project.WindowMaximize
        End Get
    End Property

    <XmlIgnore()>
    Public Property Headless As Boolean
        Set(ByVal value As Boolean)
            project.Headless = value
        End Set
        Get
            Return project.Headless
        End Get
    End Property

    <XmlIgnore()>
    Public Property UserId As String
        Set(ByVal value As String)
            project.UserId = value
        End Set
        Get
            Return project.UserId
        End Get
    End Property

    ''' <summary>
    ''' Forwards as plain text into project and from there to GetTestGeneratorConfiguration.
    ''' </summary>
    <XmlIgnore()>
    Public Property Password As String
        Set(ByVal value As String)
            project.Password = value
        End Set
        Get
            Return project.Password
        End Get
    End Property

    ''' <summary>
    ''' This is the base for every default path. When it is empty, GetCodeGeneratorPath,
    ''' GetTestGeneratorPath and GetScreenshotsPath return "" unless their own path is set.
    ''' </summary>
    <XmlIgnore()>
    Public Property SolutionPath As String
        Set(ByVal value As String)
            project.SolutionPath = value
        End Set
        Get
            Return project.SolutionPath
        End Get
    End Property

    ''' <summary>
    ''' Passed as is to GetCrawlerConfiguration, with no default from SolutionPath.
    ''' </summary>
    <XmlIgnore()>
    Public Property CrawlerDirectory As String
        Set(ByVal value As String)
            project.CrawlerDirectory = value
        End Set
        Get
            Return project.CrawlerDirectory
        End Get
    End Property

    ''' <summary>
    ''' This is the raw value and may be empty. Read GetCodeGeneratorPath for the path that is
    ''' actually used, which includes the default.
    ''' </summary>
    <XmlIgnore()>
    Public Property CodeGeneratorPath As String
        Set(ByVal value As String)
            project.CodeGeneratorPath = value
        End Set
        Get
            Return project.CodeGeneratorPath
        End Get
    End Property

    ''' <summary>
    ''' This is the raw value. GetTestGeneratorPath supplies the default under SolutionPath.
    ''' </summary>
    <XmlIgnore()>
    Public Property TestGeneratorPath As String
        Set(ByVal value As String)
            project.TestGeneratorPath = value
        End Set
        Get
            Return project.TestGeneratorPath
        End Get
    End Property

    ''' <summary>
    ''' This is the raw value. GetScreenshotsPath supplies the default "Screenshots" folder under
    ''' SolutionPath.
    ''' </summary>
    <XmlIgnore()>
    Public Property ScreenshotsPath As String
        Set(ByVal value As String)
            project.ScreenshotsPath = value
        End Set
        Get
            Return project.ScreenshotsPath
        End Get
    End Property

    ''' <summary>
    ''' IncludeMenus, IncludeComponents, IncludePages and IncludeModels reach only the code
    ''' generator. The report configuration sets its own IncludePages to True.
    ''' </summary>
    <XmlIgnore()>
    Public Property IncludeMenus As Boolean
        Set(ByVal value As Boolean)
            project.IncludeMenus = value
        End Set
        Get
            Return project.IncludeMenus
        End Get
    End Property

    <XmlIgnore()>
    Public Property IncludeComponents As Boolean
        Set(ByVal value As Boolean)
            project.IncludeComponents = value
        End Set
        Get
            Return project.IncludeComponents
        End Get
    End Property

    <XmlIgnore()>
    Public Property IncludePages As Boolean
        Set(ByVal value As Boolean)
            project.IncludePages = value
        End Set
        Get
            Return project.IncludePages
        End Get
    End Property

    <XmlIgnore()>
    Public Property IncludeModels As Boolean
        Set(ByVal value As Boolean)
            project.IncludeModels = value
        End Set
        Get
            Return project.IncludeModels
        End Get
    End Property

    <XmlIgnore()>
    Public Property IncludeFactories As Boolean
        Set(ByVal value As Boolean)
            project.IncludeFactories = value
        End Set
        Get
            Return project.IncludeFactories
        End Get
    End Property

    ''' <summary>
    ''' The Include...Tests flags and IncludeFactories reach only GetTestGeneratorConfiguration.
    ''' </summary>
    <XmlIgnore()>
    Public Property IncludeLoginTests As Boolean
        Set(ByVal value As Boolean)
            project.IncludeLoginTests = value
        End Set
        Get
            Return project.IncludeLoginTests
        End Get
    End Property

    <XmlIgnore()>
    Public Property IncludeMenuTests As Boolean
        Set(ByVal value As Boolean)
            project.IncludeMenuTests = value
        End Set
        Get
            Return project.IncludeMenuTests
        End Get
    End Property

    <XmlIgnore()>
    Public Property IncludeComponentTests As Boolean
        Set(ByVal value As Boolean)
            project.IncludeComponentTests = value
        End Set
        Get
            Return project.IncludeComponentTests
        End Get
    End Property

    <XmlIgnore()>
    Public Property IncludePageTests As Boolean
        Set(ByVal value As Boolean)
            project.IncludePageTests = value
        End Set
        Get
            Return project.IncludePageTests
        End Get
    End Property

    <XmlIgnore()>
    Public Property IncludeNavigationTests As Boolean
        Set(ByVal value As Boolean)
            project.IncludeNavigationTests = value
        End Set
        Get
            Return project.IncludeNavigationTests
        End Get
    End Property

    <XmlIgnore()>
    Public Property IncludeFillFormTests As Boolean
        Set(ByVal value As Boolean)
            project.IncludeFillFormTests = value
        End Set
        Get
            Return project.IncludeFillFormTests
        End Get
    End Property

    <XmlIgnore()>
    Public Property IncludeRecordTests As Boolean
        Set(ByVal value As Boolean)
            project.IncludeRecordTests = value
        End Set
        Get
            Return project.IncludeRecordTests
        End Get
    End Property

    ''' <summary>
    ''' IncludeHeaderComment, IncludeFillForms and IncludeNatives are copied to both the code
    ''' generator and the test generator.
    ''' </summary>
    <XmlIgnore()>
    Public Property IncludeHeaderComment As Boolean
        Set(ByVal value As Boolean)
            project.IncludeHeaderComment = value
        End Set
        Get
            Return project.IncludeHeaderComment
        End Get
    End Property

    <XmlIgnore()>
    Public Property IncludeFillForms As Boolean
        Set(ByVal value As Boolean)
            project.IncludeFillForms = value
        End Set
        Get
            Return project.IncludeFillForms
        End Get
    End Property

    <XmlIgnore()>
    Public Property IncludeNatives As Boolean
        Set(ByVal value As Boolean)
            project.IncludeNatives = value
        End Set
        Get
            Return project.IncludeNatives
        End Get
    End Property

    <XmlIgnore()>
    Public Property OverwriteExistingFiles As Boolean
        Set(ByVal value As Boolean)
            project.OverwriteExistingFiles = value
        End Set
        Get
            Return project.OverwriteExistingFiles
        End Get
    End Property

    ''' <summary>
    ''' The Enable flags below are not read anywhere in this class. The SetupConfiguration methods
    ''' set them as a group for each run mode.
    ''' </summary>
    <XmlIgnore()>
    Public Property EnablePreload As Boolean
        Set(ByVal value As Boolean)
            project.EnablePreload = value
        End Set
        Get
            Return project.EnablePreload
        End Get
    End Property

    <XmlIgnore()>
    Public Property EnableCrawler As Boolean
        Set(ByVal value As Boolean)
            project.EnableCrawler = value
        End Set
        Get
            Return project.EnableCrawler
        End Get
    End Property

    <XmlIgnore()>
    Public Property EnableExplorer As Boolean
        Set(ByVal value As Boolean)
            project.EnableExplorer = value
        End Set
        Get
            Return project.EnableExplorer
        End Get
    End Property

    <XmlIgnore()>
    Public Property EnableEnroller As Boolean
        Set(ByVal value As Boolean)
            project.EnableEnroller = value
        End Set
        Get
            Return project.EnableEnroller
        End Get
    End Property

    <XmlIgnore()>
    Public Property EnableScreenshots As Boolean
        Set(ByVal value As Boolean)
            project.EnableScreenshots = value
        End Set
        Get
            Return project.EnableScreenshots
        End Get
    End Property

    <XmlIgnore()>
    Public Property EnableHighlights As Boolean
        Set(ByVal value As Boolean)
            project.EnableHighlights = value
        End Set
        Get
            Return project.EnableHighlights
        End Get
    End Property

    <XmlIgnore()>
    Public Property EnableObjectRepositoryAsXmlFile As Boolean
        Set(ByVal value As Boolean)
            project.EnableObjectRepositoryAsXmlFile = value
        End Set
        Get
            Return project.EnableObjectRepositoryAsXmlFile
        End Get
    End Property

    <XmlIgnore()>
    Public Property EnablePostload As Boolean
        Set(ByVal value As Boolean)
            project.EnablePostload = value
        End Set
        Get
            Return project.EnablePostload
        End Get
    End Property

    <XmlIgnore()>
    Public Property EnableObjectRepositoryReport As Boolean
        Set(ByVal value As Boolean)
            project.EnableObjectRepositoryReport = value
        End Set
        Get
            Return project.EnableObjectRepositoryReport
        End Get
    End Property

    <XmlIgnore()>
    Public Property EnableCodeGenerator As Boolean
        Set(ByVal value As Boolean)
            project.EnableCodeGenerator = value
        End Set
        Get
            Return project.EnableCodeGenerator
        End Get
    End Property

    <XmlIgnore()>
    Public Property EnableTestGenerator As Boolean
        Set(ByVal value As Boolean)
            project.EnableTestGenerator = value
        End Set
        Get
            Return project.EnableTestGenerator
        End Get
    End Property

    ''' <summary>
    ''' The three identifier flags and IdentifierLocator are copied to both the crawler and the
    ''' enroller configuration.
    ''' </summary>
    <XmlIgnore()>
    Public Property IncludeIdentifierTitle As Boolean
        Set(ByVal value As Boolean)
            project.IncludeIdentifierTitle = value
        End Set
        Get
            Return project.IncludeIdentifierTitle
        End Get
    End Property

    <XmlIgnore()>
    Public Property IncludeIdentifierLocation As Boolean
        Set(ByVal value As Boolean)
            project.IncludeIdentifierLocation = value
        End Set
        Get
            Return project.IncludeIdentifierLocation
        End Get
    End Property

    <XmlIgnore()>
    Public Property IncludeIdentifierLocator As Boolean
        Set(ByVal value As Boolean)
            project.IncludeIdentifierLocator = value
        End Set
        Get
            Return project.IncludeIdentifierLocator
        End Get
    End Property

    <XmlIgnore()>
    Public Property IdentifierLocator As String
        Set(ByVal value As String)
            project.IdentifierLocator = value
        End Set
        Get
            Return project.IdentifierLocator
        End Get
    End Property

    ''' <summary>
    ''' Of the derived configurations, only the enroller receives this flag.
    ''' </summary>
    <XmlIgnore()>
    Public Property EnrollerIncludeExternalLinks As Boolean
        Set(ByVal value As Boolean)
            project.EnrollerIncludeExternalLinks = value
        End Set
        Get
            Return project.EnrollerIncludeExternalLinks
        End Get
    End Property

    ''' <summary>
    ''' Makes a deep copy by serializing to memory and deserializing again. Only state that
    ''' XmlSerializer writes carries over, which means what project serializes. A new serializer is
    ''' built on every call.
    ''' </summary>
    Public Function Copy() As SpiderConfiguration
        Dim serializer As System.Xml.Serialization.XmlSerializer = New System.Xml.Serialization.XmlSerializer(GetType(SpiderConfiguration))
        Using buffer As Stream = New MemoryStream()
            serializer.Serialize(buffer, Me)
            ' Serialize leaves the stream positioned at its end. Rewinding lets Deserialize read
            ' the document from the start instead of finding no input.
            buffer.Seek(0, SeekOrigin.Begin)
            Return DirectCast(serializer.Deserialize(buffer), SpiderConfiguration)
        End Using
    End Function

    ''' <summary>
    ''' Only commands, panes and controls have getters. Aliases, crawler controls and links can be
    ''' added through the methods below but have no getter here.
    ''' </summary>
    Public Function GetListOfCommands() As List(Of SpiderConfigurationCommand)
        Return project.ListOfCommands
    End Function

    Public Function GetListOfPanes() As List(Of SpiderConfigurationPaneControl)
        Return project.ListOfPanes
    End Function

    Public Function GetListOfControls() As List(Of SpiderConfigurationControl)
        Return project.ListOfControls
    End Function

    ''' <summary>
    ''' The Add methods append in call order with no duplicate check. A duplicate therefore appears
    ''' twice in every configuration built from these lists afterwards.
    ''' </summary>
    Public Sub AddPaneControl(paneControl As SpiderConfigurationPaneControl)
        project.ListOfPanes.Add(paneControl)
    End Sub

    Public Sub AddWebControl(webControl As SpiderConfigurationControl)
        project.ListOfControls.Add(webControl)
    End Sub

    ''' <summary>
    ''' The brackets are needed because Alias is a Visual Basic keyword.
    ''' </summary>
    Public Sub AddAlias([alias] As SpiderConfigurationAlias)
        project.ListOfAliases.Add([alias])
    End Sub

    Public Sub AddCommand(command As SpiderConfigurationCommand)
        project.ListOfCommands.Add(command)
    End Sub

    Public Sub AddCrawlerControl(crawlerControl As SpiderConfigurationCrawlerControl)
        project.ListOfCrawlerControls.Add(crawlerControl)
    End Sub

    ''' <summary>
    ''' The same entry type as AddCrawlerControl. Only the list it goes into decides whether the
    ''' entry is crawled or restricted.
    ''' </summary>
    Public Sub AddRestrictedCrawlerControl(crawlerControl As SpiderConfigurationCrawlerControl)
        project.ListOfRestrictedCrawlerControls.Add(crawlerControl)
    End Sub

    ''' <summary>
    ''' Links are kept as plain strings, exactly as given, with no normalizing.
    ''' </summary>
    Public Sub AddRestrictedLink(link As String)
        project.ListOfRestrictedLinks.Add(link)
    End Sub

    Public Sub AddAdditionalLink(link As String)
        project.ListOfAdditionalLinks.Add(link)
    End Sub

    ''' <summary>
    ''' Each call returns a new object with its own new entry objects. Changing the lists of this
    ''' configuration later does not affect a crawler configuration that was already returned. It is
    ''' Overridable, so a subclass can replace this mapping.
    ''' </summary>
    Public Overridable Function GetCrawlerConfiguration() As CrawlerConfiguration
        Dim crawlerConfig As CrawlerConfiguration = New CrawlerConfiguration()

        ' --------------------
        ' Basic Section
        ' --------------------

        crawlerConfig.IncludeIdentifierTitle = IncludeIdentifierTitle
        crawlerConfig.IncludeIdentifierLocation = IncludeIdentifierLocation
        crawlerConfig.IncludeIdentifierLocator = IncludeIdentifierLocator
        crawlerConfig.IdentifierLocator = IdentifierLocator
        crawlerConfig.CrawlerDirectory = CrawlerDirectory

        ' --------------------
        ' Add Pane Controls
        ' --------------------

        For Each configurationControl As SpiderConfigurationPaneControl In project.ListOfPanes
            ' Copies name, type, locator and the Descend, Dynamic and Disregard flags, and keeps
            ' the entries in list order.
            Dim crawlerConfigurationControl As CrawlerConfigurationPaneControl = New CrawlerConfigurationPaneControl()

            crawlerConfigurationControl.Name = configurationControl.Name
            crawlerConfigurationControl.Type = configurationControl.Type
            crawlerConfigurationControl.Locator = configurationControl.Locator
            crawlerConfigurationControl.Descend = configurationControl.Descend
            crawlerConfigurationControl.Dynamic = configurationControl.Dynamic
            crawlerConfigurationControl.Disregard = configurationControl.Disregard

            crawlerConfig.ListOfPaneControls.Add(crawlerConfigurationControl)
        Next configurationControl

        ' ----------------------------------------
        ' Add Crawler Controls - Must Be Crawled
        ' ----------------------------------------

        For Each configurationControl As SpiderConfigurationCrawlerControl In project.ListOfCrawlerControls
            ' Only Name and Locator are carried over for entries that must be crawled.
            Dim crawlerConfigurationControl As CrawlerConfigurationCrawlerControl = New CrawlerConfigurationCrawlerControl()

            crawlerConfigurationControl.Name = configurationControl.Name
            crawlerConfigurationControl.Locator = configurationControl.Locator

            crawlerConfig.ListOfCrawlerControls.Add(crawlerConfigurationControl)
        Next configurationControl

        ' ----------------------------------------
        ' Add Crawler Controls - Restrict Crawling
        ' ----------------------------------------

        For Each configurationControl As SpiderConfigurationCrawlerControl In project.ListOfRestrictedCrawlerControls
            ' Uses the same two-field mapping, but the entries go into the restricted list.
            Dim crawlerConfigurationControl As CrawlerConfigurationCrawlerControl = New CrawlerConfigurationCrawlerControl()

            crawlerConfigurationControl.Name = configurationControl.Name
            crawlerConfigurationControl.Locator = configurationControl.Locator

            crawlerConfig.ListOfRestrictedCrawlerControls.Add(crawlerConfigurationControl)
        Next configurationControl

        ' ----------------------------------------
        ' Add Restricted Links
        ' ----------------------------------------

        For Each configurationLink As String In project.ListOfRestrictedLinks
            ' Restricted links and additional links are copied in order with no filtering or
            ' duplicate check.
            crawlerConfig.ListOfRestrictedLinks.Add(configurationLink)
        Next configurationLink

        ' ----------------------------------------
        ' Add Additional Links
        ' ----------------------------------------

        For Each configurationLink As String In project.ListOfAdditionalLinks
            crawlerConfig.ListOfAdditionalLinks.Add(configurationLink)
        Next configurationLink

        Return crawlerConfig
    End Function

    ''' <summary>
    ''' ListOfWebControls is filled in two passes. First, each WebTable control gets an entry that
    ''' holds only a derived link locator. Second, after the panes, every control is copied in full.
    ''' A WebTable control therefore yields two web control entries, and the link entry comes before
    ''' all full copies.
    ''' </summary>
    Public Overridable Function GetEnrollerConfiguration() As EnrollerConfiguration
        Dim enrollerConfig As EnrollerConfiguration = New EnrollerConfiguration()

        ' --------------------
        ' Add Web Controls
        ' --------------------

        For Each configurationControl As SpiderConfigurationControl In project.ListOfControls

            ' The IsNullOrEmpty check comes first, so a Type of Nothing is skipped instead of
            ' throwing. StartsWith is case-sensitive here, so "WebTableGrid" matches and
            ' "webtable" does not.
            If Not String.IsNullOrEmpty(configurationControl.Type) AndAlso configurationControl.Type.StartsWith("WebTable") Then

                Dim enrollerConfigurationControl As EnrollerConfigurationWebControl = New EnrollerConfigurationWebControl()

                enrollerConfigurationControl.Locator = configurationControl.Locator & "/*/tr/td/a"

                enrollerConfig.ListOfWebControls.Add(enrollerConfigurationControl)
            End If
        Next configurationControl

        ' --------------------
        ' Add Pane Controls
        ' --------------------

        For Each configurationControl As SpiderConfigurationPaneControl In project.ListOfPanes

            ' Uses the same six-field pane mapping as the crawler configuration.
            Dim enrollerConfigurationControl As EnrollerConfigurationPaneControl = New EnrollerConfigurationPaneControl()

            enrollerConfigurationControl.Name = configurationControl.Name
            enrollerConfigurationControl.Type = configurationControl.Type
            enrollerConfigurationControl.Locator = configurationControl.Locator
            enrollerConfigurationControl.Descend = configurationControl.Descend
            enrollerConfigurationControl.Dynamic = configurationControl.Dynamic
            enrollerConfigurationControl.Disregard = configurationControl.Disregard

            enrollerConfig.ListOfPaneControls.Add(enrollerConfigurationControl)
        Next configurationControl

        ' --------------------
        ' Add Web Controls
        ' --------------------

        For Each configurationControl As SpiderConfigurationControl In project.ListOfControls

            ' This second pass copies every control, WebTable ones included, with all four fields.
            Dim enrollerConfigurationControl As EnrollerConfigurationWebControl = New EnrollerConfigurationWebControl()

            enrollerConfigurationControl.XPath = configurationControl.XPath
            enrollerConfigurationControl.Type = configurationControl.Type
            enrollerConfigurationControl.Attribute = configurationControl.Attribute
            enrollerConfigurationControl.Locator = configurationControl.Locator

            enrollerConfig.ListOfWebControls.Add(enrollerConfigurationControl)
        Next configurationControl

        ' --------------------
        ' Add Aliasing
        ' --------------------

        For Each configurationAlias As SpiderConfigurationAlias In project.ListOfAliases

            ' Each alias is copied as its Type, CurrentValue and NewValue triple.
            Dim enrollerAlias As EnrollerConfigurationAlias = New EnrollerConfigurationAlias

            enrollerAlias.Type = configurationAlias.Type
            enrollerAlias.CurrentValue = configurationAlias.CurrentValue
            enrollerAlias.NewValue = configurationAlias.NewValue

            enrollerConfig.ListOfAliases.Add(enrollerAlias)
        Next configurationAlias

        ' --------------------
        ' Add Configurations
        ' --------------------

        enrollerConfig.IncludeIdentifierTitle = IncludeIdentifierTitle
        enrollerConfig.IncludeIdentifierLocation = IncludeIdentifierLocation
        enrollerConfig.IncludeIdentifierLocator = IncludeIdentifierLocator
        enrollerConfig.IdentifierLocator = IdentifierLocator
        enrollerConfig.EnrollerIncludeExternalLinks = EnrollerIncludeExternalLinks

        Return enrollerConfig
    End Function

    ''' <summary>
    ''' Project name, subproject name and the solution directory are passed on, and every section
    ''' is included. The report is given the directory, not the file path from
    ''' GetObjectRepositoryPath, and is written there as ObjectRepository plus the subproject name.
    ''' </summary>
    Public Overridable Function GetObjectRepositoryReportConfiguration() As ObjectRepositoryReportConfiguration
        ' Builds a new object on each call. Except for ProjectName and SubProjectName, none of its
        ' values come from this instance's properties.
        Dim reportConfig As ObjectRepositoryReportConfiguration = New ObjectRepositoryReportConfiguration()

        ' --------------------
        ' Basic Section
        ' --------------------

        reportConfig.Name = "ObjectRepository"
        reportConfig.ProjectName = ProjectName
        reportConfig.SubProjectName = SubProjectName
        reportConfig.ObjectRepositoryPath = GetSolutionPath()
        ' These three sections are always on. The IncludePages property of this class is not used
        ' here.
        reportConfig.IncludeStatitics = True
        reportConfig.IncludePages = True
        reportConfig.IncludeSiteMap = True

        Return reportConfig
    End Function

    Public Overridable Function GetCodeGeneratorConfiguration() As CodeGeneratorConfiguration
        ' The namespace and CodeGeneratorPath below both come from GetCodeGeneratorPath. An
        ' explicit CodeGeneratorPath therefore overrides the default for both.
        Dim codeGeneratorConfig As CodeGeneratorConfiguration = New CodeGeneratorConfiguration()

        ' --------------------
        ' Basic Section
        ' --------------------

        codeGeneratorConfig.ProjectName = ProjectName
        ' The namespace is the last segment of the code generator path. For example,
        ' "C:\Work\Shop.Web.API" or "/work/Shop.Web.API" gives "Shop.Web.API". With no separator,
        ' LastIndexOfAny returns -1, so the whole string is used. A trailing separator gives an
        ' empty namespace.
        codeGeneratorConfig.NameSpaceRepository = GetCodeGeneratorPath().Substring(GetCodeGeneratorPath().LastIndexOfAny({"\"c, "/"c}) + 1)

        ' --------------------
        ' Add Commands
        ' --------------------

        For Each configurationCommand As SpiderConfigurationCommand In project.ListOfCommands
            ' Commands are copied with name, locator, type and value, in list order.
            Dim codeGeneratorConfigurationCommand As CodeGeneratorConfigurationCommand = New CodeGeneratorConfigurationCommand

            codeGeneratorConfigurationCommand.Name = configurationCommand.Name
            codeGeneratorConfigurationCommand.Locator = configurationCommand.Locator
            codeGeneratorConfigurationCommand.Type = configurationCommand.Type
            codeGeneratorConfigurationCommand.Value = configurationCommand.Value

            codeGeneratorConfig.ListOfCommands.Add(codeGeneratorConfigurationCommand)
        Next configurationCommand

        ' --------------------
        ' Basic Section
        ' --------------------

        codeGeneratorConfig.CodeGeneratorPath = GetCodeGeneratorPath()
        ' Example: SubProjectName "Admin" gives "ObjectRepositoryAdmin". With Nothing,
        ' String.Format inserts nothing, which gives "ObjectRepository".
        codeGeneratorConfig.ObjectRepositoryName = GetObjectRepositoryName()
        codeGeneratorConfig.IncludeMenus = IncludeMenus
        codeGeneratorConfig.IncludeComponents = IncludeComponents
        codeGeneratorConfig.IncludePages = IncludePages
        codeGeneratorConfig.IncludeModels = IncludeModels

        ' ---------------------
        ' Custom Section
        ' ---------------------

        codeGeneratorConfig.IncludeHeaderComment = IncludeHeaderComment
        codeGeneratorConfig.IncludeFillForms = IncludeFillForms
        codeGeneratorConfig.IncludeNatives = IncludeNatives

        codeGeneratorConfig.OverwriteExistingFiles = OverwriteExistingFiles
        ' The folders are created here, since the program deletes them before it generates.
        codeGeneratorConfig.GenerateDirectories = True
        ' IncludeControls has no matching property, so it is always True for code generation.
        codeGeneratorConfig.IncludeControls = True

        Return codeGeneratorConfig
    End Function

    Public Overridable Function GetTestGeneratorConfiguration() As TestGeneratorConfiguration
        ' Builds a new object on each call from the state at that time.
        Dim testGeneratorConfig As TestGeneratorConfiguration = New TestGeneratorConfiguration()

        ' --------------------
        ' Basic Section
        ' --------------------

        testGeneratorConfig.ProjectName = ProjectName
        ' Uses the same derivation as the code generator, so the tests get the same repository
        ' namespace the code generator uses.
        testGeneratorConfig.NameSpaceRepository = GetCodeGeneratorPath().Substring(GetCodeGeneratorPath().LastIndexOfAny({"\"c, "/"c}) + 1)
        ' Example: SolutionPath "C:\Sol", ProjectName "Shop" and no TestGeneratorPath give
        ' "C:\Sol\Shop.Web.API.Tests", so the namespace is "Shop.Web.API.Tests".
        testGeneratorConfig.NameSpaceTests = GetTestGeneratorPath().Substring(GetTestGeneratorPath().LastIndexOfAny({"\"c, "/"c}) + 1)
        testGeneratorConfig.SubProjectName = SubProjectName
        testGeneratorConfig.Url = Url
        testGeneratorConfig.Browser = Browser

        ' ----------------------------
        ' Project Only
        ' ----------------------------

        testGeneratorConfig.UserId = UserId
        testGeneratorConfig.Password = Password
        ' Receives the resolved path, which may be the default under SolutionPath or "".
        testGeneratorConfig.TestCodeGeneratorPath = GetTestGeneratorPath()

        ' -----------------------------
        ' Sub Project Only
        ' -----------------------------

        testGeneratorConfig.IncludeFactories = IncludeFactories
        testGeneratorConfig.IncludeLoginTests = IncludeLoginTests
        testGeneratorConfig.IncludeMenuTests = IncludeMenuTests
        testGeneratorConfig.IncludeComponentTests = IncludeComponentTests
        testGeneratorConfig.IncludePageTests = IncludePageTests
        testGeneratorConfig.IncludeNavigationTests = IncludeNavigationTests
        testGeneratorConfig.IncludeFillFormTests = IncludeFillFormTests
        testGeneratorConfig.IncludeRecordTests = IncludeRecordTests

        ' --------------------
        ' Custom Section
        ' --------------------

        testGeneratorConfig.IncludeHeaderComment = IncludeHeaderComment
        testGeneratorConfig.IncludeFillForms = IncludeFillForms
        testGeneratorConfig.IncludeNatives = IncludeNatives

        testGeneratorConfig.OverwriteExistingFiles = OverwriteExistingFiles
        ' Unlike the code generator configuration, no IncludeControls is set here.
        testGeneratorConfig.GenerateDirectories = True

        Return testGeneratorConfig
    End Function

    ''' <summary>
    ''' Returns SolutionPath unchanged, which may be empty or Nothing. No default applies.
    ''' </summary>
    Public Function GetSolutionPath() As String
        Return SolutionPath
    End Function

    Public Function GetObjectRepositoryName() As String
        Return String.Format("{0}{1}", "ObjectRepository", SubProjectName)
    End Function

    ''' <summary>
    ''' Example: SubProjectName "Admin" gives "ObjectRepositoryCustomAdmin".
    ''' </summary>
    Public Function GetObjectRepositoryCustomName() As String
        Return String.Format("{0}{1}", "ObjectRepositoryCustom", SubProjectName)
    End Function

    ''' <summary>
    ''' An explicit path wins. Otherwise, with no SolutionPath the result is "". Otherwise the
    ''' result is the solution path plus ProjectName and ".Web.API". Example: "C:\Sol" and "Shop"
    ''' give "C:\Sol\Shop.Web.API". When ProjectName is empty, the folder name is just ".Web.API".
    ''' </summary>
    Public Function GetCodeGeneratorPath() As String
        If Not String.IsNullOrEmpty(CodeGeneratorPath) Then
            Return CodeGeneratorPath
        Else
            If String.IsNullOrEmpty(SolutionPath) Then
                ' Returning "" keeps the namespace Substring in the generator methods from
                ' failing: LastIndexOfAny gives -1, so the result is Substring(0) of "", which is
                ' "".
                Return ""
            Else
                Return Path.Combine(SolutionPath, ProjectName & ".Web.API")
            End If
        End If
    End Function

    ''' <summary>
    ''' Follows the same precedence as GetCodeGeneratorPath, with the ".Web.API.Tests" suffix.
    ''' </summary>
    Public Function GetTestGeneratorPath() As String
        If Not String.IsNullOrEmpty(TestGeneratorPath) Then
            Return TestGeneratorPath
        Else
            If String.IsNullOrEmpty(SolutionPath) Then
                Return ""
            Else
                Return Path.Combine(SolutionPath, ProjectName & ".Web.API.Tests")
            End If
        End If
    End Function

    ''' <summary>
    ''' Follows the same precedence, with a fixed "Screenshots" folder under SolutionPath.
    ''' </summary>
    Public Function GetScreenshotsPath() As String
        If Not String.IsNullOrEmpty(ScreenshotsPath) Then
            Return ScreenshotsPath
        Else
            If String.IsNullOrEmpty(SolutionPath) Then
                Return ""
            Else
                Return Path.Combine(SolutionPath, "Screenshots")
            End If
        End If
    End Function

    ''' <summary>
    ''' Path.Combine joins the folder and the name, and ".xml" is appended afterwards. Example:
    ''' "C:\Sol" with "ObjectRepositoryAdmin" gives "C:\Sol\ObjectRepositoryAdmin.xml". An empty
    ''' SolutionPath leaves a relative file name. Nothing makes Path.Combine throw
    ''' ArgumentNullException.
    ''' </summary>
    Public Function GetObjectRepositoryPath() As String
        Return Path.Combine(GetSolutionPath(), GetObjectRepositoryName()) & ".xml"
    End Function

    ''' <summary>
    ''' Uses the same layout with the custom repository name, for example
    ''' "C:\Sol\ObjectRepositoryCustomAdmin.xml".
    ''' </summary>
    Public Function GetObjectRepositoryCustomPath() As String
        Return Path.Combine(GetSolutionPath(), GetObjectRepositoryCustomName()) & ".xml"
    End Function

    ' ---------------------------------------------
    ' Setup Configuration
    ' ---------------------------------------------

    Public Sub SetupConfigurationWebSiteExplorer(Optional preload As Boolean = False)

        ' Only the eight Enable flags change. Include flags, paths and lists keep their values.
        ' Preload is off unless requested, and the explorer stays off.
        EnablePreload = preload
        EnableCrawler = True
        EnableExplorer = False
        EnableEnroller = True
        EnableObjectRepositoryReport = False
        EnablePostload = True
        EnableCodeGenerator = False
        EnableTestGenerator = False

    End Sub

    ''' <summary>
    ''' Differs from the website explorer mode only in that EnableExplorer is True.
    ''' </summary>
    Public Sub SetupConfigurationWebPageExplorer(Optional preload As Boolean = False)

        EnablePreload = preload
        EnableCrawler = True
        EnableExplorer = True
        EnableEnroller = True
        EnableObjectRepositoryReport = False
        EnablePostload = True
        EnableCodeGenerator = False
        EnableTestGenerator = False

    End Sub

    Public Sub SetupConfigurationObjectRepositoryReport()

        ' Preload is always on in this mode, and apart from postload the report is the only stage
        ' enabled.
        EnablePreload = True
        EnableCrawler = False
        EnableExplorer = False
        EnableEnroller = False
        EnableObjectRepositoryReport = True
        EnablePostload = True
        EnableCodeGenerator = False
        EnableTestGenerator = False

    End Sub

    ''' <summary>
    ''' Preload defaults to True here, unlike the explorer modes, where it defaults to False.
    ''' </summary>
    Public Sub SetupConfigurationCodeGeneration(Optional preload As Boolean = True)

        EnablePreload = preload
        EnableCrawler = False
        EnableExplorer = False
        EnableEnroller = False
        EnableObjectRepositoryReport = False
        EnablePostload = True
        EnableCodeGenerator = True
        EnableTestGenerator = False

        ' Everything the code generator can write is written again.
        IncludeNatives = True
        IncludeMenus = True
        IncludeComponents = True
        IncludePages = True
        IncludeModels = True
        IncludeFillForms = True
        ' IncludeHeaderComment and the test flags are left as they were.
        OverwriteExistingFiles = True

    End Sub

    Public Sub SetupConfigurationTestGeneration()

        ' Preload is always on, and the code generator stays off, so only tests are generated.
        EnablePreload = True
        EnableCrawler = False
        EnableExplorer = False
        EnableEnroller = False
        EnableObjectRepositoryReport = False
        EnablePostload = True
        EnableCodeGenerator = False
        EnableTestGenerator = True

        ' Every kind of test is written again.
        IncludeNatives = True
        IncludeFillForms = True
        IncludeFactories = True
        IncludeLoginTests = True
        IncludeMenuTests = True
        IncludeComponentTests = True
        IncludePageTests = True
        IncludeNavigationTests = True
        IncludeFillFormTests = True
        IncludeRecordTests = True
        OverwriteExistingFiles = True

    End Sub

    ''' <summary>
    ''' StreamWriter creates the file or replaces an existing one, and writes UTF-8. The file holds
    ''' a Configuration root with a single Project child.
    ''' </summary>
    Public Sub SaveXmlFile(filename As String)
        Dim serializer As XmlSerializer = New XmlSerializer(GetType(SpiderConfiguration))
        ' The file is released only when Close runs after Serialize has finished.
        Dim writer As TextWriter = New StreamWriter(filename)
        serializer.Serialize(writer, Me)
        writer.Close()
    End Sub

    ''' <summary>
    ''' Replaces only project. Because the assignment is the last step, a missing file, a bad
    ''' document or a wrong root leaves the current project unchanged. FileMode.Open throws if the
    ''' file does not exist.
    ''' </summary>
    Public Sub LoadXmlFile(filename As String)
        Dim serializer As XmlSerializer = New XmlSerializer(GetType(SpiderConfiguration))
        ' The stream and the reader are closed even when the file does not deserialize.
        Using inputStream As FileStream = New FileStream(filename, FileMode.Open, FileAccess.Read, FileShare.Read)
            Dim settings As XmlReaderSettings = New XmlReaderSettings()
            ' A document that contains a DOCTYPE makes the reader throw XmlException instead of
            ' processing it.
            settings.DtdProcessing = DtdProcessing.Prohibit
            ' With no resolver, no external resource named in the document is fetched.
            settings.XmlResolver = Nothing
            Using reader As XmlReader = XmlReader.Create(inputStream, settings)
                ' The root element must be Configuration. Otherwise Deserialize throws
                ' InvalidOperationException before project is touched.
                Dim loadedConfiguration As SpiderConfiguration = DirectCast(serializer.Deserialize(reader), SpiderConfiguration)
                ' Only project is kept; the loaded instance itself is dropped.
                project = loadedConfiguration.project
            End Using
        End Using
    End Sub

End Class
