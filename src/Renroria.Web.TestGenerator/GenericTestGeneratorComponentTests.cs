/*
 * Emits, as a list of source lines, an NUnit-style fixture that checks whether each non-ignored
 * control of one repository component can be located. GenerateComponentTestClass writes the
 * usings, namespace, categories and class header. It then adds the one-time setup from
 * GenerateTestsSetup, which logs in and fetches the component, and one
 * GenerateTestsComponentMethod test per control. The tests read the frontPage field that the setup
 * assigns, so the setup lines have to come before them.
 */
using System;
using System.Collections.Generic;
using Renroria.Web.Generator.Utilities;
using Renroria.Web.ObjectRepository;

namespace Renroria.Web.TestGenerator
{
	public class GenericTestGeneratorComponentTests
	{
		internal static List<string> GenerateComponentTestClass(GenericObjectRepository objectRepository, TestGeneratorConfiguration configuration, ObjectRepositoryComponent component)
		{
			List<string> lines = new List<string>();
			lines.AddRange(GenericTestGeneratorUtilities.GenerateTestsUsings(configuration));
			lines.Add(string.Format("namespace {0}", configuration.NameSpaceTests));
			// Doubled braces are escapes in string.Format, so each of these calls adds a line
			// holding a single brace, and the two closing calls at the end balance this one and
			// the class brace.
			lines.Add(string.Format("{{"));
			lines.AddRange(GenericTestGeneratorUtilities.GenerateTestsCategories(configuration, "ComponentTests", false));
			lines.Add(string.Format("public class {0}Tests : {1}", component.Name, configuration.BaseTestFixtureName));
			lines.Add(string.Format("{{"));
			lines.AddRange(GenericTestGeneratorUtilities.GenerateUserModelCodeLines(configuration));
			lines.AddRange(GenerateTestsSetup(objectRepository, component, configuration));

			bool hasTests = false;
			foreach (ObjectRepositoryControl control in component.ListOfControls)
			{
				if (!control.IsIgnored())
				{
					hasTests = true;
					lines.AddRange(GenerateTestsComponentMethod(control));
				}
			}
			lines.Add(string.Format("}}"));
			lines.Add(string.Format("}}"));

			// A component with no controls, or with only ignored ones, yields an empty list rather
			// than a fixture that holds nothing but the setup.
			if (!hasTests)
			{
				lines.Clear();
			}
			return lines;
		}

		internal static List<string> GenerateTestsSetup(GenericObjectRepository objectRepository, ObjectRepositoryComponent definition, TestGeneratorConfiguration configuration)
		{
			List<string> lines = new List<string>();
			lines.Add(string.Format("private {0} frontPage;", definition.Name));
			lines.Add(string.Format(""));
			lines.Add(string.Format("protected override void OneTimeSetup()"));
			lines.Add(string.Format("{{"));
			lines.Add(string.Format(configuration.LoginPageName + " loginPage = new " + configuration.LoginPageName + "(Controller.Driver);"));
			lines.Add(string.Format("var basePage = loginPage.Login(userModel.UserId, userModel.Password);"));
			// The component is reached from the page the login returns, through a Get accessor
			// named after it: component Header gives frontPage = basePage.GetHeader();.
			lines.Add(string.Format("frontPage = basePage.Get{0}();", definition.Name));
			lines.Add(string.Format("}}"));
			return lines;
		}

		internal static List<string> GenerateTestsComponentMethod(ObjectRepositoryControl control)
		{
			List<string> lines = new List<string>();
			string controlName = GeneratorUtilities.GetControlName(control);
			lines.Add(string.Format(""));
			lines.Add(string.Format("[Test]"));
			lines.Add(string.Format("public void Component_Locator_For_{0}_{1}_Expected_To_Be_Found()", control.Type, control.Name));
			lines.Add(string.Format("{{"));
			lines.Add(string.Format("Assert.That(frontPage.IsPresent{0}(), Is.True, \"{1} '{2}' expected to be found\");", controlName, control.Type, control.Name));
			lines.Add(string.Format("}}"));
			return lines;
		}
	}
}
