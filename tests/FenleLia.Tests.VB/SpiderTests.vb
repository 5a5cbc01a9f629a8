Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports Renroria.Web.Crawler
Imports Renroria.Web.ObjectRepository
Imports Renroria.Web.Spider
Imports Xunit

''' <summary>
''' Tests that drive a browser open a TestSite for its address and dispose of it when they finish.
''' </summary>
Public Class SpiderTests

    ''' <summary>
    ''' Each call gets its own random solution folder, created here because later steps write the
    ''' repository, screenshots and report beneath it. Headless mode keeps the browser off the
    ''' screen.
    ''' </summary>
    Private Shared Function CreateConfiguration(url As String) As SpiderConfiguration
        Dim configuration As SpiderConfiguration = FenleLia.FrameworkManagerProject.CreateDefaultSpiderConfiguration()
        configuration.ProjectName = "Shop"
        configuration.Url = url
        configuration.SolutionPath = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        configuration.Headless = True
        configuration.EnableObjectRepositoryAsXmlFile = True
        Directory.CreateDirectory(configuration.SolutionPath)
        Return configuration
    End Function

    <Fact>
    Public Sub ExploringTheSiteEnrollsMenusComponentsAndPagesWithScreenshotsAndReport()
        Using site As New TestSite()
            Dim configuration As SpiderConfiguration = CreateConfiguration(site.Url & "index.html")
            configuration.AddPaneControl(New SpiderConfigurationPaneControl With {.Name = "Navigation", .Locator = "//nav", .Type = SpiderPaneControlType.Menu, .Descend = True})
            configuration.AddPaneControl(New SpiderConfigurationPaneControl With {.Name = "Footer", .Locator = "//footer", .Type = SpiderPaneControlType.Component})
            configuration.SetupConfigurationWebSiteExplorer()
            Call New GenericSpider(configuration, New GenericObjectRepository()).Execute()
            ' The report run gets a fresh, empty repository. The preload test below shows that
            ' this setup reads the saved repository file, so the report is built from what the
            ' first run saved.
            configuration.SetupConfigurationObjectRepositoryReport()
            Call New GenericSpider(configuration, New GenericObjectRepository()).Execute()

            Dim repository As New GenericObjectRepository()
            repository.LoadXmlFile(configuration.GetObjectRepositoryPath())
            ' Menu targets are sorted before comparing because their order is not checked. The
            ' contact page list below is compared unsorted, so its non-link controls must keep the
            ' order of the page.
            Assert.Equal({"ContactPage", "HomePage", "ProductsPage"}, repository.GetMenu("Navigation").ListOfMenuMethods.Select(Function(m) m.Target).OrderBy(Function(t) t).ToArray())
            Assert.Equal("AboutAboutPage", repository.GetComponent("Footer").ListOfControls.Single().Target)
            Assert.Equal("DetailsDetailsPage", repository.GetPage("ProductsPage").ListOfControls.Single(Function(c) c.Type = "WebTable").Target)
            Assert.Equal({"Email", "Topic", "Subscribe", "Send"}, repository.GetPage("ContactPage").ListOfControls.Where(Function(c) Not c.Type.StartsWith("WebLink")).Select(Function(c) c.Name).ToArray())
            ' Every page in the repository needs a png named after it, not only the ones reached
            ' from the menu.
            For Each page As ObjectRepositoryPage In repository.GetListOfPages()
                Assert.True(File.Exists(Path.Combine(configuration.GetScreenshotsPath(), page.Name & ".png")), page.Name)
            Next
            Dim report As String = File.ReadAllText(Path.Combine(configuration.GetSolutionPath(), "ObjectRepository.html"))
            Assert.Contains("<h2>Sitemap</h2>", report)
            Assert.Contains("<li>DetailsDetailsPage</li>", report)
        End Using
    End Sub
    <Fact>
    Public Sub TheLoginCommandsOfANewSolutionSignInBeforeTheCrawl()
        Using site As New TestSite()
            ' OnSolutionBuilder fills in this configuration in place, and the spider runs from it
            ' directly without reading Shop.cfg back.
            Dim configuration As SpiderConfiguration = FenleLia.FrameworkManagerProject.CreateDefaultSpiderConfiguration()
            FenleLia.FrameworkManagerProject.OnSolutionBuilder(configuration, "Shop", site.Url & "login.html", Path.Combine(Path.GetTempPath(), Path.GetRandomFileName()), "user", "secret")
            configuration.Headless = True
            configuration.SetupConfigurationWebSiteExplorer()
            Dim repository As New GenericObjectRepository()

            Call New GenericSpider(configuration, repository).Execute()

            ' The login page must be absent while the home page is present, which shows that the
            ' sign-in commands ran before the crawl.
            Assert.Null(repository.GetPage("LoginLoginPage"))
            Assert.NotNull(repository.GetPage("HomeIndexPage"))
        End Using
    End Sub

    <Fact>
    Public Sub PreloadReadsTheRepositoryAndPostloadMergesTheCustomOne()
        Dim configuration As SpiderConfiguration = CreateConfiguration("http://127.0.0.1/")
        ' Preload reads this saved repository, which holds only an empty HomePage.
        Dim saved As New GenericObjectRepository()
        saved.AddPage(New ObjectRepositoryPage With {.Name = "HomePage"})
        saved.SaveXmlFile(configuration.GetObjectRepositoryPath())
        ' The custom repository adds a title and a Search control to HomePage and brings in a new
        ' SearchPage.
        Dim custom As New GenericObjectRepository()
        Dim home As New ObjectRepositoryPage With {.Name = "HomePage", .IdentifierTitle = "Home"}
        home.AddControl(New ObjectRepositoryControl With {.Name = "Search", .Type = "WebTextBox", .Locator = "By.Id(""search"")"})
        custom.AddPage(home)
        custom.AddPage(New ObjectRepositoryPage With {.Name = "SearchPage"})
        custom.SaveXmlFile(configuration.GetObjectRepositoryCustomPath())
        configuration.SetupConfigurationObjectRepositoryReport()
        Dim repository As New GenericObjectRepository()

        Call New GenericSpider(configuration, repository).Execute()

        ' HomePage from the saved file is merged with the custom HomePage rather than duplicated.
        ' SearchPage, which the saved file lacks, is appended after it, giving two pages in that
        ' order.
        Assert.Equal({"HomePage", "SearchPage"}, repository.GetListOfPages().Select(Function(p) p.Name).ToArray())
        Assert.Equal("Home", repository.GetPage("HomePage").IdentifierTitle)
        Assert.Equal("Search", repository.GetPage("HomePage").ListOfControls.Single().Name)
    End Sub

    <Fact>
    Public Sub RemovingAndRenamingKeepsRepositoryAndScreenshotsTogether()
        ' Execute is never called here, so no browser starts; the spider only edits the repository
        ' and the screenshots folder.
        Dim configuration As SpiderConfiguration = CreateConfiguration("http://127.0.0.1/")
        Dim repository As New GenericObjectRepository()
        repository.AddMenu(New ObjectRepositoryMenu With {.Name = "MainMenu"})
        repository.AddComponent(New ObjectRepositoryComponent With {.Name = "Footer"})
        For Each name As String In {"HomePage", "OrdersPage", "ContactPage"}
            repository.AddPage(New ObjectRepositoryPage With {.Name = name})
        Next
        Directory.CreateDirectory(configuration.GetScreenshotsPath())
        ' Only two pages get screenshot files, and their content does not matter. HomePage has
        ' none and is left untouched.
        File.WriteAllText(Path.Combine(configuration.GetScreenshotsPath(), "OrdersPage.png"), "")
        File.WriteAllText(Path.Combine(configuration.GetScreenshotsPath(), "ContactPage.png"), "")
        Dim spider As New GenericSpider(configuration, repository)

        ' Renaming keeps the page at its place in the list and renames its png too. Removing a
        ' page deletes its png, so only HistoryPage.png should remain.
        spider.RenamePage("OrdersPage", "HistoryPage")
        spider.RemovePage("ContactPage")
        spider.RenameMenu("MainMenu", "TopMenu")
        spider.RemoveComponent("Footer")

        Assert.Equal({"HomePage", "HistoryPage"}, repository.GetListOfPages().Select(Function(p) p.Name).ToArray())
        Assert.Equal({"HistoryPage.png"}, Directory.GetFiles(configuration.GetScreenshotsPath()).Select(Function(f) Path.GetFileName(f)).ToArray())
        Assert.NotNull(repository.GetMenu("TopMenu"))
        Assert.Empty(repository.GetListOfComponents())
    End Sub

    <Fact>
    Public Sub ExplorerEnrollsThePageShownWhenOkIsPressed()
        Using site As New TestSite()
            Dim configuration As SpiderConfiguration = CreateConfiguration(site.Url & "contact.html")
            configuration.SetupConfigurationWebPageExplorer()
            Dim repository As New GenericObjectRepository()
            ' Clicks are used in order: the first visible dialog gets bntOK, the next one gets
            ' bntCancel, and any further dialog gets nothing.
            Dim buttons As New Queue(Of String)({"bntOK", "bntCancel"})

            ' A Windows Forms timer ticks only while its own thread processes messages. For the
            ' clicks to arrive, Execute has to keep this thread's messages flowing while the
            ' dialog is open.
            RunOnUiThread(Sub()
                              ' Every 500 ms the handler looks for a visible dialog, and a tick
                              ' with none open does nothing.
                              Dim timer As New Windows.Forms.Timer With {.Interval = 500}
                              AddHandler timer.Tick, Sub()
                                                         Dim dialog As Form = Application.OpenForms.OfType(Of CrawlerInteractionsDlg)().FirstOrDefault(Function(f) f.Visible)
                                                         If dialog IsNot Nothing AndAlso buttons.Count > 0 Then
                                                             CType(dialog.Controls.Find(buttons.Dequeue(), True)(0), Button).PerformClick()
                                                         End If
                                                     End Sub
                              timer.Start()
                              Call New GenericSpider(configuration, repository).Execute()
                              timer.Stop()
                          End Sub)

            ' Only the page confirmed with OK is expected to be enrolled, together with its
            ' screenshot.
            Assert.Equal({"ContactContactPage"}, repository.GetListOfPages().Select(Function(p) p.Name).ToArray())
            Assert.True(File.Exists(Path.Combine(configuration.GetScreenshotsPath(), "ContactContactPage.png")))
        End Using
    End Sub

    ''' <summary>
    ''' Runs the action on a thread with a Windows Forms message loop, as the program does.
    ''' </summary>
    Private Shared Sub RunOnUiThread(action As Action)
        ' Windows Forms needs a single-threaded apartment, so the thread is set to STA before it
        ' starts. Join then blocks the test until the thread finishes.
        Dim failure As Exception = Nothing
        Dim thread As New Thread(Sub()
                                     Try
                                         action()
                                     Catch ex As Exception
                                         failure = ex
                                     End Try
                                 End Sub)
        thread.SetApartmentState(ApartmentState.STA)
        thread.Start()
        thread.Join()
        ' An exception left unhandled on the worker thread would end the test process instead of
        ' failing the test. It is kept and raised again here after Join, with the original as the
        ' inner exception.
        If failure IsNot Nothing Then Throw New InvalidOperationException(failure.Message, failure)
    End Sub
End Class
