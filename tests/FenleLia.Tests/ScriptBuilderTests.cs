/*
 * Checks three parts of the script builder: generated test code that chains action words from page
 * to page, the argument lookup for a generated Login method, and the dialog's refusal to accept a
 * script with no name or category. The dialog test drives real Windows Forms windows through Ui on
 * an STA thread.
 */
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Renroria.ScriptBuilder.Generator;
using Xunit;

namespace FenleLia.Tests
{
    public class ScriptBuilderTests
    {
        /// <summary>
        /// Every step is placed on ContactPage, and the enum is stored as its int value because
        /// Type is an int.
        /// </summary>
        private static ScriptBuilderConfigurationActionword Step(ActionwordTypeIds type, string name, string returnValue)
        {
            return new ScriptBuilderConfigurationActionword { Type = (int)type, Name = name, Page = "ContactPage", ReturnValue = returnValue };
        }

        [Fact]
        public void StepsAfterGettersAndValidationsContinueFromTheRightPage()
        {
            var configuration = new ScriptBuilderConfiguration
            {
                Name = "ContactTests",
                ObjectRepositoryNameSpace = "Shop.Web.API",
                ObjectRepositoryTestsNameSpace = "Shop.Web.API.Tests",
                SolutionName = "Shop"
            };
            // The steps mix validations, getters that return string, a global menu call, a menu
            // link and a setter that returns ContactPage.
            configuration.ListOfActionwords.AddRange(new[] {
                Step(ActionwordTypeIds.Validation, "AssertTrue(ready1, \"Ready\")", "ValidationPage"),
                Step(ActionwordTypeIds.Page, "title1 = GetTitle()", "string"),
                Step(ActionwordTypeIds.Global, "GetMainMenu()", "MainMenu"),
                Step(ActionwordTypeIds.Menu, "ActivateLinkContact()", "ContactPage"),
                Step(ActionwordTypeIds.Validation, "AssertEqualTo(\"Home\", title1, \"Title\")", "ValidationPage"),
                Step(ActionwordTypeIds.Page, "SetEmail(\"ann@shop\")", "ContactPage"),
                Step(ActionwordTypeIds.Page, "email7 = GetEmail()", "string") });

            // Lines are trimmed and blank ones dropped, so the comparison ignores indentation and
            // spacing.
            List<string> lines = ScriptBuilderGenerator.GenerateTestScriptCodeLines(configuration).Select(l => l.Trim()).Where(l => l.Length > 0).ToList();

            // The expected lines start right after the login setup. Getters run on the current
            // page object, and the menu call and its link chain into frontPage1. The setter
            // returns a new frontPage2, which the following getter uses, and neither validation
            // produces any of these six lines.
            int setup = lines.IndexOf("var basePage = loginPage.Login(userModel.UserId, userModel.Password);");
            Assert.Equal(new[] {
                "title1 = basePage.GetTitle();",
                "var frontPage1 = basePage.GetMainMenu()",
                ".ActivateLinkContact();",
                "var frontPage2 = frontPage1.SetEmail(\"ann@shop\");",
                "email7 = frontPage2.GetEmail();",
                "}" }, lines.Skip(setup + 1).Take(6));
            // AssertEqualTo becomes an NUnit Assert.That, with the actual value first and the
            // expected one inside Is.EqualTo.
            Assert.Contains("Assert.That(title1, Is.EqualTo(\"Home\"), \"Title\");", lines);
        }

        [Fact]
        public void ALoginStepAsksForItsParameters()
        {
            // Generates the object repository code for the shop, then loads those generated files,
            // so the builder's action words come from them.
            var configuration = CodeGenerationTests.CreateSolution();
            FrameworkManagerProject.OnCodeGeneration(configuration, ObjectRepositoryTests.CreateShop());
            var project = new ScriptBuilderProject();
            project.LoadObjectRepositoryFiles(configuration.GetCodeGeneratorPath());

            // Single fails the test unless the search for login finds exactly one action word.
            // That word's Type and Page then look up the Login arguments, which are expected in
            // declaration order.
            ScriptBuilderConfigurationActionword login = project.UpdateListsOfActionWords("", "login").Single();

            Assert.Equal(new[] { "userId", "password" }, project.GetListOfMethodArguments(login.Type, login.Page, "Login").Keys);
        }

        [Fact]
        public void TheBuilderRefusesAScriptWithoutNameOrCategory()
        {
            var messages = new List<string>();
            // The dialog must run on an STA thread with a message loop, which Ui.Run provides.
            Ui.Run(() =>
            {
                var dialog = new ScriptBuilderDlg(new ScriptBuilderProject()) { LandingPage = "", ProjectPath = System.IO.Path.GetTempPath() };
                // The answers are used in order: press OK with an empty name, dismiss the first
                // message, type a name and press OK again, dismiss the second message, then press
                // Cancel, so ShowDialog should return Cancel.
                using (var ui = new Ui()
                    .Answer<ScriptBuilderDlg>(dlg => Ui.Click(dlg, "btnOK"))
                    .AnswerMessageBox("OK", messages)
                    .Answer<ScriptBuilderDlg>(dlg => { Ui.Field<TextBox>(dlg, "txtName").Text = "Checkout"; Ui.Click(dlg, "btnOK"); })
                    .AnswerMessageBox("OK", messages)
                    .Answer<ScriptBuilderDlg>(dlg => Ui.Click(dlg, "btnCancel")))
                {
                    Assert.Equal(DialogResult.Cancel, dialog.ShowDialog());
                }
            });

            // The joined messages serve as the failure text, so a wrong count shows what the
            // dialog actually said.
            Assert.True(2 == messages.Count, string.Join(" | ", messages));
            Assert.Contains("The Name property must be specified...", messages[0]);
            Assert.Contains("The Category property must be specified...", messages[1]);
        }
    }
}
