/*
 * Exercises the object repository model, its XML save and load, merging, renaming and removing
 * pages, the source parser and the HTML report, all against one small shop repository. CreateShop
 * builds that repository fresh for each test. The script builder tests also use it, so changing
 * its pages, controls or targets changes what those tests see. Each test writes to a new random
 * name under the temp path, so tests do not share output.
 */
using System.IO;
using System.Linq;
using Renroria.Web.ObjectRepository;
using Renroria.Web.ObjectRepositoryParser;
using Renroria.Web.ObjectRepositoryReport;
using Xunit;

namespace FenleLia.Tests
{
    public class ObjectRepositoryTests
    {
        /// <summary>
        /// Builds five pages (HomePage, ProductsPage, ContactPage, DetailsPage and AboutPage) plus
        /// MainMenu and a Footer component. Targets link them: MainMenu leads to ProductsPage and
        /// ContactPage, Footer leads to AboutPage, the Items table leads to DetailsPage, and Send
        /// points back to its own page. No control or method targets HomePage.
        /// </summary>
        internal static GenericObjectRepository CreateShop()
        {
            var repository = new GenericObjectRepository();
            var menu = new ObjectRepositoryMenu { Name = "MainMenu" };
            menu.AddMethod(new ObjectRepositoryMenuMethod { Name = "Products", Path = "Products", Target = "ProductsPage" });
            menu.AddControl(new ObjectRepositoryControl { Name = "Contact", Type = "WebLink", Locator = "By.Id(\"contact\")", Target = "ContactPage" });
            repository.AddMenu(menu);
            var footer = new ObjectRepositoryComponent { Name = "Footer" };
            footer.AddControl(new ObjectRepositoryControl { Name = "About", Type = "WebLink", Locator = "By.Id(\"about\")", Target = "AboutPage" });
            repository.AddComponent(footer);
            repository.AddPage(new ObjectRepositoryPage { Name = "HomePage" });
            var products = new ObjectRepositoryPage { Name = "ProductsPage" };
            products.AddControl(new ObjectRepositoryControl { Name = "Items", Type = "WebTable", Locator = "By.Id(\"items\")", Options = "1;Apple", Target = "DetailsPage" });
            repository.AddPage(products);
            var contact = new ObjectRepositoryPage { Name = "ContactPage" };
            contact.AddControl(new ObjectRepositoryControl { Name = "Email", Type = "WebTextBox", Locator = "By.Id(\"email\")" });
            contact.AddControl(new ObjectRepositoryControl { Name = "Send", Type = "WebButton", Locator = "By.Id(\"send\")", Target = "ContactPage" });
            repository.AddPage(contact);
            repository.AddPage(new ObjectRepositoryPage { Name = "DetailsPage" });
            repository.AddPage(new ObjectRepositoryPage { Name = "AboutPage" });
            return repository;
        }

        [Fact]
        public void SavedRepositoryLoadsBackAndMergesAnother()
        {
            // The shop is saved under a random file name and read into a fresh repository, so the
            // asserts see only what survived the XML round trip.
            string file = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".xml");
            CreateShop().SaveXmlFile(file);
            var repository = new GenericObjectRepository();
            repository.LoadXmlFile(file);

            // The custom repository holds a ContactPage that also exists in the loaded one and a
            // ThanksPage that does not.
            var custom = new GenericObjectRepository();
            var contact = new ObjectRepositoryPage { Name = "ContactPage", IdentifierTitle = "Contact" };
            contact.AddControl(new ObjectRepositoryControl { Name = "Email", Type = "WebTextBox", Locator = "By.Id(\"email\")", Maxlength = "20" });
            custom.AddPage(contact);
            custom.AddPage(new ObjectRepositoryPage { Name = "ThanksPage" });
            repository.Merge(custom);

            // The asserts expect the menu method target and the Footer component to survive
            // loading, and the custom IdentifierTitle and Maxlength to reach the existing
            // ContactPage. The count of 6 is the five saved pages plus ThanksPage, with
            // ContactPage merged rather than added twice.
            Assert.Equal("ProductsPage", repository.GetMenu("MainMenu").ListOfMenuMethods.Single().Target);
            Assert.IsType<ObjectRepositoryComponent>(repository.GetComponent("Footer"));
            Assert.Equal("Contact", repository.GetPage("ContactPage").IdentifierTitle);
            Assert.Equal("20", repository.GetPage("ContactPage").ListOfControls.Single(c => c.Name == "Email").Maxlength);
            Assert.Equal(6, repository.GetNumberOfPages());
        }

        [Fact]
        public void TargetsFollowARenamedPageAndLetGoOfARemovedOne()
        {
            var repository = CreateShop();
            // Renaming comes before removing. ContactPage is the target of the menu's Contact link
            // and of its own Send button, and ProductsPage is the target of the menu's Products
            // method.
            repository.RenamePage("ContactPage", "SupportPage");
            repository.RemovePage("ProductsPage");

            // Both targets are expected to read SupportPage now. The method that pointed at the
            // removed page should have a null target, and the old name should no longer find a
            // page.
            Assert.Equal("SupportPage", repository.GetMenu("MainMenu").ListOfControls.Single().Target);
            Assert.Equal("SupportPage", repository.GetPage("SupportPage").ListOfControls.Single(c => c.Name == "Send").Target);
            Assert.Null(repository.GetMenu("MainMenu").ListOfMenuMethods.Single().Target);
            Assert.Null(repository.GetPage("ContactPage"));
        }

        [Fact]
        public void PageObjectSourcesParseIntoMethods()
        {
            string folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            Directory.CreateDirectory(Path.Combine(folder, "Pages"));
            Directory.CreateDirectory(Path.Combine(folder, "Extensions"));
            // The Pages source declares a constructor, a Note property and GetEmail twice. The
            // Extensions source adds Send to the same partial class, with a default value on
            // copies.
            File.WriteAllLines(Path.Combine(folder, "Pages", "ContactPage.cs"), new[] {
                "public partial class ContactPage : BasePage",
                "{",
                "    public ContactPage(IWebDriver driver)",
                "    public string Note { get { return Format(\"note\"); } }",
                "    public string GetEmail() { logger.Action(\"GetEmail()\"); return txtEmail.Value; }",
                "    public ContactPage SetEmail(string value) { logger.ActionFormat(\"SetEmail( {0} )\", value); return new ContactPage(Driver); }",
                "    public string GetEmail() { return txtEmail.Value; }",
                "}" });
            File.WriteAllLines(Path.Combine(folder, "Extensions", "ContactPage.cs"), new[] {
                "public partial class ContactPage",
                "{",
                "    public ThanksPage Send(string message, int copies = 1)",
                "}" });

            var project = new ObjectRepositoryParserProject();
            project.LoadObjectRepository(folder);

            var page = project.GetPage("ContactPage");
            // The expected list has one GetEmail and no Note, so the parser should skip properties
            // and repeated names, keep declaration order, and put Send from the second partial
            // file last.
            Assert.Equal(new[] { "ContactPage", "GetEmail", "SetEmail", "Send" }, page.listOfMethods.Select(m => m.Name));
            // The constructor comes first and is flagged. Send keeps its declared return type and
            // both parameters in order, with copies marked optional because it has a default
            // value.
            Assert.True(page.listOfMethods[0].Constructor);
            var send = page.listOfMethods.Single(m => m.Name == "Send");
            Assert.Equal("ThanksPage", send.ReturnValue);
            Assert.Equal(new[] { "message", "copies" }, send.listOfParameters.Select(p => p.Name));
            Assert.True(send.listOfParameters[1].Optional);
        }

        [Fact]
        public void ReportListsStatisticsPagesAndSiteMap()
        {
            string folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            Directory.CreateDirectory(folder);
            var repository = CreateShop();
            // The link is added straight to ListOfControls and targets MainMenu, which is a menu
            // rather than a page, so the report has to handle a target that names no page.
            repository.GetPage("ContactPage").ListOfControls.Add(new ObjectRepositoryControl { Name = "Menu", Type = "WebLink", Locator = "By.Id(\"menu\")", Target = "MainMenu" });
            // With all three sections on, the report is written as Name plus .html into
            // ObjectRepositoryPath.
            new GenericObjectRepositoryReport(repository, new ObjectRepositoryReportConfiguration
            {
                Name = "ObjectRepository",
                ProjectName = "Shop",
                ObjectRepositoryPath = folder,
                IncludeStatitics = true,
                IncludePages = true,
                IncludeSiteMap = true
            }).Execute();

            string report = File.ReadAllText(Path.Combine(folder, "ObjectRepository.html"));
            // The heading joins ProjectName with a fixed title. DetailsPage is listed because the
            // Items table targets it, and HomePage, which nothing targets, is expected along with
            // the Orphan Pages entry.
            Assert.Contains("<h1>Shop Object Repository Report</h1>", report);
            Assert.Contains("<h2>Sitemap</h2>", report);
            Assert.Contains("<li>DetailsPage</li>", report);
            Assert.Contains("<li>Orphan Pages</li>", report);
            Assert.Contains("<li>HomePage</li>", report);
        }
    }
}
