/*
 * Produces the source of a navigation test fixture for one page as a list of lines. After the
 * shared header, the setup generator emits a one-time login that stores basePage in a field. It
 * also emits a separate Setup override that navigates from basePage to the page. Then one
 * activation test is added for each non-ignored navigation control that has a Target. When no
 * control qualifies, the list is cleared and returned empty.
 */
using System.Collections.Generic;
using Renroria.Web.Generator.Utilities;
using Renroria.Web.ObjectRepository;

namespace Renroria.Web.TestGenerator
{
    internal class GenericTestGeneratorNavigationTests
    {
        internal static List<string> GenerateTestNavigationClass(GenericObjectRepository objectRepository, TestGeneratorConfiguration configuration, ObjectRepositoryPage page)
        {
            var lines = new List<string>();
            lines.AddRange(GenericTestGeneratorUtilities.GenerateTestsUsings(configuration));
            lines.Add(string.Format("namespace {0}", configuration.NameSpaceTests));
            lines.Add(string.Format("{{"));
            // Categorization is requested only for pages without a navigation path, the same
            // condition under which Setup emits a placeholder comment.
            var categorize = GeneratorUtilities.GetPageNavigationPath(objectRepository, page) == null;
            lines.AddRange(GenericTestGeneratorUtilities.GenerateTestsCategories(configuration, "NavigationTests", categorize));
            lines.Add(string.Format("public class {0}NavigationTests : {1}", page.Name, configuration.BaseTestFixtureName));
            lines.Add(string.Format("{{"));

            lines.AddRange(GenericTestGeneratorUtilities.GenerateUserModelCodeLines(configuration));
            lines.AddRange(GenerateTestsSetup(objectRepository, page, configuration));

            var hasNavigations = false;
            foreach (var control in page.ListOfControls)
            {
                // This filter requires a non-empty Target, and GenerateTestsNavigateMethod marks
                // any control with a Target as ignored, so each test emitted from here carries the
                // Ignore attribute.
                if (!control.IsIgnored() && GeneratorUtilities.IsNavigationObject(control.Type) && !string.IsNullOrEmpty(control.Target))
                {
                    hasNavigations = true;
                    lines.AddRange(GenerateTestsNavigateMethod(control));
                }
            }
            lines.Add(string.Format("}}"));
            lines.Add(string.Format("}}"));

            // Clearing removes the header and setup as well, so the caller gets an empty list for
            // pages with no qualifying navigation controls.
            if (!hasNavigations)
                lines.Clear();

            return lines;
        }

        internal static List<string> GenerateTestsSetup(GenericObjectRepository objectRepository, ObjectRepositoryPage definition, TestGeneratorConfiguration configuration)
        {
            var lines = new List<string>();
            lines.Add(string.Format("private {0} frontPage;", definition.Name));
            // basePage is a field here, not a local as in the fill-form and record generators,
            // because OneTimeSetup assigns it and Setup reads it later.
            lines.Add(string.Format("private " + configuration.BasePageName + " basePage;"));
            lines.Add(string.Format(""));
            lines.Add(string.Format("protected override void OneTimeSetup()"));
            lines.Add(string.Format("{{"));
            lines.Add(string.Format(configuration.LoginPageName + " loginPage = new " + configuration.LoginPageName + "(Controller.Driver);"));
            lines.Add(string.Format("basePage = loginPage.Login(userModel.UserId, userModel.Password);"));
            lines.Add(string.Format("}}"));
            lines.Add(string.Format(""));
            // Navigation is emitted in Setup, apart from the one-time login, and always starts
            // again from the stored basePage rather than from wherever a previous activation left
            // frontPage.
            lines.Add(string.Format("protected override void Setup()"));
            lines.Add(string.Format("{{"));
            var navigationPath = GeneratorUtilities.GetPageNavigationPath(objectRepository, definition);
            // If no path is found, a comment is emitted instead of an assignment. The class still
            // compiles, but frontPage stays null at run time. The landing page has an empty path.
            if (navigationPath != null)
                lines.Add(string.Format("frontPage = basePage{0};", navigationPath == "" ? "" : "." + navigationPath));
            else
                lines.Add("//Could not find navigation path...");
            lines.Add(string.Format("}}"));
            return lines;
        }


        internal static List<string> GenerateTestsNavigateMethod(ObjectRepositoryControl control)
        {
            var lines = new List<string>();
            // The test method name uses the name returned by GetControlName, while the assertion
            // message below uses the raw control.Type and control.Name.
            var controlName = GeneratorUtilities.GetControlName(control);
            var ignore = false;
            // Either condition alone adds the Ignore attribute. A control gets a plain [Test] only
            // if it is not a link and has no Target.
            if (GeneratorUtilities.IsLinkObject(control.Type)) ignore = true; //Links may cause data destructive behaviour
            if (!string.IsNullOrEmpty(control.Target)) ignore = true; //Navigation already done through control extension method...

            lines.Add(string.Format(""));
            if (ignore) lines.Add(string.Format("[Test, Ignore(\"Method may contain data destructive behaviour...\")]"));
            else                 lines.Add(string.Format("[Test]"));
            lines.Add(string.Format("public void Navigate_Activate{0}_Expected_To_Be_Executed_Without_Exceptions()", controlName));
            lines.Add(string.Format("{{"));
            // The assertion only checks that Activate{controlName} throws nothing. For example,
            // controlName "Save", Type "Button" and Name "SaveBtn" give the message "Activating
            // Button 'SaveBtn' expected to succeed".
            lines.Add(string.Format("Assert.That(() => frontPage.Activate{0}(), Throws.Nothing, \"Activating {1} '{2}' expected to succeed\");", controlName, control.Type, control.Name));
            lines.Add(string.Format("}}"));
            return lines;
        }
    }
}
