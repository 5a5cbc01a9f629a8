/*
 * Checks the generators end to end. Each of the first three tests builds a fresh solution, takes a
 * sample shop repository and generates code or tests into the solution's projects. It then reads
 * the written files back and asserts on their text. The last test needs no solution and checks the
 * page navigation paths worked out from the links between repository pages.
 */
using System.IO;
using System.Linq;
using Renroria.Web.CodeGenerator;
using Renroria.Web.Generator.Utilities;
using Renroria.Web.ObjectRepository;
using Renroria.Web.Spider;
using Renroria.Web.TestGenerator;
using Xunit;

namespace FenleLia.Tests
{
    public class CodeGenerationTests
    {
        /// <summary>
        /// Builds a solution named Shop for the given application URL and login in a new temporary
        /// directory and returns the configuration that later calls read the generator paths from.
        /// Tests override the defaults where they need values that must be escaped in generated C#.
        /// </summary>
        internal static SpiderConfiguration CreateSolution(string url = "http://127.0.0.1/login.html", string userId = "user", string password = "secret")
        {
            var configuration = FrameworkManagerProject.CreateDefaultSpiderConfiguration();
            // A random directory name gives every call its own solution folder, so the generated
            // files of one test never meet another's.
            string directory = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            Directory.CreateDirectory(directory);
            FrameworkManagerProject.OnSolutionBuilder(configuration, "Shop", url, Path.Combine(directory, "the-shop-framework"), userId, password);
            return configuration;
        }

        [Fact]
        public void CodeGenerationWritesThePageObjectsIntoTheApiProject()
        {
            var configuration = CreateSolution();
            var repository = ObjectRepositoryTests.CreateShop();
            // A MapView control on the footer, for which a Controls/MapView.cs class deriving from
            // WebControl is expected below.
            repository.GetComponent("Footer").AddControl(new ObjectRepositoryControl { Name = "Map", Type = "MapView", Locator = "By.Id(\"map\")" });
            // The Reset button has no Target, so its activate method is expected to return the
            // general PageObject type rather than a page.
            repository.GetPage("ContactPage").AddControl(new ObjectRepositoryControl { Name = "Reset", Type = "WebButton", Locator = "By.Id(\"reset\")" });

            // Generation runs twice on purpose: the project file must still list each page once,
            // which is counted below.
            FrameworkManagerProject.OnCodeGeneration(configuration, repository);
            FrameworkManagerProject.OnCodeGeneration(configuration, repository);

            string api = configuration.GetCodeGeneratorPath();
            foreach (string file in new[] { "PageObject.cs", "BaseMenu.cs", "BaseComponent.cs", "BasePage.cs", "BaseModel.cs", "Settings.cs", "PageIdentifier.cs", "LoginPage.cs", "Menus/MainMenu.cs", "Components/Footer.cs", "Pages/ContactPage.cs", "Models/ContactPageModel.cs" })
                Assert.True(File.Exists(Path.Combine(api, file)), file);
            Assert.Contains("public partial class BaseMenu : PageObject", File.ReadAllText(Path.Combine(api, "BaseMenu.cs")));
            Assert.Contains("public HomePage Login(string userId, string password)", File.ReadAllText(Path.Combine(api, "LoginPage.cs")));
            Assert.Contains("public ContactPage ActivateLinkContact()", File.ReadAllText(Path.Combine(api, "Menus", "MainMenu.cs")));
            Assert.Contains("public PageObject ActivateButtonReset()", File.ReadAllText(Path.Combine(api, "Pages", "ContactPage.cs")));
            Assert.Contains("public class MapView : WebControl", File.ReadAllText(Path.Combine(api, "Controls", "MapView.cs")));
            string project = File.ReadAllText(Path.Combine(api, "Shop.Web.API.csproj"));
            Assert.Contains("<Compile Include=\"Pages/ContactPage.cs\" />", project);
            // Splitting on the path yields one more piece than there are occurrences. One Compile
            // entry gives two pieces and the count 1; a duplicate added by the second run would
            // give 2.
            Assert.Equal(1, project.Split(new[] { "Pages/ContactPage.cs" }, System.StringSplitOptions.None).Length - 1);
        }

        [Fact]
        public void TestGenerationWritesEveryKindOfTestIntoTheTestsProject()
        {
            // These values test escaping in generated string literals: the user id ann "a" must
            // appear as "ann \"a\"" and the password C:\key as "C:\\key".
            var configuration = CreateSolution(userId: "ann \"a\"", password: "C:\\key");
            var repository = ObjectRepositoryTests.CreateShop();
            repository.GetPage("ContactPage").ListOfControls.Single(c => c.Name == "Email").Default = "\"ann\"@shop";

            FrameworkManagerProject.OnTestGeneration(configuration, repository);

            string tests = configuration.GetTestGeneratorPath();
            foreach (string file in new[] { "BaseTestFixture.cs", "BaseTestFixtureConfiguration.cs", "Factories/ContactPageFactory.cs", "LoginTests/LoginTests.cs", "MenuTests/MainMenuTests.cs", "ComponentTests/FooterTests.cs", "PageTests/ContactPageTests.cs", "NavigationTests/ContactPageNavigationTests.cs", "FillFormTests/ContactPageFillFormTests.cs", "RecordTests/ProductsPageRecordTests.cs" })
                Assert.True(File.Exists(Path.Combine(tests, file)), file);
            Assert.Contains("data.Email = \"\\\"ann\\\"@shop\";", File.ReadAllText(Path.Combine(tests, "Extensions", "ContactPageFactory.cs")));
            Assert.Contains("data.UserId = \"ann \\\"a\\\"\";", File.ReadAllText(Path.Combine(tests, "ShopUserModelFactory.cs")));
            Assert.Contains("data.Password = \"C:\\\\key\";", File.ReadAllText(Path.Combine(tests, "ShopUserModelFactory.cs")));
            // The generated configuration takes the application URL from a value named
            // RENRORIA_APPLICATION_URL, with the solution's URL as the default.
            Assert.Contains("Url = GetValue(\"RENRORIA_APPLICATION_URL\", \"http://127.0.0.1/login.html\");", File.ReadAllText(Path.Combine(tests, "BaseTestFixtureConfiguration.cs")));
            // HomePage tests are expected to use basePage directly and to carry no Ignore
            // attribute, unlike the ContactPage navigation tests checked next.
            string landingPageTests = File.ReadAllText(Path.Combine(tests, "PageTests", "HomePageTests.cs"));
            Assert.Contains("frontPage = basePage;", landingPageTests);
            Assert.DoesNotContain("Ignore", landingPageTests);
            Assert.Contains("[Test, Ignore(", File.ReadAllText(Path.Combine(tests, "NavigationTests", "ContactPageNavigationTests.cs")));
            Assert.Contains("<Compile Include=\"RecordTests/ProductsPageRecordTests.cs\" />", File.ReadAllText(Path.Combine(tests, "Shop.Web.API.Tests.csproj")));
        }

        [Fact]
        public void ExtensionClassesTakeExtensionMethods()
        {
            var configuration = CreateSolution();
            var repository = ObjectRepositoryTests.CreateShop();
            string code = Path.Combine(configuration.GetCodeGeneratorPath(), "ContactPage.cs");
            string tests = Path.Combine(configuration.GetTestGeneratorPath(), "ContactPageFactory.cs");

            var codeGenerator = new GenericCodeGenerator(repository, configuration.GetCodeGeneratorConfiguration());
            codeGenerator.CreateExtensionClassFile(code, "ContactPage");
            // Adds SendMessage with the parameter list text as given and ThanksPage as its return
            // type. The asserts below expect that signature and a log line with one placeholder
            // per parameter, {0} and {1} here.
            codeGenerator.CreateExtensionClassMethod(code, "SendMessage", null, "string text, int copies", true, "ThanksPage");
            var testGenerator = new GenericTestGenerator(repository, configuration.GetTestGeneratorConfiguration());
            testGenerator.CreateExtensionClassFile(tests, "ContactPageFactory");
            // The description text is expected back as a /// doc line above the Customer method.
            testGenerator.CreateExtensionClassMethod(tests, "Customer", "A customer's message", "string name");

            string codeLines = File.ReadAllText(code);
            Assert.Contains("namespace Shop.Web.API", codeLines);
            Assert.Contains("public partial class ContactPage", codeLines);
            Assert.Contains("public ThanksPage SendMessage(string text, int copies)", codeLines);
            Assert.Contains("logger.ActionFormat(\"SendMessage({0}, {1})\"", codeLines);
            string testLines = File.ReadAllText(tests);
            Assert.Contains("public static ContactPageModel Customer(string name)", testLines);
            Assert.Contains("/// A customer's message", testLines);
        }

        /// <summary>
        /// The pages form three cases. HomePage links to OrdersPage, which links to OrderPage, and
        /// OrderPage also links to itself. DraftPage and ReviewPage point only at each other, and
        /// no link from HomePage leads to either.
        /// </summary>
        [Fact]
        public void NavigationPathsAvoidSelfLinksAndEndlessPageCycles()
        {
            var repository = new GenericObjectRepository();
            var home = new ObjectRepositoryPage { Name = "HomePage" };
            home.AddControl(new ObjectRepositoryControl { Name = "Orders", Type = "WebLink", Locator = "By.Id(\"orders\")", Target = "OrdersPage" });
            var order = new ObjectRepositoryPage { Name = "OrderPage" };
            order.AddControl(new ObjectRepositoryControl { Name = "Refresh", Type = "WebLink", Locator = "By.Id(\"refresh\")", Target = "OrderPage" });
            var orders = new ObjectRepositoryPage { Name = "OrdersPage" };
            orders.AddControl(new ObjectRepositoryControl { Name = "Order", Type = "WebLink", Locator = "By.Id(\"order\")", Target = "OrderPage" });
            var draft = new ObjectRepositoryPage { Name = "DraftPage" };
            draft.AddControl(new ObjectRepositoryControl { Name = "Review", Type = "WebButton", Locator = "By.Id(\"review\")", Target = "ReviewPage" });
            var review = new ObjectRepositoryPage { Name = "ReviewPage" };
            review.AddControl(new ObjectRepositoryControl { Name = "Edit", Type = "WebButton", Locator = "By.Id(\"edit\")", Target = "DraftPage" });
            foreach (var page in new[] { home, order, orders, draft, review })
                repository.AddPage(page);

            // OrderPage is reached in two steps and its Refresh self link is not followed, which
            // gives the two chained activate calls.
            Assert.Equal("ActivateLinkOrders().ActivateLinkOrder()", GeneratorUtilities.GetPageNavigationPath(repository, order));
            Assert.Equal("", GeneratorUtilities.GetPageNavigationPath(repository, home));
            // ReviewPage can only be reached from DraftPage, and DraftPage only from ReviewPage,
            // so no path exists; the null result shows the search ends on this cycle instead of
            // looping.
            Assert.Null(GeneratorUtilities.GetPageNavigationPath(repository, review));
        }
    }
}
