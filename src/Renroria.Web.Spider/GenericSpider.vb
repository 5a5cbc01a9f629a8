' Runs one spider pass over a web application: it checks output directories, builds an enroller
' and a browser controller, optionally loads a saved object repository, crawls, post-processes and
' saves what was enrolled, merges a custom repository, then runs the report, code and test
' generators. Crawler events reach OnEnrollPage and OnEnrollReference, which hand URLs and HTML to
' the enroller, and the enroller's OnEnrolledPage event in turn takes a screenshot for each named
' page. Every stage reads and writes the same objectRepository, so later stages see what earlier
' ones added. Setup must run before Crawling or Enrollment, because it creates genericEnroller and
' applicationController. The rename and remove methods keep the screenshot files in step with
' repository page names.
Imports System.IO
Imports OpenQA.Selenium
Imports Renroria.Web.ApplicationControllers
Imports Renroria.Web.Controls
Imports Renroria.Web.CodeGenerator
Imports Renroria.Web.Crawler
Imports Renroria.Web.Enroller
Imports Renroria.Web.ObjectRepository
Imports Renroria.Web.ObjectRepositoryReport
Imports Renroria.Web.Generator.Utilities
Imports Renroria.Web.TestGenerator

Public Class GenericSpider
    'Configuration
    Protected spiderConfiguration As SpiderConfiguration

    'Framework components
    Protected objectRepository As GenericObjectRepository
    ''' <summary>
    ''' Created by Setup and Nothing before it; Crawling's event handlers and Enrollment both depend
    ''' on it.
    ''' </summary>
    Protected genericEnroller As IEnroller

    ''' <summary>
    ''' Created by Setup and started only in Crawling, but the screenshot handler also uses it, so
    ''' screenshots need a running browser.
    ''' </summary>
    Protected applicationController As WebApplicationController

    Protected Shared spiderConfigurationFileName As String = "SpiderConfiguration.xml"

    ' The style each highlighted pane had before, put back by StopHighlight.
    Private ReadOnly highlightedStyles As New Dictionary(Of IWebElement, String)

    ''' <summary>
    ''' Only stores the arguments; no enroller or browser exists until Execute calls Setup.
    ''' </summary>
    Public Sub New(spiderConfiguration As SpiderConfiguration, objectRepository As GenericObjectRepository)
        Me.spiderConfiguration = spiderConfiguration
        Me.objectRepository = objectRepository
    End Sub

    ''' <summary>
    ''' The order matters: Enrollment saves the repository XML before Postload merges the custom
    ''' file, so merged content reaches the report, code and test generators but not the saved XML
    ''' of this run.
    ''' </summary>
    Public Sub Execute()
        'Prerequisites
        Prerequisites()

        'Setup
        Setup()

        'Preload Object Repository
        Preload()

        'Process
        Crawling()

        'Postprocessing
        Enrollment()

        'Postload Object Repository
        Postload()

        'Create reports
        ObjectRepositoryReport()

        'Code generation
        CodeGeneration()

        'Create tests
        TestGeneration()
    End Sub

    Public Sub RemoveMenu(source As String)
        objectRepository.RemoveMenu(source)
    End Sub

    Public Sub RemoveComponent(source As String)
        objectRepository.RemoveComponent(source)
    End Sub

    ''' <summary>
    ''' The screenshot is looked up by page name, so removing "Login" deletes
    ''' &lt;screenshots&gt;/Login.png if it is there, then drops the page from the repository.
    ''' </summary>
    Public Sub RemovePage(source As String)
        'Screenshot

        Dim screenshotFullFileName As String = Path.Combine(spiderConfiguration.GetScreenshotsPath(), source + ".png")
        If File.Exists(screenshotFullFileName) Then
            File.Delete(screenshotFullFileName)
        End If

        'Object Repository
        objectRepository.RemovePage(source)
    End Sub

    Public Sub RenameMenu(source As String, destination As String)
        objectRepository.RenameMenu(source, destination)
    End Sub

    Public Sub RenameComponent(source As String, destination As String)
        objectRepository.RenameComponent(source, destination)
    End Sub

    ''' <summary>
    ''' The screenshot file follows the page name, so renaming "Login" to "SignIn" moves Login.png
    ''' to SignIn.png. If SignIn.png already exists, File.Move throws an IOException and the
    ''' repository rename below does not run.
    ''' </summary>
    Public Sub RenamePage(source As String, destination As String)
        'Screenshot
        Dim screenshotSourceFullFileName As String = Path.Combine(spiderConfiguration.GetScreenshotsPath(), source + ".png")
        Dim screenshotDestinationFullFileName As String = Path.Combine(spiderConfiguration.GetScreenshotsPath(), destination + ".png")
        If File.Exists(screenshotSourceFullFileName) Then
            File.Move(screenshotSourceFullFileName, screenshotDestinationFullFileName)
        End If

        'Object Repository
        objectRepository.RenamePage(source, destination)
    End Sub

    ''' <summary>
    ''' Browser, URL and headless mode are passed to the constructor; window size, position and
    ''' maximize come through the initializer.
    ''' </summary>
    Protected Overridable Function CreateApplicationController() As WebApplicationController
        Dim configuration As ApplicationControllerConfiguration = New ApplicationControllerConfiguration(spiderConfiguration.Browser, spiderConfiguration.Url, spiderConfiguration.Headless) With {
             .WindowSize = spiderConfiguration.WindowSize,
             .WindowPosition = spiderConfiguration.WindowPosition,
             .WindowMaximize = spiderConfiguration.WindowMaximize
        }

        Return WebApplicationController.CreateApplicationController(configuration)
    End Function

    ''' <summary>
    ''' EnableExplorer picks the interaction-based crawler; otherwise the plain crawler is used.
    ''' Both get the same driver and crawler configuration.
    ''' </summary>
    Protected Overridable Function CreateCrawler(driver As IWebDriver) As ICrawler
        If spiderConfiguration.EnableExplorer Then
            Return New GenericCrawlerByInteractions(driver, spiderConfiguration.GetCrawlerConfiguration())
        Else
            Return New GenericCrawler(driver, spiderConfiguration.GetCrawlerConfiguration())
        End If

    End Function

    Protected Overridable Function CreateEnroller() As IEnroller
        Return New GenericEnroller(objectRepository, spiderConfiguration.GetEnrollerConfiguration())
    End Function

    Protected Overridable Function CreateObjectRepositoryReport() As IObjectRepositoryReport
        Return New GenericObjectRepositoryReport(objectRepository, spiderConfiguration.GetObjectRepositoryReportConfiguration())
    End Function

    Protected Overridable Function CreateCodeGenerator() As ICodeGenerator
        Return New GenericCodeGenerator(objectRepository, spiderConfiguration.GetCodeGeneratorConfiguration())
    End Function
    Protected Overridable Function CreateTestGenerator() As ITestGenerator
        Return New GenericTestGenerator(objectRepository, spiderConfiguration.GetTestGeneratorConfiguration())
    End Function

    ''' <summary>
    ''' Fails before any browser starts: each enabled stage that writes into a directory needs that
    ''' directory to exist already, and only the first missing one is reported.
    ''' </summary>
    Protected Overridable Sub Prerequisites()
        If spiderConfiguration.EnableEnroller Then
            If (Not Directory.Exists(spiderConfiguration.GetSolutionPath())) Then
                Throw New DirectoryNotFoundException("Solution Directory '" + spiderConfiguration.GetSolutionPath + "' must exist...")
            End If
        End If

        If spiderConfiguration.EnableCodeGenerator Then
            If Not Directory.Exists(spiderConfiguration.GetCodeGeneratorPath()) Then
                Throw New DirectoryNotFoundException("Code Generator Directory '" + spiderConfiguration.GetCodeGeneratorPath + "' must exist...")
            End If
        End If

        If spiderConfiguration.EnableTestGenerator Then
            If Not Directory.Exists(spiderConfiguration.GetTestGeneratorPath()) Then
                Throw New DirectoryNotFoundException("Test Generator Directory '" + spiderConfiguration.GetTestGeneratorPath + "' must exist...")
            End If
        End If
    End Sub


    Protected Overridable Sub Setup()
        'Enroller
        genericEnroller = CreateEnroller()
        ' Routes each enrolled page name to the screenshot handler; the handler stays attached for
        ' the life of the enroller.
        AddHandler genericEnroller.OnEnrolledPage, AddressOf GenericEnroller_OnEnrolledPage

        'Application Controller
        applicationController = CreateApplicationController()
    End Sub

    Protected Overridable Sub Preload()
        ' Needs both flags. A missing file is skipped silently, leaving the repository passed to
        ' the constructor unchanged.
        If spiderConfiguration.EnablePreload AndAlso spiderConfiguration.EnableObjectRepositoryAsXmlFile Then
            If File.Exists(spiderConfiguration.GetObjectRepositoryPath()) Then
                objectRepository.LoadXmlFile(spiderConfiguration.GetObjectRepositoryPath())
            End If
        End If
    End Sub

    Protected Overridable Sub Initialize(driver As IWebDriver)
        ' Commands run in their configured order. The first navigation or fill command that throws
        ' ends Initialize silently and skips the remaining commands, while an unknown command type
        ' throws.
        For Each command As SpiderConfigurationCommand In spiderConfiguration.GetListOfCommands()
            If GeneratorUtilities.IsNavigationObject(command.Type) Then
                Try
                    Dim webButton As WebButton = New WebButton(driver, By.XPath(command.Locator))
                    webButton.Click()
                Catch
                    Return
                End Try
            ElseIf GeneratorUtilities.IsFillFormObject(command.Type) Then
                Try
                    Dim value As String = command.Value
                    If Not String.IsNullOrEmpty(value) Then
                        ' Placeholders are replaced inside the value, so "$UserId" with UserId
                        ' "demo" becomes "demo". Null or empty values are passed through
                        ' untouched.
                        value = value.Replace("$UserId", spiderConfiguration.UserId)
                        value = value.Replace("$Password", spiderConfiguration.Password)
                    End If
                    Dim webTextBox As WebTextBox = New WebTextBox(driver, By.XPath(command.Locator))
                    webTextBox.Enter(value)
                Catch
                    Return
                End Try
            Else
                Throw New InvalidOperationException("Invalid control type: '" + command.Type + "'")
            End If
        Next
    End Sub

    ''' <summary>
    ''' If either url or html is missing, both are replaced with the driver's current URL and page
    ''' source. With no driver, they stay as given.
    ''' </summary>
    Protected Overridable Sub OnEnrollPage(driver As IWebDriver, Optional ByVal url As String = Nothing, Optional ByVal html As String = Nothing)
        If url Is Nothing OrElse html Is Nothing Then
            If driver IsNot Nothing Then
                url = driver.Url
                html = driver.PageSource
            End If
        End If

        Console.WriteLine(url)

        ' The configured panes stay outlined while Enroll runs and are restored right after.
        StartHighlight(driver)
        If spiderConfiguration.EnableEnroller Then
            genericEnroller.Enroll(url, html)
        End If
        StopHighlight(driver)
    End Sub

    ''' <summary>
    ''' Ignores empty page names. Otherwise it records the screenshot file name on the repository
    ''' page, when one exists, and saves the browser view as &lt;screenshots&gt;/&lt;page&gt;.png.
    ''' </summary>
    Private Sub GenericEnroller_OnEnrolledPage(ByVal page As String)
        If String.IsNullOrEmpty(page) Then
            Return
        End If

        If spiderConfiguration.EnableScreenshots Then
            If Not Directory.Exists(spiderConfiguration.GetScreenshotsPath()) Then
                Directory.CreateDirectory(spiderConfiguration.GetScreenshotsPath())
            End If

            Dim enrolledPage As ObjectRepositoryPage = objectRepository.GetPage(page)

            If enrolledPage IsNot Nothing Then
                ' Image records the name the file was saved under; Enrollment uses it later to
                ' find the file if the page name has since changed.
                enrolledPage.Image = page + ".png"
            End If

            applicationController.SaveScreenShot(Path.Combine(spiderConfiguration.GetScreenshotsPath(), page + ".png"), True)
        End If
    End Sub

    Protected Overridable Sub OnEnrollReference(ByVal fromUrl As String, ByVal toUrl As String, ByVal xPath As String)
        If spiderConfiguration.EnableEnroller Then
            genericEnroller.EnRollReference(fromUrl, toUrl, xPath)
        End If
    End Sub

    ''' <summary>
    ''' Only one crawler is created per run, and it is wired to this class's enroll handlers before
    ''' Initialize performs any login or navigation steps.
    ''' </summary>
    Protected Overridable Sub Crawling()
        If (spiderConfiguration.EnableCrawler) Then
            applicationController.Start()
            Dim crawler As ICrawler = CreateCrawler(applicationController.Driver)
            AddHandler crawler.OnEnrollPage, AddressOf Me.OnEnrollPage
            AddHandler crawler.OnEnrollReference, AddressOf Me.OnEnrollReference
            ' The browser is stopped even when the crawl fails.
            Try
                ' Initialize sits inside the Try so that a failing setup command still leads to
                ' the browser being stopped.
                Initialize(applicationController.Driver)
                crawler.Execute()
            Finally
                applicationController.Stop(5000)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' PostProcessing runs first because it may rename pages; the screenshot loop then brings file
    ''' names into line with the final names.
    ''' </summary>
    Protected Overridable Sub Enrollment()
        If spiderConfiguration.EnableEnroller Then
            'Get extra capabilities resulted after crawling...called by crawler in objectRepository

            genericEnroller.PostProcessing()

            If spiderConfiguration.EnableScreenshots Then
                For Each objectRepositoryPage As ObjectRepositoryPage In objectRepository.GetListOfPages
                    If Not String.IsNullOrEmpty(objectRepositoryPage.Image) Then
                        Dim currentPageImage As String = Path.Combine(spiderConfiguration.GetScreenshotsPath(), objectRepositoryPage.Image)
                        Dim desiredPageImage As String = Path.Combine(spiderConfiguration.GetScreenshotsPath(), objectRepositoryPage.Name + ".png")
                        ' For a page whose Image is "page1.png" and whose Name is now "Login",
                        ' page1.png is moved to Login.png, and any existing Login.png is deleted
                        ' first so that the move can succeed. Files whose name already matches, or
                        ' files that are missing, are left alone.
                        If (currentPageImage <> desiredPageImage AndAlso File.Exists(currentPageImage)) Then
                            If (File.Exists(desiredPageImage)) Then
                                File.Delete(desiredPageImage)
                            End If
                            File.Move(currentPageImage, desiredPageImage)
                        End If
                    End If
                Next
            End If

            If (spiderConfiguration.EnableObjectRepositoryAsXmlFile) Then
                ' Saved after post-processing and the screenshot renames, so the XML reflects the
                ' final page names.
                objectRepository.SaveXmlFile(spiderConfiguration.GetObjectRepositoryPath)
            End If
        End If
    End Sub
    Protected Overridable Sub ObjectRepositoryReport()
        If spiderConfiguration.EnableObjectRepositoryReport Then
            CreateObjectRepositoryReport().Execute()
        End If
    End Sub

    Protected Overridable Sub Postload()
        ' The custom file is loaded into a separate repository and merged into the shared one.
        ' Both flags are required, and a missing file is skipped.
        If spiderConfiguration.EnablePostload AndAlso spiderConfiguration.EnableObjectRepositoryAsXmlFile Then
            If File.Exists(spiderConfiguration.GetObjectRepositoryCustomPath()) Then
                Dim objectRepositoryPostload = New GenericObjectRepository()
                objectRepositoryPostload.LoadXmlFile(spiderConfiguration.GetObjectRepositoryCustomPath())
                objectRepository.Merge(objectRepositoryPostload)
            End If
        End If
    End Sub


    Protected Overridable Sub CodeGeneration()
        If spiderConfiguration.EnableCodeGenerator Then
            CreateCodeGenerator().Execute()
        End If
    End Sub

    Protected Overridable Sub TestGeneration()
        If spiderConfiguration.EnableTestGenerator Then
            CreateTestGenerator().Execute()
        End If
    End Sub

    ''' <summary>
    ''' Each configured pane is outlined by type: menus yellow, components orange, pages green and
    ''' anything else red, with a dashed 2px border. A locator that matches nothing makes
    ''' FindElement throw; the catch skips that pane.
    ''' </summary>
    Protected Overridable Sub StartHighlight(driver As IWebDriver)

        If spiderConfiguration.EnableHighlights Then
            For Each paneControl As SpiderConfigurationPaneControl In spiderConfiguration.GetListOfPanes()
                Try
                    Dim size As Integer = 2
                    Dim color As String = "red"
                    Dim borderStyle As String = "dashed"

                    Dim paneElement As IWebElement = driver.FindElement(By.XPath(paneControl.Locator))
                    If paneElement Is Nothing Then
                        Continue For
                    End If
                    If paneControl.Type = SpiderPaneControlType.Menu Then
                        color = "yellow"
                    ElseIf paneControl.Type = SpiderPaneControlType.Component Then
                        color = "orange"
                    ElseIf paneControl.Type = SpiderPaneControlType.Page Then
                        color = "green"
                    End If

                    ' The element's current style is kept so that StopHighlight can restore it,
                    ' because the script below replaces the whole style attribute and not just the
                    ' outline.
                    highlightedStyles(paneElement) = paneElement.GetAttribute("style")
                    CType(driver, IJavaScriptExecutor).ExecuteScript("arguments[0].setAttribute('style', arguments[1]);", paneElement, $"outline: {size}px {borderStyle} {color}; outline-offset: -1px;")
                Catch
                    'Nothing
                End Try
            Next
        End If
    End Sub

    ''' <summary>
    ''' Waits 500 ms so the outlines stay visible for a moment, then puts back every saved style.
    ''' </summary>
    Protected Overridable Sub StopHighlight(driver As IWebDriver)
        Const highlightStopDelay As Integer = 500

        If spiderConfiguration.EnableHighlights Then
            ' The pause runs only when highlights are enabled; then each pane gets its own style
            ' back.
            Threading.Thread.Sleep(highlightStopDelay)
            For Each highlightedStyle As KeyValuePair(Of IWebElement, String) In highlightedStyles
                Try
                    ' An element that had no style attribute gets an empty one back instead of
                    ' Nothing.
                    CType(driver, IJavaScriptExecutor).ExecuteScript("arguments[0].setAttribute('style', arguments[1]);", highlightedStyle.Key, If(highlightedStyle.Value, ""))
                Catch
                    'Nothing
                End Try
            Next
            ' Clearing the saved styles means that each page restores only the elements it
            ' highlighted itself.
            highlightedStyles.Clear()
        End If
    End Sub
End Class
