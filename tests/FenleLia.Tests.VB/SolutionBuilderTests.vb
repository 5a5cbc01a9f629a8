Imports System.IO
Imports Renroria.Web.Spider
Imports Xunit

''' <summary>
''' Each test builds its solution under a fresh random folder in the temp path, so runs never meet
''' each other's output.
''' </summary>
Public Class SolutionBuilderTests

    <Fact>
    Public Sub NewSolutionHoldsItsProjectsAndTheConfigurationWithTheLogin()
        Dim configuration As SpiderConfiguration = FenleLia.FrameworkManagerProject.CreateDefaultSpiderConfiguration()
        ' Neither the random folder nor the last one exists yet, and OnSolutionBuilder is expected
        ' to create both.
        Dim solution As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName(), "the-shop-framework")

        FenleLia.FrameworkManagerProject.OnSolutionBuilder(configuration, "Shop", "http://127.0.0.1/login.html", solution, "user", "secret")

        For Each file As String In {"Shop.sln", "Shop.cfg", ".gitignore", "Jenkins/unit-tests.groovy", "Shop.Web.API/Shop.Web.API.csproj", "Shop.Web.API/packages.config", "Shop.Web.API/Properties/AssemblyInfo.cs", "Shop.Web.API.Tests/Shop.Web.API.Tests.csproj"}
            Assert.True(IO.File.Exists(Path.Combine(solution, file)), file)
        Next
        ' The solution file must refer to the test project by its relative path, in quotes and
        ' with a backslash.
        Assert.Contains("""Shop.Web.API.Tests\Shop.Web.API.Tests.csproj""", IO.File.ReadAllText(Path.Combine(solution, "Shop.sln")))
        Assert.Contains("<AssemblyName>Shop.Web.API.Tests</AssemblyName>", IO.File.ReadAllText(Path.Combine(solution, "Shop.Web.API.Tests", "Shop.Web.API.Tests.csproj")))

        Dim saved As New SpiderConfiguration()
        saved.LoadXmlFile(Path.Combine(solution, "Shop.cfg"))
        Assert.Equal("http://127.0.0.1/login.html", saved.Url)
        ' The three saved commands hold the two placeholders and an empty value, so neither "user"
        ' nor "secret" appears in them.
        Assert.Equal({"$UserId", "$Password", ""}, saved.GetListOfCommands().Select(Function(c) c.Value).ToArray())
        Assert.Equal(solution, saved.GetSolutionPath())
    End Sub

    <Fact>
    Public Sub AnExistingFolderIsNotOverwritten()
        ' Here the folder exists before the call, so the builder must refuse with
        ' ArgumentException and leave the folder empty, which means the check comes before any
        ' file is written.
        Dim solution As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(solution)

        Assert.Throws(Of ArgumentException)(Sub() FenleLia.FrameworkManagerProject.OnSolutionBuilder(FenleLia.FrameworkManagerProject.CreateDefaultSpiderConfiguration(), "Shop", "http://127.0.0.1/", solution, "", ""))
        Assert.Empty(Directory.GetFileSystemEntries(solution))
    End Sub
End Class
