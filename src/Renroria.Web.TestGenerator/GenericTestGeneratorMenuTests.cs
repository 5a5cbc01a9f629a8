/*
 * Emits source lines for a fixture that logs in once, then activates each menu item and each
 * navigation control of one repository menu and asserts that none of them throws.
 * GenerateTestMenuTestsClass frames the class and adds the setup. It then adds one test per menu
 * method and one per navigation control, and each test reaches the menu through a frontPage
 * property named after the menu.
 */
using System;
using System.Collections.Generic;
using Renroria.Web.Generator.Utilities;
using Renroria.Web.ObjectRepository;

namespace Renroria.Web.TestGenerator
{
	internal class GenericTestGeneratorMenuTests
	{
		internal static List<string> GenerateTestMenuTestsClass(TestGeneratorConfiguration configuration, ObjectRepositoryMenu menu)
		{
			List<string> lines = new List<string>();
			lines.AddRange(GenericTestGeneratorUtilities.GenerateTestsUsings(configuration));
			lines.Add(string.Format("namespace {0}", configuration.NameSpaceTests));
			lines.Add(string.Format("{{"));
			lines.AddRange(GenericTestGeneratorUtilities.GenerateTestsCategories(configuration, "MenuTests", false));
			lines.Add(string.Format("public class {0}Tests : {1}", menu.Name, configuration.BaseTestFixtureName));
			lines.Add(string.Format("{{"));
			lines.AddRange(GenericTestGeneratorUtilities.GenerateUserModelCodeLines(configuration));
			// Unlike the component generator, this one returns the class even when no test is
			// produced, since the helpers below may return empty lists.
			lines.AddRange(GenerateTestsSetup(menu, configuration));
			foreach (ObjectRepositoryMenuMethod menuMethod in menu.ListOfMenuMethods)
			{
				lines.AddRange(GenerateTestsMenuMethod(menu.Name, menuMethod));
			}
			foreach (ObjectRepositoryControl control in menu.ListOfControls)
			{
				// Only controls whose type counts as navigation get a test here; the menu's other
				// controls are skipped.
				if (GeneratorUtilities.IsNavigationObject(control.Type))
				{
					lines.AddRange(GenerateTestsControlMethod(menu.Name, control));
				}
			}
			lines.Add(string.Format("}}"));
			lines.Add(string.Format("}}"));
			return lines;
		}

		internal static List<string> GenerateTestsSetup(ObjectRepositoryMenu definition, TestGeneratorConfiguration configuration)
		{
			List<string> lines = new List<string>();
			// frontPage is typed as the configured base page because the login result is stored
			// directly, with no further navigation.
			lines.Add(string.Format("private " + configuration.BasePageName + " frontPage;"));
			lines.Add(string.Format(""));
			lines.Add(string.Format("protected override void OneTimeSetup()"));
			lines.Add(string.Format("{{"));
			lines.Add(string.Format(configuration.LoginPageName + " loginPage = new " + configuration.LoginPageName + "(Controller.Driver);"));
			lines.Add(string.Format("frontPage = loginPage.Login(userModel.UserId, userModel.Password);"));
			lines.Add(string.Format("}}"));
			return lines;
		}

		internal static List<string> GenerateTestsMenuMethod(string menuClass, ObjectRepositoryMenuMethod definition)
		{
			List<string> lines = new List<string>();
			// A menu method without a Target produces no test; controls without a Target are
			// handled the same way below.
			if (string.IsNullOrEmpty(definition.Target))
			{
				return lines;
			}
			lines.Add(string.Format(""));
			lines.Add(string.Format("[Test]"));
			lines.Add(string.Format("public void Activate_MenuItem_{0}_Expected_Executed_Without_Expections()", definition.Name));
			lines.Add(string.Format("{{"));
			// With menu MainMenu and method Orders the assertion calls
			// frontPage.MainMenu.ActivateOrders(); placeholder {1} is used twice, so the method
			// name fills both the call and the message.
			lines.Add(string.Format("Assert.That(() => frontPage.{0}.Activate{1}(), Throws.Nothing, \"Activate menu item '{1}' expected to succeed\");", menuClass, definition.Name));
			lines.Add(string.Format("}}"));
			return lines;
		}

		internal static List<string> GenerateTestsControlMethod(string menuClass, ObjectRepositoryControl definition)
		{
			List<string> lines = new List<string>();
			if (string.IsNullOrEmpty(definition.Target))
			{
				return lines;
			}
			string controlName = GeneratorUtilities.GetControlName(definition);
			lines.Add(string.Format(""));
			lines.Add(string.Format("[Test]"));
			lines.Add(string.Format("public void Activate_{0}_{1}_Expected_Executed_Without_Expections()", definition.Type, definition.Name));
			lines.Add(string.Format("{{"));
			// The activate call uses the name from GeneratorUtilities.GetControlName, while the
			// test name and the message use the control's raw Type and Name.
			lines.Add(string.Format("Assert.That(() => frontPage.{0}.Activate{1}(), Throws.Nothing, \"Activate {2} '{3}' expected to succeed\");", menuClass, controlName, definition.Type, definition.Name));
			lines.Add(string.Format("}}"));
			return lines;
		}
	}
}
