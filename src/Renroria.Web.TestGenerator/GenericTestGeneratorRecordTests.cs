/*
 * Produces the source of a record test fixture for one page as a list of lines. After the shared
 * header, a one-time setup logs in and navigates to the page. Each non-ignored record control with
 * a Target then gets two tests: one asserts that the table contains a record, and one asserts that
 * activating it does not throw. Both test generators read the column and search term from the
 * control's Options string. They mark the test ignored when no column is given. A page without
 * such controls yields an empty list.
 */
using System.Collections.Generic;
using Renroria.Web.Generator.Utilities;
using Renroria.Web.ObjectRepository;

namespace Renroria.Web.TestGenerator
{
    internal class GenericTestGeneratorRecordTests
    {
        internal static List<string> GenerateTestRecordTestsClass(GenericObjectRepository objectRepository, TestGeneratorConfiguration configuration, ObjectRepositoryPage page)
        {
            var lines = new List<string>();
            lines.AddRange(GenericTestGeneratorUtilities.GenerateTestsUsings(configuration));
            lines.Add(string.Format("namespace {0}", configuration.NameSpaceTests));
            lines.Add(string.Format("{{"));
            // categorize is true exactly when no navigation path exists, which matches the
            // placeholder branch in GenerateTestsSetup.
            var categorize = GeneratorUtilities.GetPageNavigationPath(objectRepository, page) == null;
            lines.AddRange(GenericTestGeneratorUtilities.GenerateTestsCategories(configuration, "RecordTests", categorize));
            lines.Add(string.Format("public class {0}RecordTests : {1}", page.Name, configuration.BaseTestFixtureName));
            lines.Add(string.Format("{{"));

            lines.AddRange(GenericTestGeneratorUtilities.GenerateUserModelCodeLines(configuration));
            lines.AddRange(GenerateTestsSetup(objectRepository, page, configuration));

            var hasRecords = false;
            foreach (var control in page.ListOfControls)
            {
                // Each qualifying control produces a pair of tests, the contains test first and
                // the activate test second.
                if (!control.IsIgnored() && !string.IsNullOrEmpty(control.Target) && GeneratorUtilities.IsRecordObject(control.Type))
                {
                    hasRecords = true;
                    lines.AddRange(GenerateTestsContainsRecordWhenExistMethod(control));
                    lines.AddRange(GenerateTestsActivateRecordWhenExistMethod(control));
                }
            }
            lines.Add(string.Format("}}"));
            lines.Add(string.Format("}}"));

            // Without record controls, the header and setup built above are discarded too, so an
            // empty list is returned.
            if (!hasRecords)
                lines.Clear();

            return lines;
        }

        internal static List<string> GenerateTestsSetup(GenericObjectRepository objectRepository, ObjectRepositoryPage definition, TestGeneratorConfiguration configuration)
        {
            var lines = new List<string>();
            lines.Add(string.Format("private {0} frontPage;", definition.Name));
            lines.Add(string.Format(""));
            lines.Add(string.Format("protected override void OneTimeSetup()"));
            lines.Add(string.Format("{{"));
            lines.Add(string.Format(configuration.LoginPageName + " loginPage = new " + configuration.LoginPageName + "(Controller.Driver);"));
            // basePage is a local here because the page is reached once inside OneTimeSetup, and
            // the tests use only frontPage.
            lines.Add(string.Format("var basePage = loginPage.Login(userModel.UserId, userModel.Password);"));
            var navigationPath = GeneratorUtilities.GetPageNavigationPath(objectRepository, definition);
            // Path "" emits 'frontPage = basePage;' and path "X" emits 'frontPage = basePage.X;'.
            if (navigationPath != null)
                lines.Add(string.Format("frontPage = basePage{0};", navigationPath == "" ? "" : "." + navigationPath));
            else
                lines.Add("//Could not find navigation path...");
            lines.Add(string.Format("}}"));
            return lines;
        }

        internal static List<string> GenerateTestsContainsRecordWhenExistMethod(ObjectRepositoryControl control)
        {
            var columnName = "";
            var searchTerm = "";
            // Options is read as 'column;term': 'Title;Report' gives columnName "Title" and
            // searchTerm "Report". Without a semicolon, both stay empty. Pieces after the second
            // are not read.
            if (control.Options != null && control.Options.Contains(";")) // {ExistingRecordWithColumnName;ExistingRecordWithSearchTerm}
            {
                columnName = control.Options.Split(';')[0];
                searchTerm = control.Options.Split(';')[1];
            }
            // An empty column becomes the marker "0", whether it comes from missing Options or
            // from one like ';Report'. The next check turns that marker into an ignored test, and
            // an explicit column "0" is treated the same way.
            if (string.IsNullOrEmpty(columnName)) columnName = "0";

            var lines = new List<string>();

            lines.Add(string.Format(""));
            if (columnName == "0")
                lines.Add(string.Format("[Test, Ignore(\"No clickable element...\")]"));
            else
                lines.Add(string.Format("[Test]"));
            lines.Add(string.Format("public void ContainsRecord_{0}_When_Exist()", control.Name));
            lines.Add(string.Format("{{"));
            // Column and term are placed inside quoted string literals of the generated call and
            // repeated in the message. With the example above, the test calls
            // ContainsRecord{Name}("Title", "Report").
            lines.Add(string.Format("Assert.That(frontPage.ContainsRecord{0}(\"{1}\", \"{2}\"), Is.True, \"Table was expected to contain '{2}' in column '{1}'\");", control.Name, columnName, searchTerm));
            lines.Add(string.Format("}}"));
            return lines;
        }

        internal static List<string> GenerateTestsActivateRecordWhenExistMethod(ObjectRepositoryControl control)
        {
            var columnName = "";
            var searchTerm = "";
            // Options is parsed exactly as in GenerateTestsContainsRecordWhenExistMethod, so both
            // tests of a control share the same column, term and ignore state.
            if (control.Options != null && control.Options.Contains(";")) // {ExistingRecordWithColumnName;ExistingRecordWithSearchTerm}
            {
                columnName = control.Options.Split(';')[0];
                searchTerm = control.Options.Split(';')[1];
            }
            if (string.IsNullOrEmpty(columnName)) columnName = "0";

            var lines = new List<string>();

            lines.Add(string.Format(""));
            if (columnName == "0")
                lines.Add(string.Format("[Test, Ignore(\"No clickable element...\")]"));
            else
                lines.Add(string.Format("[Test]"));
            lines.Add(string.Format("public void ActivateRecord_{0}_Expected_Not_To_Throw()", control.Name));
            lines.Add(string.Format("{{"));
            // After ActivateRecord{Name} returns, the generated code calls
            // Driver.Navigate().Back() on its result to send the browser back one page. An
            // exception from either the activation or going back fails the Throws.Nothing
            // assertion.
            lines.Add(string.Format("Assert.That(() => frontPage.ActivateRecord{0}(\"{1}\", \"{2}\").Driver.Navigate().Back(), Throws.Nothing, \"Activating link '{2}' in column '{1}' expected to succeed\");", control.Name, columnName, searchTerm));
            lines.Add(string.Format("}}"));
            return lines;
        }
    }
}
