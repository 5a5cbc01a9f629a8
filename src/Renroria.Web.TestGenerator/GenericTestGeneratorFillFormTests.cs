/*
 * Produces the source text of a fill-form test fixture for one repository page, as a list of
 * lines. The class builder writes usings, the namespace, category attributes, the class header and
 * shared user-model lines. It then asks the setup generator for fields and a one-time setup that
 * logs in and fills the page's form with factory defaults. Last, it appends one equality test for
 * each eligible control. An empty list means the page produced no fill-form tests.
 */
using System.Collections.Generic;
using Renroria.Web.Generator.Utilities;
using Renroria.Web.ObjectRepository;

namespace Renroria.Web.TestGenerator
{
    public class GenericTestGeneratorFillFormTests
    {
        internal static List<string> GenerateTestFillFormTestsClass(GenericObjectRepository objectRepository, TestGeneratorConfiguration configuration, ObjectRepositoryPage page)
        {
            var lines = new List<string>();
            lines.AddRange(GenericTestGeneratorUtilities.GenerateTestsUsings(configuration));
            lines.Add(string.Format("namespace {0}", configuration.NameSpaceTests));
            lines.Add(string.Format("{{"));
            // categorize is true only when GetPageNavigationPath returns null, which is the case
            // where the setup below emits a placeholder comment instead of navigation.
            var categorize = GeneratorUtilities.GetPageNavigationPath(objectRepository, page) == null;
            lines.AddRange(GenericTestGeneratorUtilities.GenerateTestsCategories(configuration, "FillFormTests", categorize));
            lines.Add(string.Format("public class {0}FillFormTests : {1}", page.Name, configuration.BaseTestFixtureName));
            lines.Add(string.Format("{{"));

            lines.AddRange(GenericTestGeneratorUtilities.GenerateUserModelCodeLines(configuration));
            lines.AddRange(GenerateTestsSetup(objectRepository, page, configuration));

            // Tracks whether any test method was emitted. Ignored controls and controls that are
            // not fill-form types add nothing.
            var hasFillForms = false;
            foreach (var control in page.ListOfControls)
            {
                if (!control.IsIgnored() && GeneratorUtilities.IsFillFormObject(control.Type))
                {
                    hasFillForms = true;
                    lines.AddRange(GenerateTestsFillFormMethod(control));
                }
            }
            // These close the class and the namespace. The output has no indentation, and each
            // doubled brace in a format string yields one literal brace.
            lines.Add(string.Format("}}"));
            lines.Add(string.Format("}}"));

            // Clearing also drops the header and setup, so a page without fill-form controls gives
            // an empty list rather than a class with setup and no tests.
            if (!hasFillForms)
                lines.Clear();

            return lines;
        }

        internal static List<string> GenerateTestsSetup(GenericObjectRepository objectRepository, ObjectRepositoryPage definition, TestGeneratorConfiguration configuration)
        {
            var lines = new List<string>();
            lines.Add(string.Format("private {0} frontPage;", definition.Name));
            // The model and factory type names come from the page name, e.g. page Orders gives
            // 'private OrdersModel data = OrdersFactory.Default();', so the generated project must
            // define both types.
            lines.Add(string.Format("private {0}Model data = {0}Factory.Default();", definition.Name));
            lines.Add(string.Format(""));
            lines.Add(string.Format("protected override void OneTimeSetup()"));
            lines.Add(string.Format("{{"));
            lines.Add(string.Format(configuration.LoginPageName + " loginPage = new " + configuration.LoginPageName + "(Controller.Driver);"));
            lines.Add(string.Format("var basePage = loginPage.Login(userModel.UserId, userModel.Password);"));
            var navigationPath = GeneratorUtilities.GetPageNavigationPath(objectRepository, definition);
            // An empty path gives 'frontPage = basePage.FillForm(data);', and path "X" gives
            // 'frontPage = basePage.X.FillForm(data);'. The form is filled once per fixture and
            // the result is kept in frontPage.
            if (navigationPath != null)
                lines.Add(string.Format("frontPage = basePage{0}.FillForm(data);", navigationPath == "" ? "" : "." + navigationPath));
            else
                lines.Add("//Could not find navigation path...");
            lines.Add(string.Format("}}"));
            return lines;
        }

        internal static List<string> GenerateTestsFillFormMethod(ObjectRepositoryControl control)
        {
            var lines = new List<string>();

            lines.Add(string.Format(""));
            lines.Add(string.Format("[Test]"));
            lines.Add(string.Format("public void FillForm_Property_{0}_Expected_To_Be_Equal_Data()", control.Name));
            lines.Add(string.Format("{{"));
            // Each test reads the control back through the page's Get{Name} method and compares it
            // with the same-named property of the factory data filled in setup. {0} appears three
            // times, so the method, the property and the message all use the control name.
            lines.Add(string.Format("Assert.That(frontPage.Get{0}(), Is.EqualTo(data.{0}), \"Property '{0}' expected to be equal factory data\");", control.Name));
            lines.Add(string.Format("}}"));
            return lines;
        }
    }
}
