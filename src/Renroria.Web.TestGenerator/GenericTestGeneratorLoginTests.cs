/*
 * Emits source lines for a fixture that checks that logging in with the configured user does not
 * throw. GenerateTestLoginTestsClass frames the class. GenerateTestsSetup only constructs the
 * login page in the one-time setup, and GenerateTestsLoginMethod performs the login inside the
 * test itself, so a failing login is reported by that test rather than by the setup.
 */
using System.Collections.Generic;

namespace Renroria.Web.TestGenerator
{
	internal class GenericTestGeneratorLoginTests
	{
		internal static List<string> GenerateTestLoginTestsClass(TestGeneratorConfiguration configuration)
		{
			List<string> lines = new List<string>();
			lines.AddRange(GenericTestGeneratorUtilities.GenerateTestsUsings(configuration));
			lines.Add(string.Format("namespace {0}", configuration.NameSpaceTests));
			lines.Add(string.Format("{{"));
			lines.AddRange(GenericTestGeneratorUtilities.GenerateTestsCategories(configuration, "LoginTests", false));
			// A null SubProjectName becomes an empty string, giving class LoginTests; with
			// sub-project Admin the class is LoginAdminTests, and the test below is named
			// LoginAdmin_Expected_Not_To_Throw to match.
			lines.Add(string.Format("public class Login{0}Tests : {1}", configuration.SubProjectName ?? "", configuration.BaseTestFixtureName));
			lines.Add(string.Format("{{"));
			lines.AddRange(GenericTestGeneratorUtilities.GenerateUserModelCodeLines(configuration));
			lines.AddRange(GenerateTestsSetup(configuration));
			lines.AddRange(GenerateTestsLoginMethod(configuration));
			lines.Add(string.Format("}}"));
			lines.Add(string.Format("}}"));
			return lines;
		}

		internal static List<string> GenerateTestsSetup(TestGeneratorConfiguration configuration)
		{
			List<string> lines = new List<string>();
			lines.Add(string.Format("private {0} frontPage;", configuration.LoginPageName));
			lines.Add(string.Format(""));
			lines.Add(string.Format("protected override void OneTimeSetup()"));
			lines.Add(string.Format("{{"));
			lines.Add(string.Format("frontPage = new " + configuration.LoginPageName + "(Controller.Driver);"));
			lines.Add(string.Format("}}"));
			return lines;
		}

		internal static List<string> GenerateTestsLoginMethod(TestGeneratorConfiguration configuration)
		{
			List<string> lines = new List<string>();
			lines.Add(string.Format(""));
			lines.Add(string.Format("[Test]"));
			lines.Add(string.Format("public void Login{0}_Expected_Not_To_Throw()", configuration.SubProjectName ?? ""));
			lines.Add(string.Format("{{"));
			// The login call is wrapped in a lambda so that Throws.Nothing can invoke it and catch
			// any exception it raises.
			lines.Add(string.Format("Assert.That(() => frontPage.Login(userModel.UserId, userModel.Password), Throws.Nothing, \"Login expected not to throw\");"));
			lines.Add(string.Format("}}"));
			return lines;
		}
	}
}
