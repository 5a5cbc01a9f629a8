/*
 * Emits source lines for a fixture that logs in, navigates to one repository page and checks
 * whether each non-ignored control on it can be located. GeneratePageTestClass frames the class
 * and adds one GenerateTestsContentMethod test per control. GenerateTestsSetup reaches the page
 * through the navigation path from GeneratorUtilities. That path is looked up twice: once to set
 * the categories flag, and once in the setup.
 */
using System;
using System.Collections.Generic;
using Renroria.Web.Generator.Utilities;
using Renroria.Web.ObjectRepository;

namespace Renroria.Web.TestGenerator
{
	public class GenericTestGeneratorPageTests
	{
		internal static List<string> GeneratePageTestClass(GenericObjectRepository objectRepository, TestGeneratorConfiguration configuration, ObjectRepositoryPage page)
		{
			List<string> lines = new List<string>();
			lines.AddRange(GenericTestGeneratorUtilities.GenerateTestsUsings(configuration));
			lines.Add(string.Format("namespace {0}", configuration.NameSpaceTests));
			lines.Add(string.Format("{{"));
			// True when the repository yields no navigation path to this page; the component,
			// login and menu generators pass false in this position.
			bool noNavigationPath = GeneratorUtilities.GetPageNavigationPath(objectRepository, page) == null;
			lines.AddRange(GenericTestGeneratorUtilities.GenerateTestsCategories(configuration, "PageTests", noNavigationPath));
			lines.Add(string.Format("public class {0}Tests : {1}", page.Name, configuration.BaseTestFixtureName));
			lines.Add(string.Format("{{"));
			lines.AddRange(GenericTestGeneratorUtilities.GenerateUserModelCodeLines(configuration));
			lines.AddRange(GenerateTestsSetup(objectRepository, page, configuration));

			bool hasTests = false;
			foreach (ObjectRepositoryControl control in page.ListOfControls)
			{
				if (!control.IsIgnored())
				{
					hasTests = true;
					lines.AddRange(GenerateTestsContentMethod(control));
				}
			}

			// A page with no non-ignored controls still gets a fixture, holding one empty test,
			// whereas the component generator returns nothing in that case.
			if (!hasTests)
			{
				lines.Add(string.Format(""));
				lines.Add(string.Format("[Test]"));
				lines.Add(string.Format("public void Page_{0}_Expected_To_Be_Found()", page.Name));
				lines.Add(string.Format("{{"));
				lines.Add(string.Format("}}"));
			}
			lines.Add(string.Format("}}"));
			lines.Add(string.Format("}}"));
			return lines;
		}

		internal static List<string> GenerateTestsSetup(GenericObjectRepository objectRepository, ObjectRepositoryPage definition, TestGeneratorConfiguration configuration)
		{
			List<string> lines = new List<string>();
			lines.Add(string.Format("private {0} frontPage;", definition.Name));
			lines.Add(string.Format(""));
			lines.Add(string.Format("protected override void OneTimeSetup()"));
			lines.Add(string.Format("{{"));
			lines.Add(string.Format(configuration.LoginPageName + " loginPage = new " + configuration.LoginPageName + "(Controller.Driver);"));
			lines.Add(string.Format("var basePage = loginPage.Login(userModel.UserId, userModel.Password);"));
			string navigationPath = GeneratorUtilities.GetPageNavigationPath(objectRepository, definition);
			// When no navigation path is found, only a comment is emitted and frontPage stays
			// unassigned, so every test in that fixture will meet a null page. The landing page
			// has an empty path: it is the page the login returns.
			if (navigationPath != null)
			{
				// A non-empty path is appended after a dot, so a path of GetOrders() gives
				// frontPage = basePage.GetOrders();, while an empty path assigns basePage itself.
				lines.Add(string.Format("frontPage = basePage{0};", navigationPath == "" ? "" : "." + navigationPath));
			}
			else
			{
				lines.Add("//Could not find navigation path...");
			}
			lines.Add(string.Format("}}"));
			return lines;
		}

		internal static List<string> GenerateTestsContentMethod(ObjectRepositoryControl control)
		{
			List<string> lines = new List<string>();
			string controlName = GeneratorUtilities.GetControlName(control);
			lines.Add(string.Format(""));
			lines.Add(string.Format("[Test]"));
			// Test names embed the control's Type and Name directly, so both need to be valid
			// inside a C# identifier for the emitted source to compile.
			lines.Add(string.Format("public void Page_Locator_For_{0}_{1}_Expected_To_Be_Found()", control.Type, control.Name));
			lines.Add(string.Format("{{"));
			lines.Add(string.Format("Assert.That(frontPage.IsPresent{0}(), Is.True, \"{1} '{2}' expected to be found\");", controlName, control.Type, control.Name));
			lines.Add(string.Format("}}"));
			return lines;
		}
	}
}
